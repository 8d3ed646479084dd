' Stops clicks right of the check box column from toggling checks: a mouse-down past 20 pixels
' sets flags, and OnItemCheck then restores the current value instead of applying the change.
Imports Res = DigitalVideoRecorder
Imports System.Windows.Forms

Public Class ChapterSplitTimesListView
    Inherits System.Windows.Forms.ListView
    Private m_bIsFromDoubleClick As Boolean = False
    Private boxticked As Boolean = False

    Protected Overrides Sub OnItemCheck(ByVal ice As ItemCheckEventArgs)
        If m_bIsFromDoubleClick Then
            ice.NewValue = ice.CurrentValue
            m_bIsFromDoubleClick = False
        ElseIf Me.SelectedItems.Count <= 1 Then
            MyBase.OnItemCheck(ice)
        Else
            If boxticked = False Then
                ' With several items selected, a change is refused unless a click past 20 pixels
                ' has already happened.
                ice.NewValue = ice.CurrentValue
            Else
                MyBase.OnItemCheck(ice)
            End If

        End If
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        If e.X > 20 Then
            boxticked = True
            m_bIsFromDoubleClick = True
        Else
            m_bIsFromDoubleClick = False
            MyBase.OnMouseDown(e)
        End If

    End Sub

End Class

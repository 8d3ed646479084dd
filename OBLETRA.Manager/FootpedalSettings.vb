' A settings dialog that lets the user choose which foot pedal moves forward and set three periods
' in seconds: quick jump, rewind before pause, and play. Load copies the stored settings into the
' radio buttons and text boxes. On any close other than Cancel, the Read functions parse, clip and
' scale each text box, and FormClosing divides each result back to seconds and saves it.
' TextChanged handlers only warn about out-of-range or non-numeric text; the clipping that decides
' what is saved happens in the Read functions. Hover handlers build a balloon tip for a control
' and keep it in that control's Tag, so the leave handlers can destroy it.
Imports System.Math

Public Class FootpedalSettings

    ''' <summary>
    ''' True when the left pedal moves forward. Load sets it from the stored setting and the
    ''' MouseDown handlers set it on a click. On a non-cancelled close, FormClosing overwrites it
    ''' from the checked radio button before saving, so what gets saved follows the radio buttons.
    ''' </summary>
    Public FootPedalLeftRightSwap As Boolean = False

    '  Constants for validating foot pedal inputs
    Private Const MinimumQuickJumpPeriod As Double = 2
    ''' <summary>
    ''' Quick jump range is 2 to 90 seconds. Empty or non-numeric text falls back to the minimum of
    ''' 2.
    ''' </summary>
    Private Const MaximumQuickJumpPeriod As Double = 90
    Private Const MinimumRewindPausePeriod As Double = 1
    Private Const MaximumRewindPausePeriod As Double = 10
    ''' <summary>
    ''' Serves both as the fallback for empty or non-numeric rewind text and as the replacement for
    ''' values below the minimum, so 0.5 is saved as 3, not 1.
    ''' </summary>
    Private Const DefaultRewindPausePeriod As Double = 3
    ''' <summary>
    ''' Play range is 1 to 10 seconds. Empty or non-numeric text falls back to 1.
    ''' </summary>
    Private Const MinimumPlayPeriod As Double = 1
    Private Const MaximumPlayPeriod As Double = 10

    ''' <summary>
    ''' Only the left-forward case touches the radio buttons, so the right-forward state is whatever
    ''' the designer set. Any exception is swallowed and leaves the remaining controls as designed.
    ''' An exception on the first read skips all of them.
    ''' </summary>
    Private Sub FootpedalSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            FootPedalLeftRightSwap = My.Settings.LefRightSwap
            If FootPedalLeftRightSwap Then
                rbRightPedalFwd.Checked = False
                rbLeftPedalFwd.Checked = True
            End If
            ' Each assignment raises that box's TextChanged handler, which shows a message if the
            ' stored value is out of range or not numeric. ToString uses the current culture,
            ' which matches the culture CDbl parses with on close.
            TextBoxQuickJumpPeriod.Text = My.Settings.QuickJumpPeriod.ToString
            TextBoxRewindPausePeriod.Text = My.Settings.RewindPausePeriod.ToString
            TextBoxPlayPeriod.Text = My.Settings.PlayPeriod.ToString
        Catch Ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Cancel leaves every setting untouched. Otherwise each period is read back in scaled Long
    ''' form and divided by the same Constants.ONE_HUNDRED_NANO_SECS factor. The stored setting is
    ''' therefore the clipped number of seconds, apart from the rounding to a whole Long that
    ''' happens before the division. An exception anywhere stops the remaining steps, including
    ''' Save.
    ''' </summary>
    Private Sub FootpedalSettings_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            If DialogResult = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            FootPedalLeftRightSwap = rbLeftPedalFwd.Checked
            My.Settings.QuickJumpPeriod = CType(ReadFootpedalQuickJumpPeriod() / Constants.ONE_HUNDRED_NANO_SECS, Double) '  TicksPerSecond
            My.Settings.RewindPausePeriod = CType(ReadFootpedalRewindAndPausePeriod() / Constants.ONE_HUNDRED_NANO_SECS, Double) '  TicksPerSecond
            My.Settings.PlayPeriod = CType(ReadFootpedalPlayPeriod() / Constants.ONE_HUNDRED_NANO_SECS, Double) '  TicksPerSecond
            ' Compares against the stored value before the next assignment overwrites it.
            ' Reversing those two steps would mean the restart message never appears.
            If My.Settings.LefRightSwap <> FootPedalLeftRightSwap Then
                MsgBox("Please restart the ElvaRia 24-7 Manager to swap foot pedal buttons.", MsgBoxStyle.Information, Me.Text)
            End If
            My.Settings.LefRightSwap = FootPedalLeftRightSwap
            My.Settings.Save()
        Catch Ex As Exception

        End Try

    End Sub

    Private Sub rbRightPedalFwd_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rbRightPedalFwd.MouseDown
        ' A mouse press updates the flag at once. A keyboard selection is read from the checked
        ' button when the form closes.
        FootPedalLeftRightSwap = False
    End Sub

    ''' <summary>
    ''' Same as the right pedal handler, with the opposite value.
    ''' </summary>
    Private Sub rbLeftPedalFwd_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rbLeftPedalFwd.MouseDown
        FootPedalLeftRightSwap = True
    End Sub

    ''' <summary>
    ''' The label and text box of each period share one show routine and the common hide routine, so
    ''' both controls give the same tip.
    ''' </summary>
    Private Sub lblQuickJumpFreq_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblQuickJumpFreq.MouseHover
        ShowTooltipOnFootPedalQuickJumpPeriod(CType(sender, Control))
    End Sub

    Private Sub lblQuickJumpFreq_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblQuickJumpFreq.MouseLeave
        HideBalloonTooltip(CType(sender, Control))
    End Sub

    Private Sub TextBoxQuickJumpPeriod_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxQuickJumpPeriod.MouseHover
        ShowTooltipOnFootPedalQuickJumpPeriod(CType(sender, Control))
    End Sub

    Private Sub TextBoxQuickJumpPeriod_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxQuickJumpPeriod.MouseLeave
        HideBalloonTooltip(CType(sender, Control))
    End Sub

    Private Sub lblRewindPauseFreq_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblRewindPauseFreq.MouseHover
        ShowTooltipOnFootPedalRewindPausePeriod(CType(sender, Control))
    End Sub

    Private Sub lblRewindPauseFreq_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblRewindPauseFreq.MouseLeave
        HideBalloonTooltip(CType(sender, Control))
    End Sub

    Private Sub TextBoxRewindPausePeriod_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxRewindPausePeriod.MouseHover
        ShowTooltipOnFootPedalRewindPausePeriod(CType(sender, Control))
    End Sub

    Private Sub TextBoxRewindPausePeriod_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxRewindPausePeriod.MouseLeave
        HideBalloonTooltip(CType(sender, Control))
    End Sub

    Private Sub lblPlayPeriod_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPlayPeriod.MouseHover
        ShowTooltipOnFootPedalPlayPeriod(CType(sender, Control))
    End Sub

    Private Sub lblPlayPeriod_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPlayPeriod.MouseLeave
        HideBalloonTooltip(CType(sender, Control))
    End Sub

    Private Sub TextBoxPlayPeriod_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxPlayPeriod.MouseHover
        ShowTooltipOnFootPedalPlayPeriod(CType(sender, Control))
    End Sub

    Private Sub TextBoxPlayPeriod_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxPlayPeriod.MouseLeave
        HideBalloonTooltip(CType(sender, Control))
    End Sub

    ''' <summary>
    ''' Builds a new tip on each hover and shows it at the control's Left and Top, owned by the
    ''' form's window handle. The tip is kept in the control's Tag, and any earlier tip found there
    ''' is destroyed after the new one shows. Exceptions are swallowed, so a failure only means that
    ''' no tip appears.
    ''' </summary>
    Private Sub ShowTooltipOnFootPedalQuickJumpPeriod(ByRef ctrl As Control)
        Try
            Dim objTip As New CBalloonToolTip
            objTip.Style = CBalloonToolTip.ttStyleEnum.TTBalloon
            objTip.Icon = CBalloonToolTip.ttIconType.TTIconInfo
            objTip.Title = "Foot Pedal"
            objTip.TipText = String.Format("This value specifies the number of seconds that a short stroke will move" & vbCrLf & _
                                           " the selected cursor forwards (right pedal) or backwards (left pedal) -" & vbCrLf & _
                                           "Maximum value of {0} seconds. Minimum value of {1} seconds.", MaximumQuickJumpPeriod, MinimumQuickJumpPeriod)
            ' The tip is built and shown before the old one is destroyed. If showing throws, the
            ' old tip stays in Tag for HideBalloonTooltip.
            objTip.CreateToolTip(ctrl.Handle.ToInt32)
            objTip.Show(ctrl.Left, ctrl.Top, Me.Handle.ToInt32)
            If Not IsNothing(ctrl.Tag) Then
                Dim objOldTip As CBalloonToolTip = ctrl.Tag
                objOldTip.Destroy()
            End If
            ctrl.Tag = objTip
        Catch Ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the quick jump tip, with the rewind before pause text.
    ''' </summary>
    Private Sub ShowTooltipOnFootPedalRewindPausePeriod(ByRef ctrl As Control)
        Try
            Dim objTip As New CBalloonToolTip
            objTip.Style = CBalloonToolTip.ttStyleEnum.TTBalloon
            objTip.Icon = CBalloonToolTip.ttIconType.TTIconInfo
            objTip.Title = "Foot Pedal"
            objTip.TipText = String.Format("This value specifies the number of seconds that the video will rewind" & vbCrLf & _
                                           "before pausing when releasing the middle pedal -" & vbCrLf & _
                                           "Maximum value of {0} seconds. Minimum value of {1} seconds.", MaximumRewindPausePeriod, MinimumRewindPausePeriod)
            objTip.CreateToolTip(ctrl.Handle.ToInt32)
            objTip.Show(ctrl.Left, ctrl.Top, Me.Handle.ToInt32)
            If Not IsNothing(ctrl.Tag) Then
                Dim objOldTip As CBalloonToolTip = ctrl.Tag
                objOldTip.Destroy()
            End If
            ctrl.Tag = objTip
        Catch Ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the quick jump tip, with the play text.
    ''' </summary>
    Private Sub ShowTooltipOnFootPedalPlayPeriod(ByRef ctrl As Control)
        Try
            Dim objTip As New CBalloonToolTip
            objTip.Style = CBalloonToolTip.ttStyleEnum.TTBalloon
            objTip.Icon = CBalloonToolTip.ttIconType.TTIconInfo
            objTip.Title = "Foot Pedal"
            objTip.TipText = String.Format("This value specifies the number of seconds that the video will play" & vbCrLf & _
                                           "when the selected cursor moves forwards (right pedal) or " & vbCrLf & _
                                           "backwards (left pedal) -" & vbCrLf & _
                                           "Maximum value of {0} seconds. Minimum value of {1} seconds.", MaximumRewindPausePeriod, MinimumRewindPausePeriod)
            objTip.CreateToolTip(ctrl.Handle.ToInt32)
            objTip.Show(ctrl.Left, ctrl.Top, Me.Handle.ToInt32)
            If Not IsNothing(ctrl.Tag) Then
                Dim objOldTip As CBalloonToolTip = ctrl.Tag
                objOldTip.Destroy()
            End If
            ctrl.Tag = objTip
        Catch Ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Destroys the tip kept in Tag, if there is one. If Tag holds something other than a
    ''' CBalloonToolTip, the cast throws and the exception is swallowed.
    ''' </summary>
    Private Sub HideBalloonTooltip(ByVal ctrl As Control)
        Try
            Dim objTip As CBalloonToolTip = ctrl.Tag
            If Not IsNothing(objTip) Then
                objTip.Destroy()
            End If
        Catch Ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the quick jump period in seconds, multiplied by Constants.ONE_HUNDRED_NANO_SECS and
    ''' converted to Long. For example, " 150 " trims to 150 and clips to 90 before scaling; "1"
    ''' becomes 2; "abc" or empty text uses 2.
    ''' </summary>
    Private Function ReadFootpedalQuickJumpPeriod() As Long
        Dim FootpedalQuickJumpPeriod As Double = MinimumQuickJumpPeriod
        ' Trim is applied before both checks, so surrounding spaces don't stop a number from being
        ' accepted. IsNumeric and CDbl both follow the current culture's number format.
        If Not TextBoxQuickJumpPeriod.Text.Trim.Equals(String.Empty) AndAlso IsNumeric(TextBoxQuickJumpPeriod.Text.Trim) Then  '  Parse the text box contents if it contains a legal value
            FootpedalQuickJumpPeriod = CDbl(TextBoxQuickJumpPeriod.Text.Trim)
            If FootpedalQuickJumpPeriod < MinimumQuickJumpPeriod Then  '  Clip the value to neatly fit the range that makes sense
                FootpedalQuickJumpPeriod = MinimumQuickJumpPeriod
            ElseIf FootpedalQuickJumpPeriod > MaximumQuickJumpPeriod Then
                FootpedalQuickJumpPeriod = MaximumQuickJumpPeriod
            End If
        End If
        ' Converting the product to Long rounds it to a whole value, so any fraction left after
        ' scaling is lost.
        Return CType(CDbl(FootpedalQuickJumpPeriod * Constants.ONE_HUNDRED_NANO_SECS), Long)  '  Return TicksPerSecond periods
    End Function

    ''' <summary>
    ''' Unlike the other two readers, values below the minimum of 1 become the default of 3 rather
    ''' than 1, and empty or non-numeric text also gives 3. For example, 0.5 gives 3, 7 stays 7 and
    ''' 12 becomes 10, each then scaled as in the quick jump reader.
    ''' </summary>
    Private Function ReadFootpedalRewindAndPausePeriod() As Long
        Dim RewindAndPausePeriod As Double = DefaultRewindPausePeriod
        If Not TextBoxRewindPausePeriod.Text.Trim.Equals(String.Empty) AndAlso IsNumeric(TextBoxRewindPausePeriod.Text.Trim) Then  '  Parse the text box contents if it contains a legal value
            RewindAndPausePeriod = CDbl(TextBoxRewindPausePeriod.Text.Trim)
            If RewindAndPausePeriod < MinimumRewindPausePeriod Then  '  Clip the value to neatly fit the range that makes sense
                RewindAndPausePeriod = DefaultRewindPausePeriod
            ElseIf RewindAndPausePeriod > MaximumRewindPausePeriod Then
                RewindAndPausePeriod = MaximumRewindPausePeriod
            End If
        End If
        Return CType(CDbl(RewindAndPausePeriod * Constants.ONE_HUNDRED_NANO_SECS), Long)  '  Return TicksPerSecond periods
    End Function

    ''' <summary>
    ''' Empty or non-numeric text gives 1, values below 1 give 1 and values above 10 give 10. For
    ''' example, 0 gives 1 and 2.5 stays 2.5 before scaling.
    ''' </summary>
    Private Function ReadFootpedalPlayPeriod() As Long
        Dim PlayPeriod As Double = MinimumPlayPeriod
        If Not TextBoxPlayPeriod.Text.Trim.Equals(String.Empty) AndAlso IsNumeric(TextBoxPlayPeriod.Text.Trim) Then  '  Parse the text box contents if it contains a legal value
            PlayPeriod = CDbl(TextBoxPlayPeriod.Text.Trim)
            If PlayPeriod < MinimumPlayPeriod Then  '  Clip the value to neatly fit the range that makes sense
                PlayPeriod = MinimumPlayPeriod
            ElseIf PlayPeriod > MaximumPlayPeriod Then
                PlayPeriod = MaximumPlayPeriod
            End If
        End If
        Return CType(CDbl(PlayPeriod * Constants.ONE_HUNDRED_NANO_SECS), Long)  '  Return TicksPerSecond periods
    End Function

    ''' <summary>
    ''' Runs on every change, including each keystroke and the assignment in Load, and only shows a
    ''' message; the text stays as typed. Typing 10 passes through 1, so the minimum message appears
    ''' on the first digit. Clearing the box raises the numeric message, because IsNumeric is false
    ''' for empty text.
    ''' </summary>
    Private Sub TextBoxQuickJumpPeriod_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxQuickJumpPeriod.TextChanged
        If IsNumeric(TextBoxQuickJumpPeriod.Text.Trim) Then
            Dim FootpedalQuickJumpPeriod As Double = CDbl(TextBoxQuickJumpPeriod.Text.Trim)
            If FootpedalQuickJumpPeriod < MinimumQuickJumpPeriod Then
                MsgBox(String.Format("Minimum number of seconds that a short stroke will move the selected" & vbCrLf & _
                                     "cursor forwards (right pedal) or backwards (left pedal) is {0} seconds.", MinimumQuickJumpPeriod), MsgBoxStyle.Information, Me.Text)
            ElseIf FootpedalQuickJumpPeriod > MaximumQuickJumpPeriod Then
                MsgBox(String.Format("Maximum number of seconds that a short stroke will move the selected" & vbCrLf & _
                                     "cursor forwards (right pedal) or backwards (left pedal) is {0} seconds.", MaximumQuickJumpPeriod), MsgBoxStyle.Information, Me.Text)
            End If
        Else
            MsgBox("Please enter a numeric value.", MsgBoxStyle.Information, Me.Text)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the quick jump handler, with the 1 to 10 range. A value below 1 raises the
    ''' minimum message here, while the reader replaces it with 3 when the form closes.
    ''' </summary>
    Private Sub TextBoxRewindPausePeriod_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxRewindPausePeriod.TextChanged
        If IsNumeric(TextBoxRewindPausePeriod.Text.Trim) Then
            Dim RewindAndPausePeriod As Double = CDbl(TextBoxRewindPausePeriod.Text.Trim)
            If RewindAndPausePeriod < MinimumRewindPausePeriod Then
                MsgBox(String.Format("Minimum number of seconds that the video will rewind before" & vbCrLf & _
                                     "pausing when releasing the middle pedal is {0} second.", MinimumRewindPausePeriod), MsgBoxStyle.Information, Me.Text)
            ElseIf RewindAndPausePeriod > MaximumRewindPausePeriod Then
                MsgBox(String.Format("Maximum number of seconds that the video will rewind before" & vbCrLf & _
                                     "pausing when releasing the middle pedal is {0} seconds.", MaximumRewindPausePeriod), MsgBoxStyle.Information, Me.Text)
            End If
        Else
            MsgBox("Please enter a numeric value.", MsgBoxStyle.Information, Me.Text)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern, with the play range of 1 to 10. Entering 0 shows the minimum message, and the
    ''' reader then saves 1.
    ''' </summary>
    Private Sub TextBoxPlayPeriod_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxPlayPeriod.TextChanged
        If IsNumeric(TextBoxPlayPeriod.Text.Trim) Then
            Dim PlayPeriod As Double = CDbl(TextBoxPlayPeriod.Text.Trim)
            If PlayPeriod < MinimumPlayPeriod Then
                MsgBox(String.Format("Minimum number of seconds that the video will play" & vbCrLf & _
                                      "when the selected cursor moves forwards (right pedal) or" & vbCrLf & _
                                      "backwards (left pedal) is {0} second.", MinimumPlayPeriod), MsgBoxStyle.Information, Me.Text)
            ElseIf PlayPeriod > MaximumPlayPeriod Then
                MsgBox(String.Format("Maximum number of seconds that the video will play" & vbCrLf & _
                                      "when the selected cursor moves forwards (right pedal) or" & vbCrLf & _
                                      "backwards (left pedal) is {0} seconds.", MaximumPlayPeriod), MsgBoxStyle.Information, Me.Text)
            End If
        Else
            MsgBox("Please enter a numeric value.", MsgBoxStyle.Information, Me.Text)
        End If
    End Sub
End Class

Imports System.ComponentModel
Imports CalbeVex
Imports CaptureAndConvert.Utilities

''' <summary>
''' Owner-drawn tuner input list. It asks before committing the input that is already accepted,
''' and it reverts the selection while the tuner is not idle.
''' </summary>
Public Class DVRComboBox

    Public Event SelectedIndexChanging As CancelEventHandler

    ''' <summary>
    ''' Event args used when selection is committed
    ''' </summary>
    ''' <remarks></remarks>
    Public Class MyEventArgs
        Inherits EventArgs
        Public fromUser As Boolean

        Public Sub New(ByVal fromUserValue As Boolean)
            fromUser = fromUserValue
        End Sub
    End Class


#Region "Properties"
    ''' <summary>
    ''' Used to track the previous selected index so we can determine if the user has selected the same index
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LastAcceptedSelectedIndex() As Integer = -1

    ''' <summary>
    ''' The ID for the single tuner of this user control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Note: Now only one source for entire system. The sources in the list are represented as channels.
    ''' These channels are represented as VideoInputSource items</remarks>
    Public Property TunerFriendlyID As Byte = 0 ' 0 - by default

    ''' <summary>
    ''' Used to Workaround ComboBox being disabled in Windows 8 by overriding the ShowFocusCues property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property ShowFocusCues() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Holds the state of the tuner input switching
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TunerSwitchState() As TunerInputStates = TunerInputStates.Idle

#End Region

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    ''' <summary>
    ''' Raise SelectionChangeCommitted as when we call ConvertToRGB we use SelectIndex()
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RaiseEventSelectionChangeCommitted()
        ' MyEventArgs is not exactly EventArgs, so the type test in OnSelectionChangeCommitted
        ' passes False to SelectChannelIcon for this programmatic commit. A commit that
        ' arrives with a plain EventArgs passes True.
        OnSelectionChangeCommitted(New MyEventArgs(True))
    End Sub

    ''' <summary>
    ''' When the user selects this index, trigger SelectedIndexChanged but only if the user selects a different input or confirms the same one
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnSelectionChangeCommitted(ByVal e As System.EventArgs)
        ' With no selection there is nothing to commit, and Items(SelectedIndex) below would
        ' fail on -1.
        If SelectedIndex = -1 Then
            Return
        End If

        Dim strReason As String = String.Empty
        Dim strReferenceURL As String = String.Empty
        Dim myResult As Boolean = True

        ' When the same input index is selected, do nothing  - this control can only be used as selection!
        If LastAcceptedSelectedIndex = SelectedIndex Then
            ' Let's see if the user actually wants to reselect the same input option

            Dim vItem As TunerComboBoxItem = CType(DirectCast(MyBase.Items(SelectedIndex), ChannelToVideoInputMap).VideoInputObj, TunerComboBoxItem)

            ' Only a Yes answer continues. On No nothing is raised, and the index stays at the
            ' one already accepted.
            myResult = (MsgBox("Do you wish to continue to switch to " & vItem.Text & "?",
                               MsgBoxStyle.Information Or MsgBoxStyle.YesNo, "Digital Video Recorder") = MsgBoxResult.Yes)

        End If

        If myResult Then
            ' Cancel is set only by the idle check below. These args are not passed to any
            ' handler.
            Dim args As New CancelEventArgs
            ' Allow users to be able to select an input mid-way when the computer is busy previewing
            If Not CDVRRecordControl.Instance(TunerFriendlyID).IsTunerIdle Then
                args.Cancel = True
            Else
                ' The state is set before handlers run, so a redraw during the commit shows
                ' "Switching...".
                TunerSwitchState = TunerInputStates.Switching
            End If

            ' If not cancelled, allow it through, else, revert back 
            If Not args.Cancel Then
                ' The index is recorded before the base event is raised. Any commit raised
                ' again from a handler then counts as a reselection and prompts.
                LastAcceptedSelectedIndex = SelectedIndex
                MyBase.OnSelectionChangeCommitted(e)

                ' Set any UI icon mappings for BlueBox/FN use - the following is required in SelectChannelIcon
                ' Any video input which does not have a valid associated icon will set Icon = Nothing
                ' Any video input with a valid icon will be shown next to the text description in the DropDown box

                Dim classTypeComboBoxItem As TunerComboBoxItem = CType(Me.SelectedValue, TunerComboBoxItem)
                ' SelectedValue must be a TunerComboBoxItem, or this cast fails.
                classTypeComboBoxItem.SelectChannelIcon(e.GetType Is GetType(EventArgs))
            Else
                ' Forcefully set the selected index to the last accepted selected index
                SelectedIndex = LastAcceptedSelectedIndex
            End If
        End If

    End Sub

    ''' <summary>
    ''' Have to increase the size of the Combo Box show more items without the scrollbar, except for Main Menu Info
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnMeasureItem(ByVal e As System.Windows.Forms.MeasureItemEventArgs)
        MyBase.OnMeasureItem(e)
        ' While the list is open, items use ItemHeight (16 in the designer). The closed box
        ' uses the icon height. This is only called because the drawing mode is
        ' OwnerDrawVariable.
        e.ItemHeight = If(Me.DroppedDown, Me.ItemHeight, TunerComboBoxItem.IconHeight)
    End Sub

    ''' <summary>
    ''' Hides the drop-down list while the assigned tuner cannot continue to tune.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnDropDown(ByVal e As System.EventArgs)
        MyBase.OnDropDown(e)
        Dim result As Boolean
        'Make sure assigned tuner is idle and can continue to tune
        Dim strReason As String = String.Empty
        Dim strReferenceURL As String = String.Empty
        ' The third argument is False here. The user control's DropDown handler runs first,
        ' inside MyBase.OnDropDown, with True. A height of 1 hides the list, and 324 matches
        ' the designer height. Both a tuner that can tune and an existing selection are
        ' needed.
        result = CDVRRecordControl.Instance(TunerFriendlyID).ContinueToTune(True, True, False, strReason, strReferenceURL)

        ' If tuner is not idle, hide the drop list down box until it is safe to display again.
        Me.DropDownHeight = If(result AndAlso MyBase.SelectedIndex <> -1, 324, 1)
    End Sub


    ''' <summary>
    ''' Draws each item with its channel icon, or with the text of the current tuner state
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)

        MyBase.OnDrawItem(e)
        ' get the item to be drawn (in case of an OwnerDrawVariable, you'll want to get the actual item here)
        If e.Index < 0 Then Return
        ' Only a state of exactly Selected skips the background. Selected combined with other
        ' flags gets both the background and the fill below.
        If Not (e.State = DrawItemState.Selected) Then
            e.DrawBackground()
        End If

        Dim vItem As TunerComboBoxItem

        If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
            ' The brush is disposed as soon as the fill is done.
            Dim fillColor As SolidBrush = New SolidBrush(CalbeVex.Instance().GetDVRBackColorRGB248)
            e.Graphics.FillRectangle(fillColor, e.Bounds)
            fillColor.Dispose()
        End If

        e.DrawFocusRectangle()

        Dim textColor As SolidBrush = New SolidBrush(CalbeVex.Instance().GetGUIForeColorEnabled)
        Dim bitImage As Integer = 0
        Dim offsetTop As Integer
        Dim text As String

        Try

            ' Items must be ChannelToVideoInputMap entries whose VideoInputObj is a
            ' TunerComboBoxItem. Any other type ends in the Catch branch.
            vItem = CType(DirectCast(Me.Items(e.Index), ChannelToVideoInputMap).VideoInputObj, TunerComboBoxItem)

            offsetTop = e.Bounds.Top

            ' Set the default text to be displayed
            text = vItem.Text

            ' An icon is drawn only when the bounds are taller than 16, the designer
            ' ItemHeight. For example, a 32-wide icon puts the text at Left + 32 + 10 + 10 =
            ' Left + 52, and 10 pixels lower.
            If Not IsNothing(vItem.ChannelIcon) AndAlso (e.Bounds.Height > 16) Then
                e.Graphics.DrawImage(vItem.ChannelIcon, e.Bounds.Left + 10, e.Bounds.Top)
                bitImage = vItem.ChannelIcon.Size.Width + 10
                offsetTop += 10
            Else
                ' Without an icon, the item text is replaced by the switch state. Idle falls
                ' to Case Else and shows the prompt.
                Select Case TunerSwitchState
                    Case TunerInputStates.Scanning
                        text = "Scanning Freeview (DVBT) channels..."
                    Case TunerInputStates.Switching
                        text = "Switching..."
                    Case TunerInputStates.Previewing
                        ' The "Previewing" prefix appears only with a valid SBE profile.
                        ' Otherwise the plain item text is drawn.
                        text = If(CDVRRecordControl.Instance(TunerFriendlyID).IsValidSBEProfile,
                                  "Previewing " & text,
                                  text)
                    Case Else
                        text = "Please select a tuner source here..."
                End Select
            End If

            ' Draw the text ...
            e.Graphics.DrawString(text, e.Font, textColor, e.Bounds.Left + bitImage + 10, offsetTop)
            textColor.Dispose()

        Catch ex As Exception

            ' Any failure above falls back to the item's ToString at the top-left of the
            ' bounds.
            If e.Index <> -1 Then
                e.Graphics.DrawString(Items(e.Index).ToString, e.Font, textColor, e.Bounds.Left, e.Bounds.Top)
            Else
                e.Graphics.DrawString(Me.Text, e.Font, textColor, e.Bounds.Left, e.Bounds.Top)
            End If
            textColor.Dispose()

        End Try
    End Sub

#Region "Logging Functions"
    ''' <summary>
    ''' Logs a message with a Time/Date stamp at the start
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Log(ByVal msg As String)
        Logger.Log(msg)
    End Sub

    ''' <summary>
    ''' Logs a message on anew line - meaning a linefeed is placed before the messageand it is appended at the end of the string.
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <remarks></remarks>
    Public Overloads Sub LnLog(ByVal msg As String)
        Logger.LnLog(msg)
    End Sub

    ''' <summary>
    ''' Logs a message on anew line - meaning a linefeed is placed before the message
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <remarks></remarks>
    Public Overloads Sub LogLn(ByVal msg As String)
        Logger.LogLn(msg)
    End Sub

    ''' <summary>
    ''' Logs the data of an exception (can be adapted for other data such as IOControl
    ''' error codes etc as needed if called as a sub.
    ''' </summary>
    ''' <param name="ex"></param>
    ''' <remarks></remarks>
    Private Sub LogException(ByVal ex As Exception)
        ' A Nothing exception logs nothing.
        If Not IsNothing(ex) Then
            Logger.LnLog(ex.ToString)
        End If
    End Sub

#End Region


End Class

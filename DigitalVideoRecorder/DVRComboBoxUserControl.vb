Imports CalbeVex
Imports CaptureAndConvert.Utilities

''' <summary>
''' Features the DVR ComboBox, and a custom DVR button to open its drop down list
''' </summary>
''' <remarks></remarks>
Public Class DVRComboBoxUserControl

    ''' <summary>
    ''' Handler shape for TunerComboBoxAccessDenied.
    ''' </summary>
    Public Delegate Sub MessageEventHandler(ByVal sender As Object, ByVal e As MessageEventArgs)

    ''' <summary>
    ''' Raised when the tuner refuses a drop-down. The message is the reason returned by
    ''' ContinueToTune.
    ''' </summary>
    Public Event TunerComboBoxAccessDenied As MessageEventHandler

#Region "Properties"
    ''' <summary>
    ''' The ID for the single tuner of this user control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Note: Now only one source for entire system. The sources in the list are represented as channels.
    ''' These channels are represented as VideoInputSource items</remarks>
    Public Property TunerFriendlyID As Byte
        Set(value As Byte)
            ' The field is assigned first, because the next line reads the property back.
            _tunerFriendlyID = value
            ' The inner combo box is given the same ID, so its checks use the same
            ' CDVRRecordControl instance.
            tunerInputComboBox.TunerFriendlyID = TunerFriendlyID
        End Set
        Get
            Return _tunerFriendlyID
        End Get
    End Property

    Private _tunerFriendlyID As Byte

    ''' <summary>
    '''  The active background image used on this control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property BackgroundImageEnabled As Image = My.Resources.button_136x24

    ''' <summary>
    ''' The inactive background image used on this control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property BackgroundImageDisabled As Image = My.Resources.T1__enabled

#End Region

    ''' <summary>
    ''' The designer sets AutoScaleMode to Font. Inherit replaces it after InitializeComponent.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit ' Allow inherity to determine scale mode 

        ' Setup the button with an icon
        Me.dropDownButton.TextToDraw = Me.dropDownButton.Text
        Me.dropDownButton.BackgroundImageLayout = ImageLayout.Stretch
        Me.dropDownButton.BackgroundImageEnabled = My.Resources.button_with_arrow
        Me.dropDownButton.SetButtonColors()

        ' As this is to be cursored to open the drop down list
        Me.Cursor = Cursors.Hand

    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
    End Sub

    ''' <summary>
    ''' Used to add new tuner types into the combobox list on this control canvas. - used for SBE, BlueBox and FetchNotify
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal item As Object) As Integer
        ' Returns the index from Items.Add. DVRComboBox casts each item to
        ' ChannelToVideoInputMap when drawing.
        Return Me.tunerInputComboBox.Items.Add(item)
    End Function

    ''' <summary>
    '''  Used to add new tuner types into the combobox list on this control canvas. - used for SBE, BlueBox and FetchNotify
    ''' </summary>
    ''' <param name="items"></param>
    ''' <remarks></remarks>
    Public Sub AddRange(ByVal items As IList(Of ChannelToVideoInputMap), displayMember As String, valueMember As String)
        ' The display and value members go to the utility that binds the list. DVRComboBox
        ' reads SelectedValue as a TunerComboBoxItem.
        CalbeVex.Instance().AddRangeListControl(DirectCast(tunerInputComboBox, ListControl), items, displayMember, valueMember)
    End Sub

    ''' <summary>
    ''' Remove a range of items from the comboBox
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveRange()
        CalbeVex.Instance().RemoveRangeListControl(tunerInputComboBox)
    End Sub


    ''' <summary>
    ''' When passed a valid ComboBoxItem object; search the comboboox list and select it
    ''' </summary>
    ''' <param name="item"></param>
    ''' <remarks></remarks>
    Public Sub SelectTunerInput(item As TunerComboBoxItem, submit As Boolean)
        Dim choice As ChannelToVideoInputMap

        ' BeginInvoke returns before the selection is made on the UI thread. Callers on other
        ' threads cannot rely on it having happened.
        If tunerInputComboBox.InvokeRequired Then
            tunerInputComboBox.BeginInvoke(New Action(Of TunerComboBoxItem, Boolean)(AddressOf SelectTunerInput), New Object() {item, submit})
            Exit Sub
        End If

        ' Look in the item data-source for the selected item object
        For Each choice In tunerInputComboBox.Items

            ' Items are compared by VideoInputObj.Equals. When nothing matches, the selection
            ' is left unchanged.
            If choice.VideoInputObj.Equals(item) Then

                ' Now select it
                tunerInputComboBox.SelectedValue = choice.VideoInputObj
                ' The setter changes the selection in code, which does not raise
                ' SelectionChangeCommitted. This line records it as accepted.
                tunerInputComboBox.LastAcceptedSelectedIndex = tunerInputComboBox.SelectedIndex
                ' When clicked, we need to signal a selection as this doesn't happen directly on combo control
                If Not submit Then Exit For
                ' LastAcceptedSelectedIndex was just set to this index, so the commit path
                ' treats this as a reselection and shows the confirmation. Only the first
                ' match is used.
                tunerInputComboBox.RaiseEventSelectionChangeCommitted()
                Return
            End If
        Next


    End Sub


    Public Sub SetTunerActionDone(value As TunerInputStates)

        If tunerInputComboBox.InvokeRequired Then
            ' Invoke blocks the calling thread until the state is applied. This differs from
            ' the BeginInvoke in SelectTunerInput.
            tunerInputComboBox.Invoke(New Action(Of TunerInputStates)(AddressOf SetTunerActionDone), New Object() {value})
            Exit Sub
        End If

        tunerInputComboBox.TunerSwitchState = value
        CalbeVex.Instance().UpdateComponentRefresh(tunerInputComboBox)
        ' If TunerInputStates is Switching or Scanning then reset LastAcceptedIndex to -1 when switching to previewing
        ' This affects re-switching within the same single preview pane or within mini-mode menu
        If value = TunerInputStates.Switching OrElse value = TunerInputStates.Scanning Then
            ' After Switching or Scanning, the next pick commits without the reselect prompt,
            ' even for the same input.
            tunerInputComboBox.LastAcceptedSelectedIndex = -1
        End If
    End Sub
#Region "UI Event Handlers"   ' User click events
    ''' <summary>
    ''' Open/Close drop down box on user ComboBox using a user (DVRButton)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dropDownButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dropDownButton.Click
        ' Toggles, so a second click closes the list.
        Me.tunerInputComboBox.DroppedDown = Not Me.tunerInputComboBox.DroppedDown
    End Sub


    ''' <summary>
    ''' Try to force focus on the DropDown button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub OnSelectionChangeCommitted(sender As Object, e As EventArgs) Handles tunerInputComboBox.SelectionChangeCommitted
        Me.LnLog("OnSelectionChangeCommitted...")
        ' Focus moves to the button after every commit.
        Me.dropDownButton.Focus()
    End Sub


#End Region ' User Click Events

#Region "Debugging"

    Public Sub SetButtonColors()
        ' The enabled state picks both the fore colour and the background image. This takes
        ' effect only when the method is called.
        MyBase.ForeColor = If(Me.Enabled, CalbeVex.Instance().GetGUIForeColorEnabled, CalbeVex.Instance().GetGUIForeColorDisabled)
        MyBase.BackgroundImage = If(Me.Enabled,
                                    Me.BackgroundImageEnabled,
                                    Me.BackgroundImageDisabled)
    End Sub

#Region "Logger"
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
        If Not IsNothing(ex) Then
            Logger.LnLog(ex.ToString)
        End If
    End Sub
#End Region

#End Region

    Private Sub tunerInputComboBox_DropDown(sender As Object, e As EventArgs) Handles tunerInputComboBox.DropDown
        'Make sure assigned tuner is idle and can continue to tune
        Dim msg As String = String.Empty
        Dim strReferenceUrl As String = String.Empty
        ' This runs inside MyBase.OnDropDown of DVRComboBox, before that override sets
        ' DropDownHeight.
        If Not CDVRRecordControl.Instance(TunerFriendlyID).ContinueToTune(True, True, True, msg, strReferenceUrl) Then
            ' Closing is posted rather than done inline, so it runs after the drop-down that
            ' is opening has finished.
            tunerInputComboBox.BeginInvoke(New Action(Of System.Windows.Forms.ComboBox)(AddressOf CancelDropDown), New Object() {tunerInputComboBox})
            ' The wait cursor stays on until a later drop-down is allowed.
            Me.UseWaitCursor = True
            RaiseEvent TunerComboBoxAccessDenied(Me, New MessageEventArgs(msg))
        Else
            Me.UseWaitCursor = False
        End If
    End Sub

    Private Sub CancelDropDown(obj As System.Windows.Forms.ComboBox)
        ' Focus returns to the combo box after it closes.
        obj.DroppedDown = False
        obj.Focus()
    End Sub

End Class

Imports ElvaRia.Components.CaptureAndConvert.Common.Log
Imports ElvaRia.Components.CaptureAndConvert.Common.Base

''' <summary>
''' Provides the actions of the preference form.
''' </summary>
''' <remarks></remarks>
Friend Class frmPreference
    Implements ICvPlayerController, ICvTextController


#Region "Constants"
    ''' <summary>
    ''' Preference option Id for ElvaRia Subtitle Editor.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const PREFERENCE_OPTION_ID As String = "{8DA4E4B0-6A54-42b3-BEFF-F1B7CFD6B2EB}"
#End Region

#Region "Internal Variable"
    ''' <summary>
    ''' Stores the reference of main player.
    ''' </summary>
    ''' <remarks></remarks>
    Private cntPlayer As PlayerControl.CvPlayer
    ''' <summary>
    ''' Stores the reference of text controller.
    ''' </summary>
    ''' <remarks></remarks>
    Private ctrlText As TextControl.CvTextControl
#End Region

#Region "Internal Property"
    ''' <summary>
    ''' Returns or sets the reference of main player.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property MainPlayer() As DorvoVel.PlayerControl.CvPlayer Implements ICvPlayerController.MainPlayer
        Get
            Return cntPlayer
        End Get
        Set(ByVal value As DorvoVel.PlayerControl.CvPlayer)
            ' Setting Nothing or a disposed player is ignored by ConnectToPlayer, so the previous
            ' player reference stays in place rather than being cleared.
            ConnectToPlayer(value)
        End Set
    End Property
#End Region

#Region "ICvTextController Property"
    ''' <summary>
    ''' Returns or sets the reference of text controller.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TextController() As DorvoVel.TextControl.CvTextControl Implements ICvTextController.TextController
        Get
            Return ctrlText
        End Get
        Set(ByVal value As DorvoVel.TextControl.CvTextControl)
            ' Unlike MainPlayer, the text controller is stored as given, including Nothing.
            ctrlText = value
        End Set
    End Property
#End Region

#Region "Event Handler"
    ''' <summary>
    ''' Triggers while load the prefrence form.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmPreference_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '   Load all option.
        InitializeTreeView()
    End Sub
    ''' <summary>
    ''' Triggers when close the preference form.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmPreference_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Closing the form drops the player reference, so the form no longer holds it after
        ' closing.
        DisconnectFromPlayer()
    End Sub
    ''' <summary>
    ''' Triggers when selected another tree node.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tvPreferenceOptions_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvPreferenceOptions.AfterSelect
        Try
            '::  Activate the option panel selected.
            ActivateOptionPanel(CStr(e.Node.Tag))
        Catch lpEx As Exception
            ' Errors are logged here so a failing panel does not escape the tree's selection
            ' event.
            CvLog.RecordMessage(lpEx, "Error occurred while selected tree node.", "{A0564BD9-90BC-4235-9400-278E0C18F2B5}")
        End Try
    End Sub
    ''' <summary>
    ''' Triggers when click the Reset All button.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnResetAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnResetAll.Click
        Dim lpDlgResult As DialogResult = Windows.Forms.DialogResult.None
        Try
            '::  Prompt user.
            lpDlgResult = MessageBox.Show("Do you want to reset all of the settings to default?", My.Application.Info.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            ' The default button is No, and any answer other than Yes leaves every setting
            ' untouched.
            If lpDlgResult <> Windows.Forms.DialogResult.Yes Then Exit Sub
            ' The player reset runs first; if it throws, the text reset is skipped and only one
            ' error is logged.
            cntPlayer.PlaybackControl.Reset()
            ctrlText.Reset()
        Catch lpEx As Exception
            CvLog.RecordMessage(lpEx, "Error occurred while trying to reset all of the user settings.", "{E66A82E4-E3E9-4ac9-A17D-C86308C10235}")
        End Try
    End Sub
    ''' <summary>
    ''' Triggers when click the close button.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Closing raises FormClosed, which disconnects from the player.
        Me.Close()
    End Sub
#End Region

#Region "ICvPlayerController Interface Implementation"
    Private Sub ConnectToPlayer(ByVal lpCntPlayer As PlayerControl.CvPlayer) Implements ICvPlayerController.ConnectToPlayer
        Try
            '::  Validate the argument.
            If lpCntPlayer Is Nothing Then Exit Sub
            ' A disposed player is rejected and the earlier reference is kept.
            If lpCntPlayer.Disposed = True Then Exit Sub
            '::  Initialize internal variables.
            cntPlayer = lpCntPlayer
            '..
        Catch lpEx As Threading.ThreadAbortException
            ' A thread abort is passed on rather than logged as an ordinary error.
            Throw lpEx
        Catch lpEx As Exception
            CvLog.RecordMessage(lpEx, "Error occurred while connecting to player.", "{25A3BD77-17F1-48f5-82B2-45728615687E}")
        End Try
    End Sub

    Private Sub DisconnectFromPlayer() Implements ICvPlayerController.DisconnectFromPlayer
        Try
            '::  Initialize internal variables.
            cntPlayer = Nothing
            '..
        Catch lpEx As Threading.ThreadAbortException
            Throw lpEx
        Catch lpEx As Exception
            CvLog.RecordMessage(lpEx, "Error occurred while disconnecting from player.", "{34854438-D6A8-4e16-A64E-D8FCB2DBEBFE}")
        End Try
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Initialize the ts PreferenceOption.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeTreeView()
        Dim lpUtfEncoder As Text.UTF8Encoding = Nothing
        Dim lpMemStream As IO.MemoryStream = Nothing
        Dim lpDtPrfInfo As PreferenceInfo = Nothing
        Try
            '::  Read the Preference information from xml memory stream.
            lpUtfEncoder = New System.Text.UTF8Encoding
            ' The resource string is turned into UTF-8 bytes so ReadXml can read it as a stream.
            lpMemStream = New IO.MemoryStream(lpUtfEncoder.GetBytes(My.Resources.PreferenceInfo))
            '..
            lpDtPrfInfo = New PreferenceInfo
            lpDtPrfInfo.ReadXml(lpMemStream)
            '::  Add tree nodes.
            AddTreeNodes(Nothing, lpDtPrfInfo.PreferenceOption)
            '..
        Catch lpEx As Threading.ThreadAbortException
            Throw lpEx
        Catch lpEx As Exception
            CvLog.RecordMessage(lpEx, "Error occurred while initializing tree view.", "{5333C0D0-7EE1-44b5-BBDD-3E0E361F0B5A}")
        Finally
            ' Disposing the dataset here is possible because the nodes keep only the Name, ID and
            ' Description values copied from its rows.
            If lpDtPrfInfo IsNot Nothing Then lpDtPrfInfo.Dispose()
            If lpMemStream IsNot Nothing Then lpMemStream.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Adds tree nodes.
    ''' </summary>
    ''' <param name="lpParentNode"></param>
    ''' <param name="lpDtPreOption"></param>
    ''' <remarks></remarks>
    Private Sub AddTreeNodes(ByVal lpParentNode As TreeNode, ByVal lpDtPreOption As PreferenceInfo.PreferenceOptionDataTable)
        Dim lpAryRowOption() As PreferenceInfo.PreferenceOptionRow = Nothing
        Dim lpNodeOption As TreeNode = Nothing
        Try
            '::  Get the option according with parent node.
            If lpParentNode Is Nothing Then
                ' Root options are the rows with no ParentID. Each added node then selects its own
                ' children by matching ParentID against the node's Tag, which holds the row ID.
                lpAryRowOption = lpDtPreOption.Select("ParentID IS NULL")
            Else
                lpAryRowOption = lpDtPreOption.Select(String.Format("ParentID = '{0}'", CStr(lpParentNode.Tag)))
            End If
            '::  Add tree nodes.
            For Each lpRowOption As PreferenceInfo.PreferenceOptionRow In lpAryRowOption
                lpNodeOption = Nothing
                ' Each row has its own handler, so a failing row is logged and its siblings are
                ' still added. A node that was already added stays in the tree even if adding its
                ' children fails.
                Try
                    '::  Create node and set node info.
                    lpNodeOption = New TreeNode
                    lpNodeOption.Text = lpRowOption.Name
                    lpNodeOption.Tag = lpRowOption.ID
                    lpNodeOption.ToolTipText = lpRowOption.Description
                    '::  Add node.
                    If lpParentNode Is Nothing = True Then
                        tvPreferenceOptions.Nodes.Add(lpNodeOption)
                    Else
                        lpParentNode.Nodes.Add(lpNodeOption)
                    End If
                    '..
                    AddTreeNodes(lpNodeOption, lpDtPreOption)
                    '..
                Catch lpEx As Threading.ThreadAbortException
                    Throw lpEx
                Catch lpEx As Exception
                    CvLog.RecordMessage(lpEx, "Error occurred while adding child node to the tree." & ControlChars.NewLine & _
                        "Node: " & lpRowOption.Name, "{CC592A73-739C-43ea-8A14-1947BD75029D}")
                End Try
            Next
        Catch lpEx As Threading.ThreadAbortException
            Throw lpEx
        Catch lpEx As Exception
            If lpParentNode Is Nothing = True Then
                CvLog.RecordMessage(lpEx, "Error occurred while adding tree nodes.", "{2F87CC6B-7B0A-4b8d-BF5C-A56B50C0FA02}")
            Else
                CvLog.RecordMessage(lpEx, "Error occurred while adding tree nodes." & ControlChars.NewLine & _
                    "Parent Node: " & lpParentNode.Name, "{EB270042-8BE6-42e0-862E-F96549DA4CDE}")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Activates the option panel.
    ''' </summary>
    ''' <param name="lpStrOptionPanelID"></param>
    ''' <remarks></remarks>
    Private Sub ActivateOptionPanel(ByVal lpStrOptionPanelID As String)
        Dim lpUsrCtrlOption As UserControl = Nothing
        Try
            '::  Validate the arguments.
            If lpStrOptionPanelID Is Nothing Then Exit Sub
            ' A blank or whitespace-only ID activates nothing.
            If lpStrOptionPanelID.Trim.Length = 0 Then Exit Sub
            '::  Validate the new option control that wish to be activated is exists in panel.
            lpUsrCtrlOption = GetExistingOptionControl(lpStrOptionPanelID)
            If lpUsrCtrlOption Is Nothing Then
                lpUsrCtrlOption = AddNewOptionControl(lpStrOptionPanelID)
            End If
            ' Every panel fills Panel2, so bringing one to the front hides the prompt label and
            ' any panel shown before it.
            If lpUsrCtrlOption IsNot Nothing Then lpUsrCtrlOption.BringToFront()
        Catch lpEx As Threading.ThreadAbortException
            Throw lpEx
        Catch lpEx As Exception
            CvLog.RecordMessage(lpEx, "Error occurred while activating option panel." & ControlChars.NewLine & _
                "ID: " & lpStrOptionPanelID, "{F1D8350B-53BA-40a4-945E-52BAF561372F}")
        End Try
    End Sub
    ''' <summary>
    ''' Gets option control with specified option id.
    ''' </summary>
    ''' <param name="lpStrOptionPanelID"></param>
    ''' <remarks></remarks>
    Private Function GetExistingOptionControl(ByVal lpStrOptionPanelID As String) As UserControl
        Dim lpUsrCtrlOption As UserControl = Nothing
        Dim lpStrPanelId As String = Nothing
        Dim lpCtrlOption As Control = Nothing
        Try
            For lpShtIdx As Integer = 0 To ctnPreferenceOptions.Panel2.Controls.Count - 1
                lpStrPanelId = String.Empty
                lpCtrlOption = Nothing
                Try
                    '::  Get the panel of option control.
                    lpCtrlOption = ctnPreferenceOptions.Panel2.Controls(lpShtIdx)
                    ' The prompt and separator labels are not UserControls, so only option panels
                    ' are considered.
                    If TypeOf lpCtrlOption Is UserControl = False Then Continue For
                    '::  Validate PanelID that binding to option control.
                    If lpCtrlOption.Tag Is Nothing Then Continue For
                    If TypeOf lpCtrlOption.Tag Is String = False Then Continue For
                    lpStrPanelId = CStr(lpCtrlOption.Tag).Trim
                    If lpStrPanelId.Length = 0 Then Continue For
                    '::  Compare the id with the requested option panel id.
                    If String.Compare(lpStrPanelId, lpStrOptionPanelID, False) = 0 Then
                        lpUsrCtrlOption = CType(lpCtrlOption, UserControl)
                        Exit For
                    End If
                Catch lpEx As Threading.ThreadAbortException
                    Throw lpEx
                Catch lpEx As Exception
                    '::  Invalid control that does not contain tag for panel id.
                End Try
            Next
            '..
            Return lpUsrCtrlOption
        Catch lpEx As Threading.ThreadAbortException
            Throw lpEx
        Catch lpEx As Exception
            CvLog.RecordMessage(lpEx, "Error occurred while getting existing option control." & ControlChars.NewLine & _
                "ID: " & lpStrOptionPanelID, "{E63D3AD1-37C8-4d9b-A39A-8A39D3C807BD}")
            ' Returning Nothing here makes ActivateOptionPanel create a new panel for this ID.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Adds a new instance of option control and binding the view model.
    ''' </summary>
    ''' <param name="lpStrOptionPanelID"></param>
    ''' <remarks></remarks>
    Private Function AddNewOptionControl(ByVal lpStrOptionPanelID As String) As UserControl
        Dim lpIcvPlayerCtrl As ICvPlayerController = Nothing
        Dim lpIcvTextCtrl As ICvTextController = Nothing
        Dim lpUsrCtrlOption As UserControl = Nothing
        Try
            ' An ID with no matching panel yields Nothing, and nothing is added to Panel2, so
            ' whatever was showing before stays visible.
            lpUsrCtrlOption = CreateSpecialOptionInstance(lpStrOptionPanelID)
            If lpUsrCtrlOption Is Nothing Then Return Nothing
            '::  Set user control to panel2.
            If TypeOf lpUsrCtrlOption Is ICvPlayerController Then
                lpIcvPlayerCtrl = CType(lpUsrCtrlOption, ICvPlayerController)
                ' This passes whatever cntPlayer holds, which is Nothing if MainPlayer was never
                ' given a live player.
                lpIcvPlayerCtrl.MainPlayer = cntPlayer
            End If
            If TypeOf lpUsrCtrlOption Is ICvTextController Then
                lpIcvTextCtrl = CType(lpUsrCtrlOption, ICvTextController)
                lpIcvTextCtrl.TextController = ctrlText
            End If
            '..
            ctnPreferenceOptions.Panel2.Controls.Add(lpUsrCtrlOption)
            ' The panel takes the full Panel2 size but starts at (3, 7), so it runs past the right
            ' and bottom edges by 3 and 7 pixels. With the designer split of 648 - 151 - 4 = 493
            ' wide and 333 high, it spans x 3 to 496 and y 7 to 340. The four-side anchor keeps
            ' that offset when resizing.
            lpUsrCtrlOption.Location = New Point(3, 7)
            lpUsrCtrlOption.Size = New Size(ctnPreferenceOptions.Panel2.Width, ctnPreferenceOptions.Panel2.Height)
            lpUsrCtrlOption.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom
            ' GetExistingOptionControl finds the panel again by this Tag, so it must hold the same
            ' ID string the tree node carried.
            lpUsrCtrlOption.Tag = lpStrOptionPanelID
            '..
            Return lpUsrCtrlOption
        Catch lpEx As Threading.ThreadAbortException
            Throw lpEx
        Catch lpEx As Exception
            CvLog.RecordMessage(lpEx, "Error occurred while add new option control." & ControlChars.NewLine & _
                "ID: " & lpStrOptionPanelID, "{A0C5F3AA-EDD8-48b0-AF4C-F3244351AA1C}")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Creates instance for special option control.
    ''' </summary>
    ''' <param name="lpStrOptionPanelID">ID of option panel.</param>
    ''' <remarks></remarks>
    Private Function CreateSpecialOptionInstance(ByVal lpStrOptionPanelID As String) As UserControl
        Dim lpUsrCtrlOption As UserControl = Nothing
        Try
            ' The match is case-sensitive, so these IDs must equal the IDs in the embedded
            ' preference XML exactly. Any other ID returns Nothing.
            If String.Compare(lpStrOptionPanelID, "{466E807D-092E-48e5-BCC6-92E2CBC15E76}", False) = 0 Then
                lpUsrCtrlOption = New pnlNavigation
            ElseIf String.Compare(lpStrOptionPanelID, "{3AF24797-713F-45bf-A8F8-46969437934D}", False) = 0 Then
                lpUsrCtrlOption = New pnlPlayback
            ElseIf String.Compare(lpStrOptionPanelID, "{8E798F49-5A70-4f63-9BEC-9D01DFD861B2}", False) = 0 Then
                lpUsrCtrlOption = New pnlInputDelay
            End If
            '..
            Return lpUsrCtrlOption
        Catch lpEx As Threading.ThreadAbortException
            Throw lpEx
        Catch lpEx As Exception
            CvLog.RecordMessage(lpEx, "Error occurred while creating special option instance." & ControlChars.NewLine & _
                "ID: " & lpStrOptionPanelID, "{90FD4D62-C9F3-46b6-BDA5-7534ADE964CB}")
            Return Nothing
        End Try
    End Function
#End Region

End Class

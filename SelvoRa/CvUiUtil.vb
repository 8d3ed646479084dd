' Thin wrappers that turn one control change or one message box into an event-args object and pass
' it to the shared UiUtilBase helpers. Each setter names the property to change ("Text", "Value",
' "Enabled" or "Cursor") along with the new value, so callers need not touch the control directly.
Imports ElvaRia.CvControls
Imports System.Windows.Forms

Friend Class CvUiUtil

    Inherits UiUtilBase

    Public Shared Sub PerformAction(lpHdlCtrl As Control, actionText As String)
        ' Carries only the action text, with no property name or value.
        UpdateControlContent(lpHdlCtrl, New UiEventArgs(Nothing, actionText, Nothing, False))
    End Sub

    Public Shared Sub UpdateControlText(lpHdlCtrlTarget As Control, lpStrText As String)
        UpdateControlContent(lpHdlCtrlTarget, New UiEventArgs("Text", Nothing, lpStrText, True))
    End Sub

    Overloads Shared Sub UpdateControlValue(lpHdlCtrl As Control, intCntProgress As Integer)
        UpdateControlContent(lpHdlCtrl, New UiEventArgs("Value", Nothing, intCntProgress, True))
    End Sub

    Overloads Shared Sub UpdateControlEnableStatus(lpHdlCtrl As Control, enabled As Boolean)
        ' Unlike the Text and Value setters, this passes False as the final flag.
        UpdateControlContent(lpHdlCtrl, New UiEventArgs("Enabled", Nothing, enabled, False))
    End Sub

    Public Shared Sub UpdateCursor(lpHdlCtrl As Form, intCursor As Cursor)
        UpdateControlContent(lpHdlCtrl, New UiEventArgs("Cursor", Nothing, intCursor))
    End Sub

    Public Overloads Shared Function ShowMessage(ByVal parent As IWin32Window, _
                                                 ByVal dlgButtons As MessageBoxButtons, ByVal caption As String, _
                                                 ByVal dlgDefaultButton As MessageBoxDefaultButton, _
                                                 ByVal dlgIcon As MessageBoxIcon, ByVal content As String) As DialogResult
        ' Copies every dialog setting into one args object, and the result of ShowMessageBox is
        ' returned unchanged.
        Dim e As New UiMsgBoxEventArgs
        e.Buttons = dlgButtons
        e.Caption = caption
        e.DefaultButton = dlgDefaultButton
        e.Icon = dlgIcon
        e.OwnerForm = parent
        e.Text = content
        Return UiUtilBase.ShowMessageBox(e)
    End Function
End Class

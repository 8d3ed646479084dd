Imports ElvaRia.CvControls

''' <summary>
''' UI utility of ElvaRia for UsageReport
''' </summary>
''' <remarks></remarks>
Class CvUiUtil
    Inherits UiUtilBase

    ''' <summary>
    ''' Show message in a MessageBox 
    ''' </summary>
    ''' <param name="parent">the parent window</param>
    ''' <param name="text">the text</param>
    ''' <param name="title">the title</param>
    ''' <param name="icon">The icon</param>
    ''' <param name="buttons">The buttons</param>
    ''' <param name="defaultButton">The defaultButton</param>
    ''' <returns>DialogResult</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function ShowMessage(ByVal parent As IWin32Window, ByVal text As String, _
                                      ByVal title As String, ByVal icon As MessageBoxIcon, _
                                      ByVal buttons As MessageBoxButtons, ByVal defaultButton As MessageBoxDefaultButton) As DialogResult
        ' All dialog settings travel in one UiMsgBoxEventArgs, so the base class does the actual
        ' showing. The parent window becomes the owner form.
        Dim args As New UiMsgBoxEventArgs()
        args.Buttons = buttons
        args.Caption = title
        args.DefaultButton = defaultButton
        args.Icon = icon
        args.OwnerForm = parent
        args.Text = text
        Return UiUtilBase.ShowMessageBox(args)
    End Function

    ''' <summary>
    ''' Update the sender control's Text property value
    ''' </summary>
    ''' <param name="sender">the sender</param>
    ''' <param name="text">The text</param>
    ''' <remarks></remarks>
    Public Overloads Shared Sub UpdateControlText(ByVal sender As Control, ByVal text As String)
        ' "Text" is a property name passed as a string and must match the Control property
        ' exactly. The new value is text, and the second argument is Nothing.
        Dim args As New UiEventArgs("Text", Nothing, text)
        UiUtilBase.UpdateControlContent(sender, args)
    End Sub

    ''' <summary>
    ''' Reads the Text property through the base class, typed as String.
    ''' </summary>
    Public Overloads Shared Function GetControlText(ByVal target As Control) As String
        Return UiUtilBase.GetControlProperty(Of String)(target, "Text")
    End Function


    ''' <summary>
    ''' Update the target control's Enable status
    ''' </summary>
    ''' <param name="target">the control</param>
    ''' <param name="enabled">The enabled value</param>
    ''' <remarks></remarks>
    Public Overloads Shared Sub UpdateControlEnableStatus(ByVal target As Control, ByVal enabled As Boolean)
        ' "Enabled" must match the Control property name exactly. The Boolean is passed as the new
        ' value.
        Dim args As New UiEventArgs("Enabled", Nothing, enabled)
        UiUtilBase.UpdateControlContent(target, args)
    End Sub

End Class

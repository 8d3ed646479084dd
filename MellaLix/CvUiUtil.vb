' Wraps common WinForms operations as shared helpers on top of UiUtilBase. Each update or action
' helper packs its input into a UiEventArgs, or a UiMsgBoxEventArgs for messages, and passes it to
' an inherited base method. The read helpers convert the object that GetControlProperty returns
' and fall back to an empty string or zero when it is Nothing. A separate reflection-based setter
' moves itself onto the control's thread before setting a property by name.
Imports ElvaRia.CvControls
Imports System.Windows.Forms

''' <summary>
''' BO UI utils, to reuse same code for bo control usage. 
''' </summary>
''' <remarks>internal now, easy change to public</remarks>
Friend Class CvUiUtil
    Inherits UiUtilBase

    Public Shared Function ShowMessage(parent As IWin32Window, content As String, caption As String, buttons As MessageBoxButtons, _
                                       icon As MessageBoxIcon, Optional defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
        Dim msgArgs As New UiMsgBoxEventArgs With {.OwnerForm = parent, .Text = content, .Caption = caption, .Buttons = buttons, .Icon = icon, .DefaultButton = defaultButton}
        Return ShowMessageBox(msgArgs)
    End Function

    Public Shared Sub UpdateCursor(targetForm As Form, newCursor As Cursor)
        ' The first argument names the property to set and the third carries the new value, while
        ' the middle action slot stays Nothing.
        Dim uiArgs = New UiEventArgs("Cursor", Nothing, newCursor)
        UpdateControlContent(targetForm, uiArgs)
    End Sub

    Public Shared Sub UpdateControlValue(targetControl As Control, value As Integer)
        Dim uiArgs = New UiEventArgs("Value", Nothing, value)
        UpdateControlContent(targetControl, uiArgs)
    End Sub

    Public Shared Sub UpdateControlText(targetControl As Control, content As String)
        ' No property name is given because text goes through UpdateControlTextContent rather than
        ' the named-property path.
        Dim uiArgs = New UiEventArgs(Nothing, Nothing, content)
        UpdateControlTextContent(targetControl, uiArgs)
    End Sub

    Public Shared Sub UpdateControlEnableStatus(targetControl As Control, enabled As Boolean)
        Dim uiArgs = New UiEventArgs("Enabled", Nothing, enabled)
        UpdateControlContent(targetControl, uiArgs)
    End Sub

    Public Shared Sub UpdateControlVisibleStatus(targetControl As Control, visible As Boolean)
        Dim uiArgs = New UiEventArgs("Visible", Nothing, visible)
        UpdateControlContent(targetControl, uiArgs)
    End Sub

    Public Shared Sub UpdateControlForeColor(targetControl As Control, foreColor As Color)
        Dim uiArgs = New UiEventArgs("ForeColor", Nothing, foreColor)
        UpdateControlContent(targetControl, uiArgs)
    End Sub

    Public Shared Sub PerformAction(targetControl As Control, action As String)
        ' Only the action slot is filled, so no property name or value reaches
        ' PerformControlAction.
        Dim uiArgs = New UiEventArgs(Nothing, action, Nothing)
        PerformControlAction(targetControl, uiArgs)
    End Sub

    Public Shared Function GetControlText(targetControl As Control) As String
        Dim content As String = String.Empty
        Dim result = GetControlProperty(targetControl, "Text")
        If (result IsNot Nothing) Then
            content = result.ToString()
        End If
        Return content
    End Function

    Public Shared Function GetControlValue(targetControl As Control) As Integer
        ' A Nothing result gives zero, so a real zero and a missing value look the same to the
        ' caller.
        Dim content As Integer = 0
        Dim result = GetControlProperty(targetControl, "Value")
        If (result IsNot Nothing) Then
            ' If the property holds something that cannot convert to Integer, CType throws here.
            content = CType(result, Integer)
        End If
        Return content
    End Function

    Private Delegate Sub SetControlPropertyThreadSafeDelegate(myControl As Control, propertyName As String, properyValue As Object)
    Public Shared Sub SetControlPropertyThreadSafe(myControl As Control, propertyName As String, propertyValue As Object)
        ' Off the UI thread, the method calls itself again through the delegate on the control's
        ' thread. That second pass sees InvokeRequired as False and sets the property directly.
        If myControl.InvokeRequired = True Then 'can work, if anything wrong, will raise an error

            If myControl.IsDisposed <> True Then
                myControl.Invoke((New SetControlPropertyThreadSafeDelegate(AddressOf SetControlPropertyThreadSafe)), myControl, propertyName, propertyValue)
            End If

        Else

            If myControl.IsDisposed <> True Then
                ' The property is found by name at run time, so a misspelled name or a wrong-typed
                ' value throws from InvokeMember.
                myControl.GetType().InvokeMember(propertyName, Reflection.BindingFlags.SetProperty, Nothing, myControl, New Object() {propertyValue})
            End If

        End If
    End Sub

    ''' <summary>
    ''' Get the file operation error message description
    ''' </summary>
    Public Shared Function GetIOExcpetionDesription(srcFile As String, destFile As String, e As Exception, Optional fileType As String = "video") As String
        Try
            ' {2} and {5} add a line break in addition to the literal vbCrLf, which puts a blank
            ' line between parts. For example, a Nothing srcFile gives "Input video file path: Not
            ' available".
            Return String.Format("Input {0} file path: {1}{2}" & vbCrLf & "Output {3} file path: {4}{5}" & vbCrLf & "Error: {6}", fileType, If(Not IsNothing(srcFile), srcFile, "Not available"), vbCrLf, _
                                                      fileType, If(Not IsNothing(destFile), destFile, "Not available"), vbCrLf, e.Message)
        Catch ex As Exception
            ' Any formatting failure, such as e being Nothing, gives an empty string instead of an
            ' exception.
            Return String.Empty
        End Try
    End Function

End Class

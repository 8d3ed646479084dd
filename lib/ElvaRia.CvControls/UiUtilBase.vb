Imports System.Reflection

Namespace ElvaRia.CvControls

    ''' <summary>
    ''' What to do to a control on its UI thread: set PropertyName to Value, or, with no property
    ''' name, call the parameterless method ActionName. RefreshControl repaints the control
    ''' afterwards, so a change made from a busy worker shows at once.
    ''' </summary>
    Public Class UiEventArgs
        Inherits EventArgs

        Public Sub New(ByVal propertyName As String, ByVal actionName As String, ByVal value As Object)
            Me.New(propertyName, actionName, value, False)
        End Sub

        Public Sub New(ByVal propertyName As String, ByVal actionName As String, ByVal value As Object, ByVal refreshControl As Boolean)
            Me.PropertyName = propertyName
            Me.ActionName = actionName
            Me.Value = value
            Me.RefreshControl = refreshControl
        End Sub

        Public Property PropertyName As String
        Public Property ActionName As String
        Public Property Value As Object
        Public Property RefreshControl As Boolean
    End Class

    ''' <summary>
    ''' The settings of one message box; Result holds the button the user pressed.
    ''' </summary>
    Public Class UiMsgBoxEventArgs
        Inherits EventArgs

        Public Property OwnerForm As IWin32Window
        Public Property Text As String
        Public Property Caption As String
        Public Property Buttons As MessageBoxButtons = MessageBoxButtons.OK
        Public Property Icon As MessageBoxIcon = MessageBoxIcon.None
        Public Property DefaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1
        Public Property Result As DialogResult = DialogResult.None
    End Class

    ''' <summary>
    ''' Base of the per-program CvUiUtil classes: reads and changes controls and shows message
    ''' boxes from any thread by handing the work to the control's UI thread.
    ''' </summary>
    Public Class UiUtilBase

        Private Delegate Sub UpdateControlContentDelegate(ByVal target As Control, ByVal e As UiEventArgs)
        Private Delegate Function GetControlPropertyDelegate(ByVal target As Control, ByVal propertyName As String) As Object
        Private Delegate Function ShowMessageBoxDelegate(ByVal e As UiMsgBoxEventArgs) As DialogResult

        ''' <summary>
        ''' Sets e.PropertyName to e.Value, or calls the method e.ActionName, on the target's UI
        ''' thread. A control that is gone (Nothing or disposed) is left alone.
        ''' </summary>
        Public Shared Sub UpdateControlContent(ByVal target As Control, ByVal e As UiEventArgs)
            If target Is Nothing OrElse target.IsDisposed OrElse e Is Nothing Then Return
            If Marshaller(target).InvokeRequired Then
                Marshaller(target).Invoke(New UpdateControlContentDelegate(AddressOf UpdateControlContent), target, e)
                Return
            End If
            If Not String.IsNullOrEmpty(e.PropertyName) Then
                target.GetType().InvokeMember(e.PropertyName, BindingFlags.SetProperty Or BindingFlags.Public Or BindingFlags.Instance, Nothing, target, New Object() {e.Value})
            ElseIf Not String.IsNullOrEmpty(e.ActionName) Then
                target.GetType().InvokeMember(e.ActionName, BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Instance, Nothing, target, New Object() {})
            End If
            If e.RefreshControl Then target.Refresh()
        End Sub

        ''' <summary>
        ''' Reads a property of the target on its UI thread; the default of T when the control is
        ''' gone or the value is Nothing.
        ''' </summary>
        Public Shared Function GetControlProperty(Of T)(ByVal target As Control, ByVal propertyName As String) As T
            If target Is Nothing OrElse target.IsDisposed Then Return Nothing
            Dim value As Object
            If Marshaller(target).InvokeRequired Then
                value = Marshaller(target).Invoke(New GetControlPropertyDelegate(AddressOf ReadProperty), target, propertyName)
            Else
                value = ReadProperty(target, propertyName)
            End If
            If value Is Nothing Then Return Nothing
            Return CType(value, T)
        End Function

        ''' <summary>Reads a property of the target on its UI thread, untyped (Nothing when the control is gone).</summary>
        Public Shared Function GetControlProperty(ByVal target As Control, ByVal propertyName As String) As Object
            Return GetControlProperty(Of Object)(target, propertyName)
        End Function

        ''' <summary>Sets the target's Text to e.Value on its UI thread.</summary>
        Public Shared Sub UpdateControlTextContent(ByVal target As Control, ByVal e As UiEventArgs)
            If e Is Nothing Then Return
            UpdateControlContent(target, New UiEventArgs("Text", Nothing, If(e.Value Is Nothing, String.Empty, e.Value.ToString()), e.RefreshControl))
        End Sub

        ''' <summary>Calls the target's parameterless method e.ActionName on its UI thread.</summary>
        Public Shared Sub PerformControlAction(ByVal target As Control, ByVal e As UiEventArgs)
            If e Is Nothing Then Return
            UpdateControlContent(target, New UiEventArgs(Nothing, e.ActionName, Nothing, e.RefreshControl))
        End Sub

        ''' <summary>
        ''' The control whose thread the work runs on: the target when it has a window, else the nearest
        ''' parent that has one (Mono answers InvokeRequired False for a control with no window yet).
        ''' </summary>
        Private Shared Function Marshaller(ByVal target As Control) As Control
            Dim windowed = target
            While windowed IsNot Nothing AndAlso Not windowed.IsHandleCreated
                windowed = windowed.Parent
            End While
            Return If(windowed, target)
        End Function

        Private Shared Function ReadProperty(ByVal target As Control, ByVal propertyName As String) As Object
            Return target.GetType().InvokeMember(propertyName, BindingFlags.GetProperty Or BindingFlags.Public Or BindingFlags.Instance, Nothing, target, New Object() {})
        End Function

        ''' <summary>
        ''' Shows the message box on the UI thread of the owner (when the owner is a control) and
        ''' returns the button pressed, also kept in e.Result.
        ''' </summary>
        Public Shared Function ShowMessageBox(ByVal e As UiMsgBoxEventArgs) As DialogResult
            Dim owner = TryCast(e.OwnerForm, Control)
            If owner IsNot Nothing AndAlso Not owner.IsDisposed AndAlso Marshaller(owner).InvokeRequired Then
                Return CType(Marshaller(owner).Invoke(New ShowMessageBoxDelegate(AddressOf ShowMessageBox), e), DialogResult)
            End If
            If owner IsNot Nothing AndAlso owner.IsDisposed Then
                e.Result = MessageBox.Show(e.Text, e.Caption, e.Buttons, e.Icon, e.DefaultButton)
            Else
                e.Result = MessageBox.Show(e.OwnerForm, e.Text, e.Caption, e.Buttons, e.Icon, e.DefaultButton)
            End If
            Return e.Result
        End Function

    End Class

End Namespace

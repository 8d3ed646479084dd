' Helpers that change or read WinForms controls by packing each request (a property name, an
' action string or a value) into a UiEventArgs or UiMsgBoxEventArgs object and handing it to the
' matching routine inherited from UiUtilBase. Each setter differs only in the property name it
' puts in the first slot. SetControlPropertyThreadSafe works on its own: when called from a worker
' thread it re-enters itself on the control's UI thread, then sets the property by reflection.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.Design
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports ElvaRia.ElmeTia

''' <summary>
''' A central location to put common functions to update UI
''' </summary>
''' <remarks></remarks>
Class CvUiUtil
	Inherits UiUtilBase

    Public Overloads Shared Function ShowMessage(parent As IWin32Window, content As String, caption As String, buttons As Windows.Forms.MessageBoxButtons, icon As Windows.Forms.MessageBoxIcon, Optional defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
		' All message-box settings travel in one argument object; the default button is Button1
		' unless the caller passes another.
		Dim e = New UiMsgBoxEventArgs With {.OwnerForm = parent, .Text = content, .Caption = caption, .Buttons = buttons, .Icon = icon, .DefaultButton = defaultButton}
		Return ShowMessageBox(e)
	End Function

	Public Overloads Shared Sub UpdateCursor(targetForm As Form, newCursor As Cursor)
		' The first slot of UiEventArgs carries the property name, the second stays empty and the
		' third carries the new value; the setters below follow the same pattern.
		UpdateControlContent(targetForm, New UiEventArgs("Cursor", Nothing, newCursor))
	End Sub

	Public Overloads Shared Sub UpdateControlValue(targetControl As Control, value As Integer)
		UpdateControlContent(targetControl, New UiEventArgs("Value", Nothing, value))
	End Sub

	Public Overloads Shared Sub UpdateControlText(targetControl As Control, content As String)
		' Text goes through a separate inherited routine, so only the content is passed, with no
		' property name.
		UpdateControlTextContent(targetControl, New UiEventArgs(Nothing, Nothing, content))
	End Sub

	Public Overloads Shared Sub UpdateControlEnableStatus(targetControl As Control, enabled As Boolean)
		UpdateControlContent(targetControl, New UiEventArgs("Enabled", Nothing, enabled))
	End Sub

	Public Overloads Shared Sub UpdateControlVisibleStatus(targetControl As Control, visible As Boolean)
		UpdateControlContent(targetControl, New UiEventArgs("Visible", Nothing, visible))
	End Sub

	Public Overloads Shared Sub UpdateControlForeColor(targetControl As Control, foreColor As Color)
		UpdateControlContent(targetControl, New UiEventArgs("ForeColor", Nothing, foreColor))
	End Sub

	Public Overloads Shared Sub UpdateControlBackColor(targetControl As Control, foreColor As Color)
		' The colour received is written to the control's BackColor property.
		UpdateControlContent(targetControl, New UiEventArgs("BackColor", Nothing, foreColor))
	End Sub

	Public Overloads Shared Sub PerformAction(targetControl As Control, action As String)
		' Only the action slot is filled; no property name or value is passed.
		PerformControlAction(targetControl, New UiEventArgs(Nothing, action, Nothing))
	End Sub

	Public Overloads Shared Function GetControlText(targetControl As Control) As String
		Dim Content As String = String.Empty

		Dim result = GetControlProperty(targetControl, "Text")
		' A Nothing result gives String.Empty, so callers always get a string back.
		If result Is Nothing Then
		Else
			Content = result.ToString()
		End If
		Return Content
	End Function

	Public Overloads Shared Function GetControlValue(targetControl As Control) As Integer
		Dim Value As Integer = 0

		Dim result = GetControlProperty(targetControl, "Value")
		' Nothing gives 0; otherwise CInt converts the value and throws if it cannot become an
		' Integer.
		If result Is Nothing Then
		Else
			Value = CInt(result)
		End If
		Return Value
	End Function

	'Delegate into the UI thread and update control
	Private Delegate Sub SetControlPropertyThreadSafeDelegate(myControl As Control, propertyName As String, properyValue As Object)

	''' <summary>
	''' Thread Safe function for adjusting properties of UI Controls
	''' </summary>
	''' <param name="myControl"></param>
	''' <remarks>Include System.Reflection in file that will call it</remarks>
	Public Overloads Shared Sub SetControlPropertyThreadSafe(myControl As Control, propertyName As String, propertyValue As Object)
		' Off the UI thread, the method calls itself again through the delegate on the control's
		' own thread, and Invoke blocks until that call returns. The IsDisposed checks skip
		' controls that are already disposed.
		If myControl.InvokeRequired Then
			If Not myControl.IsDisposed Then
				myControl.Invoke(New SetControlPropertyThreadSafeDelegate(AddressOf SetControlPropertyThreadSafe), New Object() {myControl, propertyName, propertyValue})
			End If
		Else
			If Not myControl.IsDisposed Then
				' The SetProperty binding looks up a public property by name on the control's
				' runtime type; an unknown name or an incompatible value makes InvokeMember throw.
				myControl.GetType().InvokeMember(propertyName, System.Reflection.BindingFlags.SetProperty, Nothing, myControl, New Object() {propertyValue})
			End If
		End If
	End Sub

End Class

' Connects to a network resource through the Windows networking API and reports failure as an
' error message, or optionally as an exception. AddConnection fills a NETRESOURCE with only the
' remote name and passes the owner control's window handle when one is given. It turns a non-zero
' result into a Win32Exception whose message is returned by reference. WNetException carries an
' error code alongside a message prefixed with a name.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace Win32

	Public Class WNetException
		Inherits Exception
		Private _errorCode As Integer

		Public Sub New(ByVal errorCode As Integer, ByVal message As String, ByVal name As String)
			MyBase.New(name + " : " + message)
			_errorCode = errorCode
		End Sub

		Public ReadOnly Property ErrorCode() As Integer
			Get
				Return _errorCode
			End Get
		End Property
	End Class 'WNetException

	Public Class WNet
		''' <summary>
		''' Sequential layout makes the fields marshal in the order the native structure expects.
		''' </summary>
		<StructLayout(LayoutKind.Sequential)> _
		Private Structure NETRESOURCE
			Public dwScope As Integer
			Public dwType As Integer
			Public dwDisplayType As Integer
			Public dwUsage As Integer
			Public LocalName As String
			Public RemoteName As String
			Public Comment As String
			Public Provider As String
		End Structure

		Private Declare Ansi Function WNetAddConnection3 Lib "mpr.dll" Alias "WNetAddConnection3A" (ByVal handler As IntPtr, ByRef netResource As NETRESOURCE, ByVal password As String, ByVal userName As String, ByVal flags As Integer) As Integer

		Private Declare Ansi Function WNetGetLastError Lib "mpr.dll" Alias "WNetGetLastErrorA" (ByRef lpError As Integer, ByVal lpErrorBuf As String, ByVal nErrorBufSize As Integer, ByVal lpNameBuf As String, ByVal nNameBufSize As Integer) As Integer

		Public Shared Function AddConnection(ByVal owner As Windows.Forms.Control, ByVal resourceName As String, ByVal userName As String, ByVal password As String, ByVal throwException As Boolean, ByRef message As String) As Boolean
			Dim error_code As Integer
			Dim nr As NETRESOURCE

			nr.RemoteName = resourceName
			' Stays IntPtr.Zero when no owner is given, so no parent window is passed.
			Dim parentHandle As IntPtr

			If owner IsNot Nothing Then
				parentHandle = owner.Handle
			End If

			error_code = WNetAddConnection3(parentHandle, nr, password, userName, 0)

			If error_code <> 0 Then
				Dim exception As New Win32Exception(error_code)
				message = exception.Message

				If throwException Then
					Throw exception
				End If
			End If

			' True only when the call returned zero.
			Return error_code = 0

		End Function


	End Class 'WNet
End Namespace

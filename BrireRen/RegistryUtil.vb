' Reads library server settings from HKEY_LOCAL_MACHINE. The shorter GetRegistryValue overloads
' fill in a fixed product subkey and pass to the three-argument form, which logs and returns the
' default on any failure. GetSendBufferSize turns a kilobyte count into bytes, and
' GetLibraryRegistryValue casts a raw value to the requested type.
Imports Microsoft.Win32
Friend Class RegistryUtil
  Private Const SEND_BUFFER_SIZE As String = "SendBufferSizeInKb"
  Public Shared Function GetRegistryValue(ByVal Value As String) As String
    Return GetRegistryValue("Software\\ElvaRia\\ElvaRia Library", Value, "")
  End Function

  Public Shared Function GetRegistryValue(ByVal Value As String, ByVal DefaultValue As String) As String
    Return GetRegistryValue("Software\\ElvaRia\\ElvaRia Library", Value, DefaultValue)
  End Function

  Public Shared Function GetRegistryValue(ByVal SubKey As String, ByVal Value As String, ByVal DefaultValue As String) As String
    Try
      ' CreateSubKey creates the key if it is absent and opens it for writing; any exception from
      ' that returns DefaultValue.
      Using r As Microsoft.Win32.RegistryKey = Registry.LocalMachine.CreateSubKey(SubKey)
        Return r.GetValue(Value, DefaultValue)
      End Using
    Catch ex As Exception
      ServerLog.Log("ElvaRia Library Server registry key could not be accessed at: " & SubKey & "\" & Value)
      Return DefaultValue
    End Try
  End Function

  Public Shared Function GetSendBufferSize() As Integer
    Try
      Using r As Microsoft.Win32.RegistryKey = _
      Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
        If Not r Is Nothing Then
          Dim actualBufferSize As Object = r.GetValue(SEND_BUFFER_SIZE)
          Dim bufferSizeInInt As Integer = 0
          If Not actualBufferSize Is Nothing AndAlso Integer.TryParse(actualBufferSize.ToString(), bufferSizeInInt) Then
            ' Example: a stored 64 returns 65536. A missing or non-numeric value falls through to
            ' Integer's default of 0, while an exception returns -1.
            Return 1024 * bufferSizeInInt
          End If
        End If
      End Using
    Catch ex As Exception
      ServerLog.Log(ex.ToString)
      Return -1
    End Try
  End Function

  Public Shared Function GetLibraryRegistryValue(Of T)(ByVal valueName As String) As T
    Using r As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Library", False)
      If Not r Is Nothing Then
        Dim value As Object = r.GetValue(valueName)
        If Not value Is Nothing Then
          Return CType(value, T)
        End If
      End If
    End Using
    Return Nothing
  End Function
End Class

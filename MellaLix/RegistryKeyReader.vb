' Reads string or binary values from the Windows registry through advapi32 calls, letting the
' caller choose the 32-bit or 64-bit registry view. Each public method takes a full path that
' starts with a hive name. It splits off the hive, maps it to a predefined handle and passes the
' rest, with a WOW64 view flag, to one of two private readers. Each reader opens the key with
' query access combined with that flag, reads the value and closes the key in a Finally block. If
' the key cannot be opened, the reader returns Nothing.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Text

Class RegistryKeyReader

    ''' <summary>
    ''' Flags combined with Or into the access mask for RegOpenKeyEx; only QueryValue and the two
    ''' WOW64 view flags are used in this class.
    ''' </summary>
    <FlagsAttribute()> _
    Private Enum RegSAM As Integer
        QueryValue = &H1
        SetValue = &H2
        CreateSubKey = &H4
        EnumerateSubKeys = &H8
        Notify = &H10
        CreateLink = &H20
        WOW64_32Key = &H200
        WOW64_64Key = &H100
        WOW64_Res = &H300
        Read = &H20019
        Write = &H20006
        Execute = &H20019
        AllAccess = &HF003F
    End Enum

    <DllImport("advapi32.dll")> _
    Private Shared Function RegOpenKeyEx(ByVal hKey As UIntPtr, ByVal lpSubKey As String, ByVal ulOptions As UInt32, ByVal samDesired As Int32, ByRef phkResult As UInt32) As UInt32
    End Function

    <DllImport("advapi32.dll")> _
    Private Shared Function RegCloseKey(ByVal hKey As Int32) As UInt32
    End Function

    <DllImport("advapi32.dll")> _
    Private Shared Function RegQueryValueEx(ByVal hKey As Int32, ByVal lpValueName As String, ByVal lpReserved As Int32, ByRef lpType As Microsoft.Win32.RegistryValueKind, ByVal lpData As StringBuilder, ByRef lpcbData As UInt32) As Int32
    End Function

    <DllImport("advapi32.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function RegQueryValueEx(ByVal hKey As Int32, ByVal lpValueName As String, ByVal lpReserved As Int32, ByRef lpType As Microsoft.Win32.RegistryValueKind, ByVal lpData As [Byte](), ByRef lpcbData As UInt32) As Int32
    End Function

    ''' <summary>
    ''' Predefined hive handles; GetRegHiveFromString recognises only these two names.
    ''' </summary>
    Private Shared HKEY_LOCAL_MACHINE As UIntPtr = New UIntPtr(&H80000002UI)
    Private Shared HKEY_CURRENT_USER As UIntPtr = New UIntPtr(&H80000001UI)
    Private Shared HKEY_LOCAL_MACHINE_NAME As String = "HKEY_LOCAL_MACHINE"
    Private Shared HKEY_CURRENT_USER_NAME As String = "HKEY_CURRENT_USER"

    ' Note that partial key is everything after the hive name
    Public Shared Function GetRegKey64(ByVal keyPath As String, ByVal valueName As String) As String
        ' For example, "HKEY_LOCAL_MACHINE\Software\App" gives hive "HKEY_LOCAL_MACHINE" and
        ' partial "Software\App"; with no backslash, IndexOf returns -1, so the partial becomes
        ' the whole path.
        Dim key As String() = keyPath.Split("\"c)
        Dim strHive As String = key(0)
        Dim strPartial As String = keyPath.Substring(keyPath.IndexOf("\") + 1)
        Return GetRegKey64(RegistryKeyReader.GetRegHiveFromString(strHive), strPartial, RegistryKeyReader.RegSAM.WOW64_64Key, valueName)
    End Function

    ''' <summary>
    ''' Parses the path the same way as GetRegKey64 and shares its private string reader, but asks
    ''' for the 32-bit view through WOW64_32Key.
    ''' </summary>
    Public Shared Function GetRegKey32(ByVal keyPath As String, ByVal valueName As String) As String
        Dim key As String() = keyPath.Split("\"c)
        Dim strHive As String = key(0)
        Dim strPartial As String = keyPath.Substring(keyPath.IndexOf("\") + 1)
        Return GetRegKey64(RegistryKeyReader.GetRegHiveFromString(strHive), strPartial, RegistryKeyReader.RegSAM.WOW64_32Key, valueName)
    End Function

    Public Shared Function GetRegKey64AsByteArray(ByVal strKey As String, ByVal valueName As String) As [Byte]()
        Dim key As String() = strKey.Split("\"c)
        Dim strHive As String = key(0)
        Dim strPartial As String = strKey.Substring(strKey.IndexOf("\") + 1)
        Return GetRegKey64AsByteArray(RegistryKeyReader.GetRegHiveFromString(strHive), strPartial, RegistryKeyReader.RegSAM.WOW64_64Key, valueName)
    End Function

    ''' <summary>
    ''' Same as GetRegKey64AsByteArray except that the private byte reader gets WOW64_32Key,
    ''' selecting the 32-bit view.
    ''' </summary>
    Public Shared Function GetRegKey32AsByteArray(ByVal strKey As String, ByVal valueName As String) As [Byte]()
        Dim key As String() = strKey.Split("\"c)
        Dim strHive As String = key(0)
        Dim strPartial As String = strKey.Substring(strKey.IndexOf("\") + 1)
        Return GetRegKey64AsByteArray(RegistryKeyReader.GetRegHiveFromString(strHive), strPartial, RegistryKeyReader.RegSAM.WOW64_32Key, valueName)
    End Function

    ''' <summary>
    ''' Names match case-insensitively; any other name yields UIntPtr.Zero, which is passed on to
    ''' RegOpenKeyEx unchanged.
    ''' </summary>
    Private Shared Function GetRegHiveFromString(ByVal name As String) As UIntPtr
        If String.Compare(name, HKEY_LOCAL_MACHINE_NAME, True) = 0 Then
            Return HKEY_LOCAL_MACHINE
        ElseIf String.Compare(name, HKEY_CURRENT_USER_NAME, True) = 0 Then
            Return HKEY_CURRENT_USER
        End If
        Return UIntPtr.Zero
    End Function

    Private Shared Function GetRegKey64(ByVal hive As UIntPtr, ByVal keyName As String, ByVal bitFlag As RegistryKeyReader.RegSAM, ByVal valueName As String) As String
        Dim hkey As Int32 = 0
        Try
            ' A nonzero status means the key was not opened, so Nothing is returned and hkey stays
            ' 0, which the Finally block checks before closing.
            Dim result As UInt32 = RegistryKeyReader.RegOpenKeyEx(hive, keyName, 0, RegSAM.QueryValue Or CInt((bitFlag)), hkey)
            If result <> 0 Then
                Return Nothing
            End If
            Dim type As RegistryValueKind = RegistryValueKind.[Unknown]
            ' size is passed ByRef: it carries the buffer size in and receives the byte count of
            ' the value back.
            Dim size As UInt32 = 1024
            Dim sb As New StringBuilder(1024)
            Dim queryResult As Int32 = RegistryKeyReader.RegQueryValueEx(hkey, valueName, 0, type, sb, size)
            ' A nonzero status, such as a missing value name, also yields Nothing instead of a
            ' partial string.
            If queryResult <> 0 Then
                Return Nothing
            End If
            Return sb.ToString()
        Finally
            ' Closes only a handle that RegOpenKeyEx actually filled in.
            If hkey <> 0 Then
                RegistryKeyReader.RegCloseKey(hkey)
            End If
        End Try
    End Function

    ' This is designed for 32 bit code to be able to access the 32 or 64 bit hive
    Private Shared Function GetRegKey64AsByteArray(ByVal inHive As UIntPtr, ByVal inKeyName As String, ByVal in32or64key As RegistryKeyReader.RegSAM, ByVal inPropertyName As String) As [Byte]()
        Dim hkey As Int32 = 0
        Try
            Dim result As UInt32 = RegistryKeyReader.RegOpenKeyEx(inHive, inKeyName, 0, RegSAM.QueryValue Or CInt((in32or64key)), hkey)
            If result <> 0 Then
                Return Nothing
            End If
            Dim type As RegistryValueKind = RegistryValueKind.[Unknown]
            ' The first query uses a 2048-byte buffer mainly to learn the value's length through
            ' size; its status is not checked.
            Dim size As UInt32 = 2048
            Dim databuff As [Byte]() = New [Byte](2047) {}
            RegistryKeyReader.RegQueryValueEx(hkey, inPropertyName, 0, type, databuff, size)
            ' ReDim takes an upper bound, so a reported size of 12 needs an upper bound of 11. The
            ' returned array is exactly as long as the value.
            ReDim databuff(CInt(size) - 1)
            ' ReDim without Preserve clears the array, so the value is read again into the exactly
            ' sized buffer; a reported size of 0 gives an upper bound of -1, which is an empty
            ' array.
            RegistryKeyReader.RegQueryValueEx(hkey, inPropertyName, 0, type, databuff, size)
            Return databuff
        Finally
            If hkey <> 0 Then
                RegistryKeyReader.RegCloseKey(hkey)
            End If
        End Try
    End Function

End Class

Imports System.IO
Imports System.Collections.Generic
Imports System.IO.Compression

Imports System.Security
Imports System.Security.Cryptography

''' <summary>
''' Provide configuration information about the Access Manager. All configuration information reading and writing
''' should be done through this class.
''' </summary>
Public Class AccessManagerConfigurationManager

    ''' <summary>
    ''' Read LDAP host information from XML stroe and put them into list
    ''' </summary>
    Public Shared Function ReadLDAPHostsListFromXML() As List(Of LdapHostInfo)
        Dim ldapHostList As List(Of LdapHostInfo) = New List(Of LdapHostInfo)

        ' The table is loaded outside the Try block, so a failure while reading or creating the
        ' configuration file reaches the caller instead of being written to the console.
        Dim ldapHostTable As DataTable = CreateLdapHostTableIfNotExists()
        Try

            ' ExcludeGroups is optional because tables built by CreateLdapHostTableIfNotExists
            ' have only three columns, so hosts from such files get an empty string.
            Dim hasExcludeGroups As Boolean = ldapHostTable.Columns.Contains("ExcludeGroups")

            For Each dataRow As DataRow In ldapHostTable.Rows
                Dim excludeGroups As String = String.Empty
                If hasExcludeGroups Then
                    ' A cell that cannot be converted to String, such as DBNull, leaves
                    ' excludeGroups empty and the host is still added.
                    Try
                        excludeGroups = CStr(dataRow.Item("ExcludeGroups"))
                    Catch
                    End Try
                End If
                ' Passwords are stored encoded, and a second pass through SimpleCrypt restores the
                ' plain text because the transform is its own inverse.
                Dim password As String = SimpleCrypt(CStr(dataRow.Item("Password")))
                ldapHostList.Add(New LdapHostInfo() With {.Address = CStr(dataRow.Item("LDAPHostAddress")), .UserName = CStr(dataRow.Item("Username")), .Password = password, .ExcludeGroups = excludeGroups})
            Next
        Catch ex As Exception
            ' Any other failure ends the loop, and the hosts collected before it are still
            ' returned.
            Console.WriteLine(ex.ToString())
        End Try
        Return ldapHostList
    End Function

    ''' <summary>
    ''' Add one LDAP host into Access Manager configuration XML file
    ''' </summary>
    Public Shared Sub AddLdapHostToXml(ByVal hostInfo As LdapHostInfo)
        ' Each call rereads the file, so the row goes into a fresh copy and the whole DataSet
        ' replaces the file. ExcludeGroups is not set here.
        Dim ldapHostTable As DataTable = CreateLdapHostTableIfNotExists()
        Dim dataRow As DataRow = ldapHostTable.NewRow()
        dataRow.Item("LDAPHostAddress") = hostInfo.Address
        dataRow.Item("Username") = hostInfo.UserName
        dataRow.Item("Password") = SimpleCrypt(hostInfo.Password)
        ldapHostTable.Rows.Add(dataRow)
        ldapHostTable.DataSet.WriteXml(CvLibraryServerInfo.HostConfigurationFilePath)

    End Sub

    ''' <summary>
    ''' Update LDAP host parameter to XML file
    ''' </summary>
    Public Shared Function UpdateLdapHostFromXml(ByVal oldHostInfo As LdapHostInfo, ByVal hostInfo As LdapHostInfo) As Boolean
        Dim ret As Boolean = False

        Dim ldapHostTable As DataTable = CreateLdapHostTableIfNotExists()

        For Each dataRow As DataRow In ldapHostTable.Rows
            ' A row matches when the address and user name agree ignoring case and the decoded
            ' password agrees exactly. Only the first matching row is changed, and its
            ' ExcludeGroups value is left as it was.
            If String.Compare(CStr(dataRow.Item("LDAPHostAddress")), oldHostInfo.Address, True) = 0 AndAlso String.Compare(CStr(dataRow.Item("Username")), oldHostInfo.UserName, True) = 0 AndAlso String.Compare(SimpleCrypt(CStr(dataRow.Item("Password"))), oldHostInfo.Password, False) = 0 Then
                dataRow.Item("LDAPHostAddress") = hostInfo.Address
                dataRow.Item("Username") = hostInfo.UserName
                dataRow.Item("Password") = SimpleCrypt(hostInfo.Password)
                ret = True
                Exit For
            End If
        Next

        ' The file is rewritten only when a row matched, so a False result leaves it untouched.
        If ret Then
            ldapHostTable.DataSet.WriteXml(CvLibraryServerInfo.HostConfigurationFilePath)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Builds a new DataSet from the file on every call, so callers share no in-memory state and
    ''' changes reach disk only through WriteXml.
    ''' </summary>
    Private Shared Function CreateLdapHostTableIfNotExists() As DataTable
        Dim needToCreateTable As Boolean = False

        Dim ds As DataSet = Nothing
        Dim ldapHostTable As DataTable = Nothing
        ds = New DataSet()
        If File.Exists(CvLibraryServerInfo.HostConfigurationFilePath) Then
            ds.ReadXml(CvLibraryServerInfo.HostConfigurationFilePath)

            If Not ds.Tables.Contains("LDAPHost") Then
                needToCreateTable = True
            End If
        Else
            needToCreateTable = True
        End If

        If Not needToCreateTable Then
            ldapHostTable = ds.Tables("LDAPHost")
        Else
            ldapHostTable = ds.Tables.Add("LDAPHost")
            ldapHostTable.Columns.Add("LDAPHostAddress")
            ldapHostTable.Columns.Add("Username")
            ldapHostTable.Columns.Add("Password")

            ' Because the write happens at once, even a read-only caller creates the file or adds
            ' the empty LDAPHost table to it.
            ds.WriteXml(CvLibraryServerInfo.HostConfigurationFilePath)
        End If
        Return ldapHostTable

    End Function

    ''' <summary>
    ''' Do simple encryption to password
    ''' </summary>
    ''' <param name="Text">password to be encrypted</param>
    Private Shared Function SimpleCrypt(ByVal Text As String) As String
        Dim intLoop As Integer
        Dim bytAsc As Integer
        Dim strAnswer As String = Nothing
        For intLoop = 1 To Len(Text)
            bytAsc = AscW(Mid(Text, intLoop, 1))
            ' Codes below 128 gain 128 and higher codes have bit 7 flipped, so each character is
            ' XORed with 128. For example, 'A' (65) becomes 193, and 193 Xor 128 gives 65 back.
            If bytAsc < 128 Then
                strAnswer = CStr(bytAsc + 128)
            Else
                strAnswer = CStr(bytAsc Xor 128)
            End If
            ' Mid assigns into the local Text variable, which then holds a new string, so the
            ' caller's string is unchanged. Empty text skips the loop and is returned as it came
            ' in.
            Mid(Text, intLoop, 1) = ChrW(CInt(strAnswer))
        Next

        Return Text
    End Function

End Class

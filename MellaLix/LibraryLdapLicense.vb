' Reads the school name and LDAP licence key from the local machine registry when created. Trial
' and validity checks go to LDAPLicenseKeyCheck each time they are read, using the current key and
' school name. Changing LicenseKey affects only this object's later checks.
Imports Microsoft.Win32

Friend Class LibraryLdapLicense

#Region "Constructor"

    ''' <summary>
    ''' Loads the registry values before the checker is built. Either field stays Nothing if its
    ''' registry value is missing.
    ''' </summary>
    Public Sub New()
        LoadLdapLicenseInfo()
        ldapLicenceChecker = New LDAPLicenseKeyCheck()
    End Sub

#End Region

#Region "Fields"

    Private schoolName As String
    Private ldapLicKey As String
    Private ldapLicenceChecker As LDAPLicenseKeyCheck

#End Region

#Region "Properties"

    ''' <summary>
    ''' Not cached: each read calls the checker again with the current key and school name.
    ''' </summary>
    Public ReadOnly Property IsTrial As Boolean
        Get
            Return ldapLicenceChecker.isTrial(ldapLicKey, schoolName)
        End Get
    End Property

    Public ReadOnly Property IsValid As Boolean
        Get
            Return ldapLicenceChecker.isValid(ldapLicKey, schoolName)
        End Get
    End Property

    ''' <summary>
    ''' The setter changes only the in-memory key used by IsTrial and IsValid and does not write it
    ''' back to the registry.
    ''' </summary>
    Public Property LicenseKey As String
        Get
            Return ldapLicKey
        End Get
        Set(ByVal value As String)
            ldapLicKey = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' A missing registry key or value leaves the matching field unchanged. Values that are found
    ''' are trimmed of surrounding whitespace.
    ''' </summary>
    Private Sub LoadLdapLicenseInfo()
        Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
            If regKey IsNot Nothing Then
                Dim schoolNameObject As Object = Nothing
                schoolNameObject = regKey.GetValue("School Name")
                If schoolNameObject IsNot Nothing Then
                    schoolName = schoolNameObject.ToString().Trim()
                End If
                Dim licenseObject As Object = Nothing
                licenseObject = regKey.GetValue("LDAP Licence")
                If licenseObject IsNot Nothing Then
                    ldapLicKey = licenseObject.ToString().Trim()
                End If
            End If
        End Using
    End Sub

#End Region

End Class

' Reads a license key and a school name from the local machine registry and decides whether the
' key is accepted. isValid first tries the key as a trial key, which needs a matching check value,
' a match against a fixed code and an unexpired date. If that fails or throws, it tries the key as
' a full key: it reorders the key's digits and compares them with a code built from the school
' name. The small public helpers are the steps of the full check, and they share one digit
' reordering with the trial and expiry-date paths.
Imports Microsoft.Win32
Imports System.Text
Imports System.ServiceProcess
Imports System.Globalization

Friend Class LDAPLicenseKeyCheck

    ''' <summary>
    ''' Hyphens are stripped, so a key typed in groups reaches the other checks as one run of
    ''' characters. A missing key, a missing value or any registry error gives an empty string,
    ''' never Nothing.
    ''' </summary>
    Public Function GetLicenseKey() As String
        Dim strLdapLicence As String = String.Empty
        Dim regkey As RegistryKey = Nothing
        Try

            regkey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")
            If regkey IsNot Nothing Then
                strLdapLicence = regkey.GetValue("LDAP Licence", String.Empty).ToString().Replace("-", "")
            End If
            Return strLdapLicence
        Catch ex As Exception
            Return String.Empty
        Finally
            If regkey IsNot Nothing Then
                regkey.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' A missing subkey makes regKey Nothing; the resulting exception is caught and gives "". A
    ''' missing value under an existing key returns Nothing instead.
    ''' </summary>
    Public Function getSchoolName() As String
        Dim schoolName As String
        Try
            Dim regKey As RegistryKey
            regKey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")
            schoolName = regKey.GetValue("School Name")
            regKey.Close()
            Return schoolName
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads characters 6 to 9 of the de-hyphenated key as the full key's check number; it throws
    ''' if they aren't digits.
    ''' </summary>
    Public Function getCheckSum(ByVal licenseKey As String) As Integer
        Return Integer.Parse(licenseKey.Substring(6, 4))
    End Function

    Public Function getReceivedSchoolCode(ByVal codeString As String) As String
        Return codeString.Substring(0, 16)
    End Function

    ''' <summary>
    ''' Unjumble the license key. The jumbling was done by appending the
    ''' jumbled [10 - 20] into before the [0 - 5].
    ''' </summary>
    ''' <param name="licenseKey">The license key entered by the user.</param>
    ''' <returns>The jumbled key.</returns>
    Public Function GetJumbledCodeString(ByVal licenseKey As String) As String
        ' The key needs at least 20 characters: characters 10 to 19 are followed by characters 0
        ' to 5, giving 16. For example, "ABCDEF1234GHIJKLMNOP" becomes "GHIJKLMNOPABCDEF", and the
        ' check digits "1234" are left out.
        If String.IsNullOrEmpty(licenseKey) Then Return String.Empty
        Return licenseKey.Substring(10, 10) & licenseKey.Substring(0, 6)
    End Function

    ''' <summary>
    ''' Builds a 16-character string by picking a fixed order of positions from a 16-character
    ''' input. The trial, full and expiry-date paths all use this same order.
    ''' </summary>
    Public Function getCodeString(ByVal codeArray() As Char)
        Return codeArray(12).ToString() & _
                codeArray(7).ToString() & _
                codeArray(14).ToString() & _
                codeArray(2).ToString() & _
                codeArray(1).ToString() & _
                codeArray(6).ToString() & _
                codeArray(10).ToString() & _
                codeArray(8).ToString() & _
                codeArray(11).ToString() & _
                codeArray(5).ToString() & _
                codeArray(0).ToString() & _
                codeArray(13).ToString() & _
                codeArray(4).ToString() & _
                codeArray(9).ToString() & _
                codeArray(15).ToString() & _
                codeArray(3).ToString()
    End Function

    Public Function getPaddedSchoolString(ByVal schoolName As String) As String
        ' Padding to 24 characters makes index 23, the highest one getSchoolCode reads, exist for
        ' short names. Longer names aren't cut.
        Return schoolName.ToUpper().PadRight(24, "M")
    End Function

    Public Function getSchoolCode(ByVal schoolCodeArray() As Byte) As String
        ' Each byte Mod 100 adds two digits for an uppercase letter. For "AB" padded to "ABMMMM…",
        ' positions 3,1,4,5,7,9,10,23 give 77,66,77,77,77,77,77,77, which makes
        ' "7766777777777777".
        Return (schoolCodeArray(3) Mod 100).ToString() & _
                (schoolCodeArray(1) Mod 100).ToString() & _
                (schoolCodeArray(4) Mod 100).ToString() & _
                (schoolCodeArray(5) Mod 100).ToString() & _
                (schoolCodeArray(7) Mod 100).ToString() & _
                (schoolCodeArray(9) Mod 100).ToString() & _
                (schoolCodeArray(10) Mod 100).ToString() & _
                (schoolCodeArray(23) Mod 100).ToString()
    End Function

    Private Function validateTrialKey(ByVal LicenseKey As String, ByVal SchoolName As String) As Boolean
        Dim valid As Boolean = True

        If String.IsNullOrEmpty(LicenseKey) Then Return False

        'parse license key. The expiry date is numeric and within a certain range.
        Dim validationKey As String = LicenseKey.Substring(2, 1) & LicenseKey.Substring(8, 1) & LicenseKey.Substring(11, 1) & LicenseKey.Substring(17, 1)
        ' The four check characters are removed from the highest index down, so each Remove leaves
        ' the earlier indexes unchanged. A 20-character key leaves 16 code digits.
        Dim CodeString As String = LicenseKey.Remove(17, 1).Remove(11, 1).Remove(8, 1).Remove(2, 1)

        ' A checksum mismatch only marks the key invalid. Parsing still continues, and non-numeric
        ' text throws, which the callers catch.
        If CLng(CodeString) Mod 8542 <> CInt(validationKey) Then
            valid = False
        End If

        Dim codeArray() As Char = CodeString.ToCharArray()

        Dim sCodeString As String = codeArray(12).ToString() & _
        codeArray(7).ToString() & _
        codeArray(14).ToString() & _
        codeArray(2).ToString() & _
        codeArray(1).ToString() & _
        codeArray(6).ToString() & _
        codeArray(10).ToString() & _
        codeArray(8).ToString() & _
        codeArray(11).ToString() & _
        codeArray(5).ToString() & _
        codeArray(0).ToString() & _
        codeArray(13).ToString() & _
        codeArray(4).ToString() & _
        codeArray(9).ToString() & _
        codeArray(15).ToString() & _
        codeArray(3).ToString()

        Dim numericCode As Long = CLng(sCodeString)

        Dim schoolString As String = "4816469743".ToUpper()

        Dim schoolByteArray() As Byte = Encoding.ASCII.GetBytes(schoolString.ToCharArray())
        ' The expected code comes from positions 0,3,6,9 of a fixed digit string, not from
        ' SchoolName. Each digit's ASCII value gives two digits, so the code has 8 characters,
        ' matching the 8-character prefix taken below.
        Dim schoolCode As String = (schoolByteArray(0) Mod 100).ToString() + _
        (schoolByteArray(3) Mod 100).ToString() + _
        (schoolByteArray(6) Mod 100).ToString() + _
        (schoolByteArray(9) Mod 100).ToString()

        Dim receivedSchoolCode As String = sCodeString.Substring(0, 8)
        If schoolCode <> receivedSchoolCode Then
            valid = False
            Return valid
        End If

        Dim expiryDate = sCodeString.Substring(8, 8)

        Dim provider As New CultureInfo("en-AU", True)
        Dim expiryDateTime As DateTime
        Dim currentDateTime As DateTime

        currentDateTime = Now().Date
        ' The last 8 reordered digits are read as ddMMyyyy. The en-AU culture parses "dd/MM/yyyy"
        ' with the day first.
        expiryDateTime = DateTime.Parse((expiryDate.Substring(0, 2) + "/" + expiryDate.Substring(2, 2) + "/" + expiryDate.Substring(4, 4)), provider)

        ' Strict greater-than keeps the key valid through the expiry day itself, because both
        ' values are date-only.
        If currentDateTime > expiryDateTime Then
            valid = False

        End If
        Return valid
    End Function

    Public Function isTrial(ByVal LicenseKey As String, ByVal SchoolName As String) As Boolean
        Try
            If validateTrialKey(LicenseKey, SchoolName) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function isValid(ByVal LicenseKey As String, ByVal SchoolName As String) As Boolean
        'first check the trial key
        Try
            ' Exceptions from the trial check, such as a key that is too short or not numeric, are
            ' swallowed, so a full key can still pass below.
            If validateTrialKey(LicenseKey, SchoolName) Then
                Return True
            End If
        Catch ex As Exception
            'do nothing because the trial key may be invalid because it is now a full license key.
        End Try

        'do the full version here.
        Try
            Dim valid As Boolean = True

            Dim LicenseKey_ As String = GetJumbledCodeString(LicenseKey)
            If String.IsNullOrEmpty(LicenseKey_) Then Return False
            ' The checksum is taken from the jumbled digits but compared against characters 6 to 9
            ' of the unjumbled key.
            If CLng(LicenseKey_) Mod 8754 <> getCheckSum(LicenseKey) Then
                valid = False
            End If

            Dim codeArray() As Char = LicenseKey_.ToCharArray()
            Dim codeString As String = getCodeString(codeArray)
            ' The value isn't used, but CLng throws on non-digit characters, which makes the
            ' method return False.
            Dim numericCode As Long = CLng(codeString)
            Dim schoolString As String = getPaddedSchoolString(SchoolName)

            Dim schoolByteArray() As Byte = Encoding.ASCII.GetBytes(schoolString.ToCharArray())
            Dim schoolCode As String = getSchoolCode(schoolByteArray)

            Dim receivedSchoolCode As String = getReceivedSchoolCode(codeString.Substring(0, 16))
            If schoolCode <> receivedSchoolCode Then
                valid = False
            End If

            Return valid
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function ValidateElvaRiaLDAPLicense() As Boolean
        ' A missing registry key gives an empty key, which GetJumbledCodeString rejects, so the
        ' result is False.
        Return isValid(GetLicenseKey(), getSchoolName())
    End Function


    Public Function getLicenseExpiryDate(ByVal licenseKey As String, ByVal schoolName As String) As DateTime
        Try

            ' Expects the 16 date-bearing code digits at the start of licenseKey. Any parse or
            ' length failure returns DateTime.MinValue, which callers can test for.
            Dim expiryDate = licenseKey.Substring(16, 4)

            Dim codeString As String = licenseKey.Substring(0, 16)
            Dim numericCode As Long = CLng(codeString)
            Dim codeArray() As Char = codeString.ToCharArray()
            Dim sCodeString As String = getCodeString(codeArray)
            Dim numericSCode As Long = CLng(sCodeString)
            Dim schoolString As String = schoolName.ToUpper().PadRight(10, "M")

            Dim schoolByteArray() As Byte = Encoding.ASCII.GetBytes(schoolString.ToCharArray())
            Dim schoolCode As String = (schoolByteArray(0) Mod 100).ToString() + _
            (schoolByteArray(3) Mod 100).ToString() + _
            (schoolByteArray(6) Mod 100).ToString() + _
            (schoolByteArray(9) Mod 100).ToString()

            Dim receivedSchoolCode As String = sCodeString.Substring(0, 8)

            ' Replaces the earlier substring with the date part of the reordered digits, positions
            ' 8 to 15, read the same way as in the trial check.
            expiryDate = sCodeString.Substring(8, 8)
            Dim provider As New CultureInfo("en-AU", True)
            Return DateTime.Parse((expiryDate.Substring(0, 2) + "/" + expiryDate.Substring(2, 2) + "/" + expiryDate.Substring(4, 4)), provider)

        Catch ex As Exception
            Return DateTime.MinValue
        End Try
    End Function

    Public Function licenseKeyExists() As Boolean
        ' GetLicenseKey returns an empty string rather than Nothing, so only a missing School Name
        ' value under an existing registry key gives False. Or doesn't short-circuit, so both
        ' registry reads always run.
        If GetLicenseKey() Is Nothing Or getSchoolName() Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

End Class

' Checks an LDAP license key from the registry against the school name stored in the registry. The
' validateElvaRiaLDAPLicense method passes both values to isValid. isValid tries the trial-key
' layout in validateTrialKey first and falls back to the full-key layout if that returns False or
' throws. Both layouts reorder 16 digits with the same fixed permutation. They then compare the
' leading digits with a code built from ASCII byte values Mod 100. Parse or index failures end in
' False, or in Nothing for the expiry date.
Imports Microsoft.Win32

Public Class LDAPLicenseKeyCheck

    Public Function getLicenseKey() As String
        ' Dashes are removed so the fixed Substring positions used by the other methods land on
        ' key characters only.
        Return RegistryUtil.GetRegistryValue("LDAP Licence").ToString.Replace("-", "")
    End Function

    Public Function getSchoolName() As String
        Try
            ' If the key is missing, OpenSubKey gives Nothing and the GetValue call throws, so the
            ' Catch returns an empty string.
            Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")
            Dim schoolName As String = CStr(regKey.GetValue("School Name"))
            regKey.Close()
            Return schoolName
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function getCheckSum(ByVal licenseKey As String) As Integer
        ' The checksum is the four characters at positions 6–9 of the dash-free key. Integer.Parse
        ' throws if they are not digits.
        Return Integer.Parse(licenseKey.Substring(6, 4))
    End Function

    Public Function getReceivedSchoolCode(ByVal codeString As String) As String
        Return codeString.Substring(0, 16)
    End Function

    Public Function getJumbledCodeString(ByVal licenseKey As String) As String
        ' Joins positions 10–19 with positions 0–5, giving 16 characters and skipping the checksum
        ' at 6–9. The key must therefore be at least 20 characters long.
        Return licenseKey.Substring(10, 10) & licenseKey.Substring(0, 6)
    End Function

    Public Function getCodeString(ByVal codeArray() As Char) As String
        ' Output position i takes input index 12,7,14,2,1,6,10,8,11,5,0,13,4,9,15,3 in turn. For
        ' example, the character at index 12 comes first and the one at index 3 comes last. The
        ' array must hold at least 16 characters.
        Return codeArray(12).ToString & codeArray(7).ToString & codeArray(14).ToString & codeArray(2).ToString & codeArray(1).ToString & codeArray(6).ToString & codeArray(10).ToString & codeArray(8).ToString & codeArray(11).ToString & codeArray(5).ToString & codeArray(0).ToString & codeArray(13).ToString & codeArray(4).ToString & codeArray(9).ToString & codeArray(15).ToString & codeArray(3).ToString
    End Function

    Public Function getPaddedSchoolString(ByVal schoolName As String) As String
        ' Padding with 'M' to 24 characters guarantees that index 23, read by getSchoolCode,
        ' exists. Longer names are not truncated.
        Return schoolName.ToUpper.PadRight(24, "M"c)
    End Function

    Public Function getSchoolCode(ByVal schoolCodeArray() As Byte) As String
        ' Each byte is written with ToString and no zero padding. For uppercase letters, digits
        ' and common punctuation (bytes 32–90), each yields two digits, e.g. 'M' (77) gives "77",
        ' so eight bytes give the 16 digits that isValid compares.
        Return (schoolCodeArray(3) Mod 100).ToString & (schoolCodeArray(1) Mod 100).ToString & (schoolCodeArray(4) Mod 100).ToString & (schoolCodeArray(5) Mod 100).ToString & (schoolCodeArray(7) Mod 100).ToString & (schoolCodeArray(9) Mod 100).ToString & (schoolCodeArray(10) Mod 100).ToString & (schoolCodeArray(23) Mod 100).ToString
    End Function

    ''' <summary>
    ''' The trial layout has 20 characters. The digits at 2, 8, 11 and 17 are the checksum, and the
    ''' remaining 16 are the code.
    ''' </summary>
    Private Function validateTrialKey(ByVal LicenseKey As String, ByVal SchoolName As String) As Boolean

        If LicenseKey = "" Then Return False

        Dim returnValue As Boolean = True

        Dim checksum As String = LicenseKey.Substring(2, 1) & LicenseKey.Substring(8, 1) & LicenseKey.Substring(11, 1) & LicenseKey.Substring(17, 1)

        ' Removing the highest index first keeps the lower positions from shifting between Remove
        ' calls.
        Dim jumbledCodeString As String = LicenseKey.Remove(17, 1).Remove(11, 1).Remove(8, 1).Remove(2, 1)

        ' A mismatch only clears the flag, so the later steps still run. Any exception they throw
        ' is swallowed by isValid.
        If CLng(jumbledCodeString) Mod 8542 <> CInt(checksum) Then
            returnValue = False
        End If

        Dim codeArray() As Char = jumbledCodeString.ToCharArray
        Dim codeString As String = codeArray(12).ToString & codeArray(7).ToString & codeArray(14).ToString & codeArray(2).ToString & codeArray(1).ToString & codeArray(6).ToString & codeArray(10).ToString & codeArray(8).ToString & codeArray(11).ToString & codeArray(5).ToString & codeArray(0).ToString & codeArray(13).ToString & codeArray(4).ToString & codeArray(9).ToString & codeArray(15).ToString & codeArray(3).ToString
        ' CLng throws on any non-digit character, which sends isValid to its full-key attempt.
        Dim junk1 As Long = CLng(codeString) ' this 'if exists' will check to see if codestring consists of numbers only.

        Dim trialString As String = "4816469743".ToUpper()
        Dim schoolArray() As Byte = System.Text.Encoding.ASCII.GetBytes(trialString.ToCharArray)

        ' Takes bytes 0, 3, 6 and 9 of the fixed string. Digit characters are bytes 48–57, so the
        ' code is always eight digits, matching the first eight of codeString.
        Dim trialSchoolCode As String = (schoolArray(0) Mod 100).ToString & (schoolArray(3) Mod 100).ToString & (schoolArray(6) Mod 100).ToString & (schoolArray(9) Mod 100).ToString
        Dim licenseSchoolCode As String = codeString.Substring(0, 8)
        If trialSchoolCode <> licenseSchoolCode Then
            returnValue = False
            ' Unlike the other checks, a school-code mismatch returns at once.
            Return returnValue
        End If

        Dim dateString As String = codeString.Substring(8, 8)
        Dim todaysDate As Date = Now.Date ' TODAY'S DATE
        Dim timedata As New System.Globalization.CultureInfo("en-AU", True)
        ' The last eight permuted digits are read as ddMMyyyy and rebuilt as dd/MM/yyyy. The en-AU
        ' culture makes Parse read the day first.
        Dim expiryDate As DateTime = DateTime.Parse((dateString.Substring(0, 2) + "/" + dateString.Substring(2, 2) + "/" + dateString.Substring(4, 4)), timedata)
        ' Today's date has no time part, so the key is still accepted on its expiry day itself.
        If todaysDate > expiryDate Then
            returnValue = False
        End If

        Return returnValue

    End Function

    Public Function isValid(ByVal LicenseKey As String, ByVal SchoolName As String) As Boolean

        If LicenseKey = "" Then Return False

        Try
            ' Exceptions from the trial check are swallowed here so that the full-key layout still
            ' gets tried.
            If validateTrialKey(LicenseKey, SchoolName) Then Return True
        Catch ex As Exception
        End Try

        Try
            Dim returnValue As Boolean = True


            Dim jumbledCodeString As String = getJumbledCodeString(LicenseKey)

            If CLng(jumbledCodeString) Mod 8754 <> getCheckSum(LicenseKey) Then
                returnValue = False
            End If

            Dim codeArray() As Char = jumbledCodeString.ToCharArray
            Dim codeString As String = getCodeString(codeArray)
            Dim junk1 As Long = CLng(codeString) ' this 'if exists' will check to see if codestring consists of numbers only.


            Dim schoolString As String = getPaddedSchoolString(SchoolName)
            Dim schoolArray() As Byte = System.Text.Encoding.ASCII.GetBytes(schoolString.ToCharArray)

            ' Here the school code covers all 16 permuted digits. This path checks no expiry date.
            If getSchoolCode(schoolArray) <> getReceivedSchoolCode(codeString.Substring(0, 16)) Then
                returnValue = False
            End If

            Return returnValue

        Catch

            Return False
        End Try



    End Function

    Public Function validateElvaRiaLDAPLicense() As Boolean
        Return isValid(getLicenseKey(), getSchoolName())
    End Function

    ''' <summary>
    ''' Reads the code from positions 0–15 and parses the date from permuted positions 8–15. Any
    ''' failure returns Nothing, which for a Date is Date.MinValue.
    ''' </summary>
    Public Function getLicenseExpiryDate(ByVal licenseKey As String, ByVal schoolName As String) As Date
        Try
            Dim days As String = licenseKey.Substring(16, 4)
            Dim codeString As String = licenseKey.Substring(0, 16)
            Dim junk As Long = CLng(codeString) ' this 'if exists' will check to see if codestring consists of numbers only.

            Dim codeArray() As Char = codeString.ToCharArray()
            Dim codestring2 As String = codeArray(12).ToString & codeArray(7).ToString & codeArray(14).ToString & codeArray(2).ToString & codeArray(1).ToString & codeArray(6).ToString & codeArray(10).ToString & codeArray(8).ToString & codeArray(11).ToString & codeArray(5).ToString & codeArray(0).ToString & codeArray(13).ToString & codeArray(4).ToString & codeArray(9).ToString & codeArray(15).ToString & codeArray(3).ToString
            Dim junk1 As Long = CLng(codestring2)

            Dim schooName As String = schoolName.ToUpper.PadRight(10, "M"c)
            Dim schoolArray() As Byte = System.Text.Encoding.ASCII.GetBytes(schooName.ToCharArray)

            Dim schoolCodeString As String = (schoolArray(0) Mod 100).ToString & (schoolArray(3) Mod 100).ToString & (schoolArray(6) Mod 100).ToString & (schoolArray(9) Mod 100).ToString
            Dim licenseSchoolCode As String = codestring2.Substring(0, 8)

            Dim expiryDateString As String = codestring2.Substring(8, 8)
            Dim timedata As New System.Globalization.CultureInfo("en-AU", True)
            Return DateTime.Parse((expiryDateString.Substring(0, 2) + "/" + expiryDateString.Substring(2, 2) + "/" + expiryDateString.Substring(4, 4)), timedata)
        Catch
            Return Nothing
        End Try

    End Function


    Public Function licenseKeyExists() As Boolean
        If getLicenseKey() Is Nothing Or getSchoolName() Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

End Class

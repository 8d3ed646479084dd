' Reads a license key and a school name from the ElvaRia Library key under HKLM and validates the
' key. isValid first tries the trial format: four check characters at fixed positions, a modulo
' checksum, reordered digits holding a code built from a fixed literal, and an embedded day-first
' expiry date. If that fails, it tries the full format, where getJumbledCodeString, getCodeString,
' getPaddedSchoolString and getSchoolCode produce a code from the uppercase school name to compare
' with the key. Malformed input ends in False or Date.MinValue rather than an exception escaping.
Imports Microsoft.Win32
Imports System.Text
Class LDAPLicenseKeyCheck

    Public Function GetLicenseKey() As String
        Dim licenseKey As String = String.Empty
        Dim skey As RegistryKey = Nothing

        Try
            skey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")
            If Not (skey Is Nothing) Then
                ' A missing value gives String.Empty, and dashes are stripped, so "AB-CD" becomes
                ' "ABCD".
                licenseKey = skey.GetValue("LDAP Licence", String.Empty).ToString().Replace("-", "")
            End If

            Return licenseKey
        Catch ex As Exception
            ' Registry errors give an empty string, and Finally closes the key on every path.
            Return String.Empty
        Finally
            If skey IsNot Nothing Then
                skey.Close()
            End If
        End Try
    End Function


    Public Function getSchoolName() As String
        Try
            Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")
            ' If the subkey is missing, regKey is Nothing, the call throws, and the Catch returns
            ' ""; a missing value returns Nothing.
            Dim SchoolName As String = regKey.GetValue("School Name")
            regKey.Close()
            regKey = Nothing
            Return SchoolName
        Catch
            Return ""
        End Try
    End Function

    Public Function getCheckSum(ByVal licenseKey As String) As Integer
        ' The four characters at indexes 6 to 9 are parsed as the checksum; non-digits or a short
        ' key throw.
        Return Integer.Parse(licenseKey.Substring(6, 4))
    End Function


    Public Function getReceivedSchoolCode(ByVal codeString As String) As String
        Return codeString.Substring(0, 16)
    End Function

    Public Function getJumbledCodeString(ByVal licenseKey As String) As String
        ' Characters 10 to 19 followed by characters 0 to 5, so the key needs at least 20
        ' characters.
        Return licenseKey.Substring(10, 10) + licenseKey.Substring(0, 6)
    End Function

    Public Function getCodeString(ByVal codeArray() As Char)
        ' Reorders the first 16 characters: output position 0 takes input 12, position 1 takes
        ' input 7, and so on to position 15, which takes input 3.
        Return codeArray(12).ToString() & codeArray(7).ToString() & codeArray(14).ToString() & codeArray(2).ToString() & codeArray(1).ToString() & codeArray(6).ToString() & codeArray(10).ToString() & codeArray(8).ToString() & codeArray(11).ToString() & codeArray(5).ToString() & codeArray(0).ToString() & codeArray(13).ToString() & codeArray(4).ToString() & codeArray(9).ToString() & codeArray(15).ToString() & codeArray(3).ToString()
    End Function

    Public Function getPaddedSchoolString(ByVal schoolName As String) As String
        ' Padding to 24 characters is needed because getSchoolCode reads index 23; names that are
        ' already longer are kept whole.
        Return schoolName.ToUpper().PadRight(24, "M"c)
    End Function

    Public Function getSchoolCode(ByVal schoolCodeArray() As Byte) As String
        ' Eight bytes (indexes 3, 1, 4, 5, 7, 9, 10 and 23), each reduced mod 100, are written as
        ' decimal with no zero padding. An uppercase letter (65 to 90) gives two digits, for
        ' example 77 for 'M', so an all-letter name yields 16 digits.
        Dim intSchoolCodeArray1 As Integer = CInt(schoolCodeArray.GetValue(3)) Mod 100
        Dim intSchoolCodeArray10 As Integer = CInt(schoolCodeArray.GetValue(1)) Mod 100
        Dim intSchoolCodeArray2 As Integer = CInt(schoolCodeArray.GetValue(4)) Mod 100
        Dim intSchoolCodeArray4 As Integer = CInt(schoolCodeArray.GetValue(5)) Mod 100
        Dim intSchoolCodeArray7 As Integer = CInt(schoolCodeArray.GetValue(7)) Mod 100
        Dim intSchoolCodeArray11 As Integer = CInt(schoolCodeArray.GetValue(9)) Mod 100
        Dim intSchoolCodeArray5 As Integer = CInt(schoolCodeArray.GetValue(10)) Mod 100
        Dim intSchoolCodeArray3 As Integer = CInt(schoolCodeArray.GetValue(23)) Mod 100

        Dim strSchoolCodeArray(7) As String
        strSchoolCodeArray(0) = intSchoolCodeArray1.ToString()
        strSchoolCodeArray(1) = intSchoolCodeArray10.ToString()
        strSchoolCodeArray(2) = intSchoolCodeArray2.ToString()
        strSchoolCodeArray(3) = intSchoolCodeArray4.ToString()
        strSchoolCodeArray(4) = intSchoolCodeArray7.ToString()
        strSchoolCodeArray(5) = intSchoolCodeArray11.ToString()
        strSchoolCodeArray(6) = intSchoolCodeArray5.ToString()
        strSchoolCodeArray(7) = intSchoolCodeArray3.ToString()

        Return strSchoolCodeArray(0) + strSchoolCodeArray(1) + strSchoolCodeArray(2) + strSchoolCodeArray(3) + strSchoolCodeArray(4) + strSchoolCodeArray(5) + strSchoolCodeArray(6) + strSchoolCodeArray(7)
    End Function

    Private Function validateTrialKey(ByVal LicenseKey As String, ByVal SchoolName As String) As Boolean
        Dim retVal As Boolean = True

        'Obtain the last 4 checksum digits from the string
        Dim LastFourDigits As String = LicenseKey.Substring(2, 1) + LicenseKey.Substring(8, 1) + LicenseKey.Substring(11, 1) + LicenseKey.Substring(17, 1)
        'Obtain the 16 character code from the string
        Dim code As String = LicenseKey.Remove(17, 1).Remove(11, 1).Remove(8, 1).Remove(2, 1)
        'Perform a modulo 8542 algorithm to verify the first 4 checksum digits
        Dim firstCheckSumComponent As Long = CLng(code)

        ' CLng throws on any non-digit; the callers catch that.
        If firstCheckSumComponent Mod 8542 <> CInt(LastFourDigits) Then
            retVal = False
        End If

        'Convert the Jumbled String to a Char Array
        Dim codeArr() As Char = code.ToCharArray()
        'Unjumble the code back 
        Dim codeString As String = (codeArr(12).ToString() & codeArr(7).ToString() & codeArr(14).ToString() & codeArr(2).ToString() & codeArr(1).ToString() & codeArr(6).ToString() & codeArr(10).ToString() & codeArr(8).ToString() & codeArr(11).ToString() & codeArr(5).ToString() & codeArr(0).ToString() & codeArr(13).ToString() & codeArr(4).ToString() & codeArr(9).ToString() & codeArr(15).ToString() & codeArr(3).ToString())
        Dim cod As Long = CLng(codeString)

        Dim schoolCode As String = "4816469743".ToUpper()
        ' The expected code comes from this fixed literal, not from SchoolName.
        Dim schoolCodeArrayMatch() As Byte = Encoding.ASCII.GetBytes(schoolCode.ToCharArray())
        'Generate school code
        Dim schoolCodeMatch As String = CInt(schoolCodeArrayMatch(0) Mod 100).ToString() & CInt(schoolCodeArrayMatch(3) Mod 100).ToString() & CInt(schoolCodeArrayMatch(6) Mod 100).ToString() & CInt(schoolCodeArrayMatch(9) Mod 100).ToString()


        'Obtain school code
        Dim schoolCodeReceived As String = codeString.Substring(0, 8)
        'Check if school code corresponds
        If schoolCodeMatch = schoolCodeReceived Then
        Else
            retVal = False
            ' A mismatch returns at once, without reading the date.
            Return retVal
        End If

        '=================================================================================================
        'CHECK IF THE TRIAL LICENCE IS STILL VALID
        '=================================================================================================
        'Obtain expiry date string
        Dim dateString As String = codeString.Substring(8, 8)
        Dim currentDate As Date = Now().Date()
        Dim cultureInfo As New Globalization.CultureInfo("en-AU", True)
        ' The last eight digits are read as DDMMYYYY, rebuilt as DD/MM/YYYY and parsed with en-AU,
        ' which puts the day first.
        Dim expiryDate As Date = DateTime.Parse(dateString.Substring(0, 2) + "/" + dateString.Substring(2, 2) + "/" + dateString.Substring(4, 4), cultureInfo)

        'Check if Expiry Date is over
        If currentDate <= expiryDate Then
        Else
            retVal = False
        End If

        Return retVal
    End Function

    Public Function isTrial(ByVal LicenseKey As String, ByVal SchoolName As String) As Boolean
        Try
            If validateTrialKey(LicenseKey, SchoolName) Then
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try

        ' Return Nothing in a Boolean function yields False.
        Return Nothing
    End Function

    Public Function isValid(ByVal LicenseKey As String, ByVal SchoolName As String) As Boolean
        Try
            ' Exceptions from a malformed trial key are ignored, so the full-key check below still
            ' runs.
            If validateTrialKey(LicenseKey, SchoolName) Then
                Return True
            End If
        Catch ex As Exception
        End Try

        Try

            Dim retVal As Boolean = True

            Dim codeString As String = getJumbledCodeString(LicenseKey)
            Dim codeStringLong As Long = CLng(codeString)

            ' A checksum mismatch sets the result to False, but the school comparison still runs.
            If (codeStringLong Mod 8754 <> getCheckSum(LicenseKey)) Then
                retVal = False
            End If


            Dim codeArr() As Char = codeString.ToCharArray()
            Dim code As String = getCodeString(codeArr)
            Dim codeLong As Long = CLng(code)

            'Generate SchoolCode from School Name
            Dim paddedSchoolName As String = getPaddedSchoolString(SchoolName)
            Dim schoolCodeArray() As Byte = Encoding.ASCII.GetBytes(paddedSchoolName.ToCharArray())
            Dim schoolCodeMatch As String = getSchoolCode(schoolCodeArray)

            'Obtain school code from the License Key
            Dim schoolCodeReceived As String = getReceivedSchoolCode(code.Substring(0, 16))

            If Not (schoolCodeMatch = schoolCodeReceived) Then
                retVal = False
            End If

            Return retVal

        Catch
            ' Any parse or index error rejects the key.
            Return False
        End Try
    End Function


	Public Function ValidateElvaRiaLDAPLicense() As Boolean
		' An empty or missing key fails parsing inside isValid and gives False.
		Return Me.isValid(Me.GetLicenseKey(), Me.getSchoolName())
	End Function

	Function getLicenseExpiryDate(ByVal licenseKey As String, ByVal schoolName As String) As Date
		Try
			' In this layout, the first 16 characters hold the code and the last four the check
			' digits; the date comes from the last eight reordered characters, and any failure
			' returns Date.MinValue.
			Dim LastFourDigits As String = licenseKey.Substring(16, 4)
			Dim code As String = licenseKey.Substring(0, 16)
			Dim codeLong As Long = CLng(code)
			Dim codeArr() As Char = code.ToCharArray()
			Dim codeString As String = (codeArr(12).ToString() & codeArr(7).ToString() & codeArr(14).ToString() & codeArr(2).ToString() & codeArr(1).ToString() & codeArr(6).ToString() & codeArr(10).ToString() & codeArr(8).ToString() & codeArr(11).ToString() & codeArr(5).ToString() & codeArr(0).ToString() & codeArr(13).ToString() & codeArr(4).ToString() & codeArr(9).ToString() & codeArr(15).ToString() & codeArr(3).ToString())
			Dim cod As Long = CLng(codeString)

			'Generate SchoolCode from School Name
			Dim paddedSchoolName As String = schoolName.ToUpper().PadRight(10, "M"c)
			Dim schoolCodeArray() As Byte = Encoding.ASCII.GetBytes(paddedSchoolName.ToCharArray())
			Dim schoolCodeMatch As String = CInt(schoolCodeArray(0) Mod 100).ToString() & CInt(schoolCodeArray(3) Mod 100).ToString() & CInt(schoolCodeArray(6) Mod 100).ToString() & CInt(schoolCodeArray(9) Mod 100).ToString()

			'Check if the codestring corresponds at all to the school code
			Dim schoolCodeReceived As String = codeString.Substring(0, 8)
			Dim dateString As String = codeString.Substring(8, 8)

			Dim cultureInfo As New Globalization.CultureInfo("en-AU", True)
			Dim expiryDate As Date = DateTime.Parse(dateString.Substring(0, 2) + "/" + dateString.Substring(2, 2) + "/" + dateString.Substring(4, 4), cultureInfo)
			Return expiryDate
		Catch ex As Exception
			Return Date.MinValue
		End Try
	End Function

	Public Function licenseKeyExists() As Boolean
		' Or evaluates both registry reads; the result is False only when either one returns
		' Nothing.
		If Me.GetLicenseKey() Is Nothing Or Me.getSchoolName() Is Nothing Then
			Return False
		Else
			Return True
		End If
	End Function
End Class

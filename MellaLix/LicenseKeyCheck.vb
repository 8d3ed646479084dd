' Works out the product's licensing state from values under one HKEY_LOCAL_MACHINE key. It checks
' a license key and school name for a checksum, a school code and an expiry date, and it keeps
' encoded first-use and last-use dates for a 30-day trial and a clock-rollback check. Key parsing
' runs through getJumbledCodeString and then getCodeString's fixed reordering; after that, the
' first eight digits must match a code built from the school name and the last eight hold the
' expiry date as ddMMyyyy. GetRegistrationResult reduces everything to one status code in a fixed
' priority order, and GetRegistrationMessage turns that code into text. Dates are stored as
' 200000000000 minus 1928 times the ddMMyyyy number, and the readers write today's value when it
' is absent.
Imports Microsoft.Win32
Imports System.IO
Imports System.text

Public Class LicenseKeyCheck


    ''' <summary>
    ''' Reads the stored key with its dashes removed; any failure returns an empty string, including
    ''' a missing registry key, where regKey is Nothing and GetValue throws.
    ''' </summary>
    Function getLicenseKey() As String
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")
            Dim RegKeyValue As String = regKey.GetValue("License Key").ToString.Replace("-", "")
            regKey.Close()
            Return RegKeyValue
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' If the key cannot be opened, the function ends without a Return and yields Nothing, while an
    ''' exception yields an empty string; the Using block disposes the key on every path.
    ''' </summary>
    Public Function GetSchoolName() As String

        Try
            Using regKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")
                If regKey IsNot Nothing Then Return regKey.GetValue("School Name")
            End Using

        Catch ex As Exception
            Return String.Empty
        End Try

    End Function
    ''' <summary>
    ''' Characters 16 to 19 of the dash-free key hold a four-digit checksum; a key shorter than 20
    ''' characters throws here.
    ''' </summary>
    Function getCheckSum(ByVal licenseKey As String) As Integer
        Return Integer.Parse(licenseKey.Substring(16, 4))
    End Function

    Function getReceivedSchoolCode(ByVal codeString As String) As String
        Return codeString.Substring(0, 8)
    End Function

    ''' <summary>
    ''' The first 16 characters carry the payload digits in scrambled order.
    ''' </summary>
    Function getJumbledCodeString(ByVal licenseKey As String) As String
        Return licenseKey.Substring(0, 16)
    End Function

    ''' <summary>
    ''' Unscrambles with a fixed permutation: output position 0 takes input 12, position 1 takes
    ''' input 7, and so on, so the array needs at least 16 elements.
    ''' </summary>
    Function getCodeString(ByVal codeArray() As Char)
        Return codeArray(12).ToString + codeArray(7).ToString + codeArray(14).ToString + codeArray(2).ToString + codeArray(1).ToString + codeArray(6).ToString + codeArray(10).ToString + codeArray(8).ToString + codeArray(11).ToString + codeArray(5).ToString + codeArray(0).ToString + codeArray(13).ToString + codeArray(4).ToString + codeArray(9).ToString + codeArray(15).ToString + codeArray(3).ToString

    End Function

    ''' <summary>
    ''' Padding with M to at least ten characters makes indexes 0, 3, 6 and 9 exist for
    ''' getSchoolCode; a longer name is not cut.
    ''' </summary>
    Function getPaddedSchoolString(ByVal schoolName As String) As String
        Return schoolName.ToUpper.PadRight(10, "M")
    End Function

    ''' <summary>
    ''' For "AB" padded to "ABMMMMMMMM", the bytes at 0, 3, 6 and 9 are 65, 77, 77, 77, giving
    ''' "65777777"; upper-case letters and digits each give two digits, so the code is normally
    ''' eight characters.
    ''' </summary>
    Function getSchoolCode(ByVal schoolCodeArray() As Byte) As String
        Return (schoolCodeArray(0) Mod 100).ToString + (schoolCodeArray(3) Mod 100).ToString + (schoolCodeArray(6) Mod 100).ToString + (schoolCodeArray(9) Mod 100).ToString

    End Function
    ''' <summary>
    ''' Checks the checksum and school binding but not expiry; both tests always run, either can
    ''' clear the flag, and any parse or index failure returns False.
    ''' </summary>
    Function isValid(ByVal LicenseKey As String, ByVal SchoolName As String) As Boolean
        Try
            Dim Flag_Valid As Boolean = True

            ' The 16 digits read as a number, taken mod 9482, must equal the checksum; if they
            ' read as 9483, then 9483 mod 9482 = 1, so the checksum field must be 0001.
            Dim jumbledCodeString As String = getJumbledCodeString(LicenseKey)

            'false if the first 16 digits do not match the checksum
            If CLng(jumbledCodeString) Mod 9482 <> getCheckSum(LicenseKey) Then
                Flag_Valid = False
            End If

            Dim PaddedCodeString As String = getCodeString(jumbledCodeString.ToCharArray())
            Dim PaddedCodeLong As Long = CLng(PaddedCodeString)

            Dim PaddedSchoolString As String = getPaddedSchoolString(SchoolName)
            ' ASCII encoding turns each non-ASCII character into '?', so such a character at a
            ' sampled position contributes 63.
            Dim schoolNameLongArray As Byte() = System.Text.Encoding.ASCII.GetBytes(PaddedSchoolString.ToCharArray)

            'false if the school name does not match the relevant part of the paddedCodeString
            If getSchoolCode(schoolNameLongArray) <> getReceivedSchoolCode(PaddedCodeString.Substring(0, 8)) Then
                Flag_Valid = False
            End If

            Return Flag_Valid

        Catch err As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Runs the same checks as isValid, written inline, and adds an expiry test on digits 8 to 15
    ''' of the unscrambled string.
    ''' </summary>
    Function validateLicenseKeyandSchoolName(ByVal LicenseKey As String, ByVal SchoolName As String) As Boolean

        Try
            Dim Flag_Valid As Boolean = True
            Dim FirstSixteen As String = getJumbledCodeString(LicenseKey)


            If CLng(FirstSixteen) Mod 9482 <> getCheckSum(LicenseKey) Then
                Flag_Valid = False
            End If

            Dim PaddedCodeString As String = getCodeString(FirstSixteen.ToCharArray())
            Dim PaddedCodeLong As Long = CLng(PaddedCodeString)

            Dim ValidatedSchoolString As String = SchoolName.ToUpper.PadRight(10, "M")
            Dim schoolNameLongArray As Byte() = System.Text.Encoding.ASCII.GetBytes(ValidatedSchoolString.ToCharArray)
            Dim LetterString As String = (schoolNameLongArray(0) Mod 100).ToString + (schoolNameLongArray(3) Mod 100).ToString + (schoolNameLongArray(6) Mod 100).ToString + (schoolNameLongArray(9) Mod 100).ToString
            Dim LetterstringExtract As String = PaddedCodeString.Substring(0, 8)

            If LetterString <> LetterstringExtract Then

                Flag_Valid = False

            End If

            ' The expiry digits are ddMMyyyy: positions 4 to 7 give the year, 2 to 3 the month and
            ' 0 to 1 the day.
            Dim ExpiryDateString As String = PaddedCodeString.Substring(8, 8)
            Dim currentNow As DateTime = Now.Date
            ' The substrings convert implicitly to Integer; an impossible date throws, and the
            ' Catch returns False.
            Dim expiryDate As New DateTime(ExpiryDateString.Substring(4, 4), ExpiryDateString.Substring(2, 2), ExpiryDateString.Substring(0, 2))

            ' Only a later day fails, so the key stays valid through the whole expiry day.
            If currentNow > expiryDate Then
                Flag_Valid = False
            End If

            Return Flag_Valid

        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' A failed registry read reaches the validator as an empty string or Nothing, which fails
    ''' parsing, so the result is False.
    ''' </summary>
    Function validateElvaRiaLicense() As Boolean

        Dim LicenseKey As String = getLicenseKey()
        Dim SchoolName As String = GetSchoolName()
        Return validateLicenseKeyandSchoolName(LicenseKey, SchoolName)
    End Function

    ''' <summary>
    ''' Decodes the expiry date the same way as validateLicenseKeyandSchoolName but checks neither
    ''' the checksum nor the school code, so a key that fails validation can still yield a date; a
    ''' short, non-numeric or impossible key gives DateTime.MinValue.
    ''' </summary>
    Function getLicenseExpiryDate(ByVal licenseKey As String, ByVal schoolName As String) As DateTime

        Try
            Dim checkSum As String = licenseKey.Substring(16, 4)

            Dim jumbledCodeString As String = licenseKey.Substring(0, 16)
            Dim jumbledCodeLong As Long = CLng(jumbledCodeString)

            Dim paddedCodeString As String = (jumbledCodeString(12).ToString + jumbledCodeString(7).ToString + jumbledCodeString(14).ToString + jumbledCodeString(2).ToString + jumbledCodeString(1).ToString + jumbledCodeString(6).ToString + jumbledCodeString(10).ToString + jumbledCodeString(8).ToString + jumbledCodeString(11).ToString + jumbledCodeString(5).ToString + jumbledCodeString(0).ToString + jumbledCodeString(13).ToString + jumbledCodeString(4).ToString + jumbledCodeString(9).ToString + jumbledCodeString(15).ToString + jumbledCodeString(3).ToString)
            Dim paddedCodeLong As Long = CLng(paddedCodeString)

            Dim paddedSchoolString As String = schoolName.ToUpper.PadRight(10, "M")
            Dim schoolNameLongArray As Byte() = System.Text.Encoding.ASCII.GetBytes(paddedSchoolString.ToCharArray)
            Dim schoolCode As String = (schoolNameLongArray(0) Mod 100).ToString + (schoolNameLongArray(3) Mod 100).ToString + (schoolNameLongArray(6) Mod 100).ToString + (schoolNameLongArray(9) Mod 100).ToString
            Dim receivedSchoolCode As String = paddedCodeString.Substring(0, 8)
            Dim receivedExpiryDate As String = paddedCodeString.Substring(8, 8)

            Dim expiryDate As New DateTime(receivedExpiryDate.Substring(4, 4), receivedExpiryDate.Substring(2, 2), receivedExpiryDate.Substring(0, 2))

            Return expiryDate

        Catch ex As Exception
            Return DateTime.MinValue
        End Try


    End Function
    ''' <summary>
    ''' The trial runs 30 days from the first-use date: once today is past day 30 the result is -1,
    ''' and on the last day it is 0. Both dates are midnight, so TotalDays is whole and its text
    ''' parses as an Integer; first use ten days ago gives 20. An exception gives 0.
    ''' </summary>
    Public Function GetNumberOfDaysLeft() As Integer
        Try

            Dim theToday As DateTime = DateTime.Today
            If theToday > GetFirstUseDate.AddDays(30) Then
                Return -1
            End If
            Return Integer.Parse(GetFirstUseDate.AddDays(30).Subtract(theToday).TotalDays)

        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Computes the same result as the parameterless overload, reading the stored first-use date
    ''' itself.
    ''' </summary>
    Public Function GetNumberOfDaysLeft(ByVal FirstUseDate As String) As Integer
        Try

            Dim theToday As DateTime = DateTime.Today
            If theToday > GetFirstUseDate.AddDays(30) Then
                Return -1
            End If
            Return Integer.Parse(GetFirstUseDate.AddDays(30).Subtract(theToday).TotalDays)

        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Maps a status code from GetRegistrationResult to text; codes with no Case, including 0,
    ''' leave the Select without a Return and yield Nothing.
    ''' </summary>
    Public Function GetRegistrationMessage(ByVal result As Integer) As String
        Select Case result
            Case 1 'Clock has been altered
                ' A fresh instance can call the private GetLastUseDate; each of the three calls
                ' re-reads and re-decodes the registry value.
                Dim lk As New LicenseKeyCheck
                Return "The system clock has been reversed since ElvaRia Publisher was last operated. For this reason, ElvaRia Publisher will no longer function on this computer until the original date has been restored." & vbCrLf & vbCrLf & _
                       "ElvaRia Publisher was last used on " & lk.GetLastUseDate.Day.ToString & "/" & lk.GetLastUseDate.Month.ToString & "/" & lk.GetLastUseDate.Year.ToString & ". Please ensure that the system clock is corrected relative to this date."

            Case 2 'Trial expired

                Return "Your 30 day trial of ElvaRia has expired." & vbCrLf & vbCrLf & _
                       "Please register online to obtain ElvaRia activation key." & vbCrLf & vbCrLf & _
                       "For more information please visit " & ElvaRia.Resources.HelpSupport

            Case 3 'Trial valid
                ' A result of 0 means today is the last trial day, and 1 takes the singular
                ' wording.
                Dim trialDaysLeft As Integer = GetNumberOfDaysLeft(GetFirstUseDate)
                Select Case trialDaysLeft
                    Case 0
                        Return "Your 30 day trial of ElvaRia will expire at the end of today." & vbCrLf & vbCrLf & _
                               "Please register with ElvaRia to obtain a ElvaRia activation key."
                    Case 1
                        Return "Your 30 day trial of ElvaRia will expire in 1 day." & vbCrLf & vbCrLf & _
                               "Please register with ElvaRia to obtain a ElvaRia activation key."
                    Case Else
                        Return "Your 30 day trial of ElvaRia will expire in " & trialDaysLeft & " days." & vbCrLf & vbCrLf & _
                               "Please register with ElvaRia to obtain a ElvaRia activation key."
                End Select
            Case 4
                Return "ElvaRia has a valid activate key"
            Case 5
                Return "ElvaRia has an invalid activate key." & vbCrLf & vbCrLf & "Please contact ElvaRia to obtain a valid ElvaRia activate key."
            Case 6
                Return "ElvaRia has expired." & vbCrLf & vbCrLf & _
                       "Please re-activate ElvaRia."
            Case 7
                ' Assigning TotalDays to an Integer rounds it, but both dates are midnight, so the
                ' value is already whole; code 7 arises only when fewer than 10 days remain.
                Dim daysLeft As Integer = getLicenseExpiryDate(getLicenseKey(), GetSchoolName).Subtract(DateTime.Today).TotalDays
                If daysLeft = 1 Then
                    Return "ElvaRia will expire in " & daysLeft & " day." & vbCrLf & vbCrLf & _
                           "Please re-activate ElvaRia."
                ElseIf daysLeft = 0 Then
                    Return "ElvaRia will expire at the end of today." & vbCrLf & vbCrLf & _
                           "Please re-activate ElvaRia."
                Else
                    Return "ElvaRia will expire in " & daysLeft & " days." & vbCrLf & vbCrLf & _
                           "Please re-activate ElvaRia."
                End If

        End Select
    End Function


    ''' <summary>
    ''' The checks run in priority order: 0 after a failed or tampered last-use read, 1 for a
    ''' reversed clock, 7, 4, 5 and 6 for key states, then 2 or 3 for the trial. Any exception
    ''' counts as a running trial.
    ''' </summary>
    Function GetRegistrationResult() As Integer

        Try
            'first see if the clock has been reduced since last startup
            'something has been done illegally if zero is returned by GetLastUseDate
            Dim lastUseDate As DateTime = GetLastUseDate()
            ' GetLastUseDate returns MinValue after its tampering message or an error, and 0 stops
            ' every later check.
            If lastUseDate = DateTime.MinValue Then
                'Reinstall scenario
                Return 0
            End If

            ' A stored value that fails the 1928 divisibility test decodes to year 3000 and also
            ' lands here.
            If lastUseDate > DateTime.Today Then
                Return 1
            End If

            'licence key expires within 10 days
            If licenseKeyExists() And validateElvaRiaLicense() And getLicenseExpiryDate(getLicenseKey(), GetSchoolName).Subtract(DateTime.Today).TotalDays < 10 Then
                ' VB's And does not short-circuit, so the expiry lookup runs even when the key is
                ' invalid; code 7 still needs all three operands to be True.
                Return 7
            End If

            'see if the licence is valid using the licence keys stored in the registry
            If licenseKeyExists() And validateElvaRiaLicense() Then
                ' This test must follow the code-7 test, because a key near expiry passes it too.
                Return 4
            End If

            'licence key exists but it is invalid
            If licenseKeyExists() And Not isValid(getLicenseKey(), GetSchoolName()) Then
                ' A key that fails the structural checks in isValid gets code 5 before its expiry
                ' date is ever considered.
                Return 5
            End If

            'licence key exists but it has expired
            If licenseKeyExists() And getLicenseExpiryDate(getLicenseKey(), GetSchoolName()) < DateTime.Today Then
                ' The key is structurally valid here but failed validation, so its decoded expiry
                ' date is compared with today.
                Return 6
            End If

            'Trial scenario
            If GetNumberOfDaysLeft(GetFirstUseDate) < 0 Then
                ' GetNumberOfDaysLeft returns -1 only after the 30 days end, so 0 still counts as
                ' a trial day.
                Return 2
            Else
                Return 3
            End If
        Catch ex As Exception
            Return 3
        End Try

    End Function

#Region " ElvaRia Trial Check"

    ''' <summary>
    ''' Or evaluates both registry reads every time; the result is False only when either one
    ''' returns Nothing.
    ''' </summary>
    Function licenseKeyExists() As Boolean
        If getLicenseKey() Is Nothing Or GetSchoolName() Is Nothing Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Decodes AssemblyID_A by reversing the stored encoding. VB's Object comparison treats a
    ''' missing value as equal to "", so the first call writes today's value before decoding.
    ''' </summary>
    Private Function GetFirstUseDate() As DateTime
        Try
            Dim regKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")

            If regKey.GetValue("AssemblyID_A") = "" Then
                'the value doesn't exist. write it.
                SetFirstUseDate()
            End If

            Dim firstUseDate As Long = 200000000000 - Long.Parse(regKey.GetValue("AssemblyID_A"))
            ' A value that is not an exact multiple of 1928 decodes to a fixed date in 1900, so
            ' the trial counts as long over.
            If firstUseDate Mod 1928 <> 0 Then
                Return New DateTime(1900, 1, 1)
            Else
                firstUseDate = firstUseDate / 1928
                ' Dividing restores the ddMMyyyy number exactly. A day below 10 loses its leading
                ' zero as a Long, so PadLeft brings back eight digits before slicing.
                Dim firstUseDateString As String = firstUseDate.ToString.PadLeft(8, "0")
                Return New DateTime(firstUseDateString.Substring(4, 4), firstUseDateString.Substring(2, 2), firstUseDateString.Substring(0, 2))
            End If
        Catch ex As Exception
            ' MinValue plus 30 days is still before today, so GetNumberOfDaysLeft reports an
            ' expired trial after this failure.
            MsgBox("An error has occurred whilst configuring the ElvaRia Publisher settings. Error: -1781" & vbCr & vbCr & "Please restart ElvaRia Publisher and try again.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
            Return DateTime.MinValue
        End Try
    End Function

    ''' <summary>
    ''' When AssemblyID_B is missing and the installer's log file in the startup folder is 100 bytes
    ''' or larger, the registry counts as altered: a message shows and MinValue leads to status 0.
    ''' Otherwise today's value is written.
    ''' </summary>
    Private Function GetLastUseDate() As DateTime
        Try
            Dim regKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")

            If regKey.GetValue("AssemblyID_B") = "" Then
                'the value doesn't exist. write it.
                'if the user has uninstalled and reinstalled then this id will exist but the filesystem will not have been deleted. This check finds the installer files and if they are present and AssemblyID_B does not exist then assume a reinstall takes place
                If File.Exists(Application.StartupPath & "\RenvoVelRequests.txt") Then
                    Dim ElvaRiaLibLogfile As FileInfo = New FileInfo(Application.StartupPath & "\RenvoVelRequests.txt")
                    If ElvaRiaLibLogfile.Length < 100 Then
                        SetLastUseDate()
                    Else
                        MsgBox("ElvaRia Publisher has detected that the ElvaRia system registry values have been altered. Error: -1010." & vbCr & vbCr & "Please contact ElvaRia to rectify this problem.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                        Return DateTime.MinValue
                    End If
                Else
                    SetLastUseDate()
                End If
            End If

            Try
                ' Parsing here only tests the value; a non-numeric one is overwritten with today's
                ' value, and any failure of that write is ignored.
                Dim T As Object = Long.Parse(regKey.GetValue("AssemblyID_B").ToString.Trim)

            Catch ex2 As Exception
                Try
                    SetLastUseDate()
                Catch
                End Try
            End Try

            Dim lastUseDate As Long = 200000000000 - Long.Parse(regKey.GetValue("AssemblyID_B").ToString.Trim)
            ' A non-multiple of 1928 decodes to year 3000, which GetRegistrationResult reads as a
            ' reversed clock.
            If lastUseDate Mod 1928 <> 0 Then
                Return New DateTime(3000, 1, 1)
            Else
                lastUseDate = lastUseDate / 1928
                Dim lastUseDateString As String = lastUseDate.ToString.PadLeft(8, "0")
                Return New DateTime(lastUseDateString.Substring(4, 4), lastUseDateString.Substring(2, 2), lastUseDateString.Substring(0, 2))
            End If
        Catch ex As Exception
            MsgBox("An error has occurred whilst configuring the ElvaRia Publisher settings. Error: -1782" & vbCr & vbCr & "Please restart ElvaRia Publisher and try again." & vbCr & vbCr & ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
            Return DateTime.MinValue
        End Try
    End Function

    ''' <summary>
    ''' Encodes today as 200000000000 minus 1928 times the ddMMyyyy number, with day and month
    ''' zero-padded to two digits. A log file of 100 bytes or more makes it store a fixed value
    ''' instead of today's.
    ''' </summary>
    Private Sub SetFirstUseDate()
        Try

            Dim regKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library", True)
            Dim FirstUseValue As Long = 200000000000 - (1928 * Long.Parse(DateTime.Today.Day.ToString.PadLeft(2, "0") + DateTime.Today.Month.ToString.PadLeft(2, "0") + DateTime.Today.Year.ToString.PadLeft(4, "0")))

            'check the size of the file created by the installer, named 'RenvoVelRequests.txt'

            If File.Exists(Application.StartupPath & "\RenvoVelRequests.txt") Then
                Dim ElvaRiaLibLogfile As FileInfo = New FileInfo(Application.StartupPath & "\RenvoVelRequests.txt")
                If ElvaRiaLibLogfile.Length < 100 Then
                    regKey.SetValue("AssemblyID_A", FirstUseValue.ToString)
                Else
                    regKey.SetValue("AssemblyID_A", 1157152.ToString)
                End If
            Else
                regKey.SetValue("AssemblyID_A", FirstUseValue.ToString)
            End If

            regKey.Close()
        Catch ex As Exception
            MsgBox("An error has occurred whilst configuring the ElvaRia Publisher settings. Error: -1780" & vbCr & vbCr & "Please restart ElvaRia Publisher and try again.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
        End Try
    End Sub

    ''' <summary>
    ''' Stores today in AssemblyID_B with the same encoding; GetRegistrationResult returns 1
    ''' whenever this stored date is later than today.
    ''' </summary>
    Public Sub SetLastUseDate()
        Try
            Dim regKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library", True)
            Dim LastUseValue As Long = 200000000000 - (1928 * Long.Parse(DateTime.Today.Day.ToString.PadLeft(2, "0") + DateTime.Today.Month.ToString.PadLeft(2, "0") + DateTime.Today.Year.ToString.PadLeft(4, "0")))

            regKey.SetValue("AssemblyID_B", LastUseValue.ToString)
            regKey.Close()
        Catch ex As Exception
            MsgBox("An error has occurred whilst configuring the ElvaRia Publisher settings. Error: -1780" & vbCr & vbCr & "Please restart ElvaRia Publisher and try again.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
        End Try
    End Sub
#End Region
End Class

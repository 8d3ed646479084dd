' Decides the licensing state: either a registered key tied to the school name with an expiry
' date, or a 30-day trial counted from a stored first-use date. GetRegistrationResult returns a
' code from 0 to 7, and GetRegistrationMessage turns that code into user text. A key is 20 digits:
' the first 16 are permuted and the last four are a checksum. The first-use and last-use dates are
' stored in the AssemblyID_A and AssemblyID_B registry values as 200000000000 − 1928 × (date as
' ddMMyyyy). SetFirstUseDate and SetLastUseDate write these values, and GetFirstUseDate and
' GetLastUseDate decode and check them. A last-use date later than today is reported as a reversed
' clock.
Imports Microsoft.Win32
Imports System.IO

Friend Class LicenseKeyCheck

    Private Const LIBRARY_KEY_NAME As String = "Software\\ElvaRia\\ElvaRia Library"
    ''' <summary>
    ''' Set from LibraryInfo.BinaryDirPath. Used only to locate RenvoVelRequests.txt; the Shared
    ''' methods do not use it.
    ''' </summary>
    Private appPath As String


    Sub New()
        appPath = ElvaRia.Data.Local.LibraryInfo.BinaryDirPath
    End Sub

    Public Shared Function GetLicenseKey() As String


        Try
            ' CreateSubKey opens the key or creates it, and the String.Empty default covers a
            ' missing value. Either way the result is an empty string rather than Nothing.
            Using regKey As RegistryKey = Registry.LocalMachine.CreateSubKey(LIBRARY_KEY_NAME)
                '-- Get the License Key
                Return regKey.GetValue("License Key", CObj(String.Empty)).ToString.Replace("-", String.Empty)
            End Using
        Catch
            '-- Assume an error means that we have no License key
        End Try
        Return String.Empty
    End Function

    Public Shared Function GetSchoolName() As String

        Try
            Using regKey As RegistryKey = Registry.LocalMachine.CreateSubKey(LIBRARY_KEY_NAME)
                '-- Get the School Name
                Return CType(regKey.GetValue("School Name", CObj(String.Empty)), String)
            End Using
        Catch
            '-- Assume an error means that we have no School name
        End Try
        Return String.Empty
    End Function

    Public Function GetCheckSum(ByVal licenseKey As String) As Integer
        ' The checksum is the last four digits, positions 16–19.
        Return Integer.Parse(licenseKey.Substring(16, 4))
    End Function

    Public Function getReceivedSchoolCode(ByVal codeString As String) As String
        Return codeString.Substring(0, 8)
    End Function

    Public Function getJumbledCodeString(ByVal licenseKey As String) As String
        Return licenseKey.Substring(0, 16)
    End Function

    Public Function getCodeString(ByVal codeArray() As Char) As String
        Return codeArray(12).ToString & codeArray(7).ToString & codeArray(14).ToString & codeArray(2).ToString & codeArray(1).ToString & codeArray(6).ToString & codeArray(10).ToString & codeArray(8).ToString & codeArray(11).ToString & codeArray(5).ToString & codeArray(0).ToString & codeArray(13).ToString & codeArray(4).ToString & codeArray(9).ToString & codeArray(15).ToString & codeArray(3).ToString
    End Function

    Public Function getPaddedSchoolString(ByVal schoolName As String) As String
        ' Padding to 10 characters guarantees that index 9, read by getSchoolCode, exists.
        Return schoolName.ToUpper.PadRight(10, "M"c)
    End Function

    Public Function getSchoolCode(ByVal schoolCodeArray() As Byte) As String
        ' Bytes 0, 3, 6 and 9, each Mod 100. For bytes 10–99 each gives two digits, so the code is
        ' eight digits long.
        Return (schoolCodeArray(0) Mod 100).ToString & (schoolCodeArray(3) Mod 100).ToString & (schoolCodeArray(6) Mod 100).ToString & (schoolCodeArray(9) Mod 100).ToString
    End Function

    ''' <summary>
    ''' Checks the checksum and school code but not the expiry date. GetRegistrationResult relies on
    ''' this to tell an invalid key (5) from an expired one (6).
    ''' </summary>
    Public Function isValid(ByVal LicenseKey As String, ByVal SchoolName As String) As Boolean
        Try
            Dim returnValue As Boolean = True


            Dim jumbledCodeString As String = getJumbledCodeString(LicenseKey)

            ' If the first 16 digits as a number leave remainder 37 after Mod 9482, the last four
            ' must be "0037". Integer.Parse accepts the leading zeros.
            If CLng(jumbledCodeString) Mod 9482 <> GetCheckSum(LicenseKey) Then
                returnValue = False
            End If

            Dim codeArray() As Char = jumbledCodeString.ToCharArray
            Dim codeString As String = getCodeString(codeArray)
            Dim junk1 As Long = CLng(codeString) ' this 'if exists' will check to see if codestring consists of numbers only.


            Dim schoolString As String = getPaddedSchoolString(SchoolName)
            Dim schoolArray() As Byte = System.Text.Encoding.ASCII.GetBytes(schoolString.ToCharArray)

            ' The Substring here and in getReceivedSchoolCode both take the first eight
            ' characters, so the comparison uses eight digits.
            If getSchoolCode(schoolArray) <> getReceivedSchoolCode(codeString.Substring(0, 8)) Then
                returnValue = False
            End If

            Return returnValue

        Catch

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs the same checks as isValid and adds the expiry date. Any exception, including an
    ''' impossible day or month in the Date constructor, gives False.
    ''' </summary>
    Public Function validateLicenseKeyandSchoolName(ByVal LicenseKey As String, ByVal SchoolName As String) As Boolean
        Try
            Dim returnValue As Boolean = True

            Dim jumbledCodeString As String = getJumbledCodeString(LicenseKey)

            If CLng(jumbledCodeString) Mod 9482 <> GetCheckSum(LicenseKey) Then
                returnValue = False
            End If


            Dim codeArray() As Char = jumbledCodeString.ToCharArray()
            Dim codeString As String = getCodeString(codeArray)
            Dim junk1 As Long = CLng(codeString) ' this 'if exists' will check to see if codestring consists of numbers only.

            Dim schoolString As String = SchoolName.ToUpper.PadRight(10, "M"c)
            Dim schoolArray() As Byte = System.Text.Encoding.ASCII.GetBytes(schoolString.ToCharArray)

            Dim schoolCodeString As String = (schoolArray(0) Mod 100).ToString & (schoolArray(3) Mod 100).ToString & (schoolArray(6) Mod 100).ToString & (schoolArray(9) Mod 100).ToString
            Dim receivedSchoolCode As String = codeString.Substring(0, 8)

            If schoolCodeString <> receivedSchoolCode Then
                returnValue = False
            End If

            Dim dateString As String = codeString.Substring(8, 8)
            Dim expiryDate As New Date( _
             CInt(dateString.Substring(4, 4)), _
             CInt(dateString.Substring(2, 2)), _
             CInt(dateString.Substring(0, 2)))

            Dim todaysDate As Date = Now.Date ' TODAY'S DATE

            ' Both dates are at midnight, so the key stays valid through its expiry day.
            If todaysDate > expiryDate Then
                returnValue = False
            End If

            Return returnValue

        Catch

            Return False
        End Try

    End Function

    Public Function validateElvaRiaLicense() As Boolean

        Return validateLicenseKeyandSchoolName(GetLicenseKey(), GetSchoolName())

    End Function

    ''' <summary>
    ''' Shared so that the registration methods can call it without another instance. On any failure
    ''' it returns Nothing, which is Date.MinValue.
    ''' </summary>
    Public Shared Function GetLicenseExpiryDate(ByVal licenseKey As String, ByVal schoolName As String) As Date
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
            Dim expiryDate As New Date( _
             CInt(expiryDateString.Substring(4, 4)), _
             CInt(expiryDateString.Substring(2, 2)), _
             CInt(expiryDateString.Substring(0, 2)))
            Return expiryDate
        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Days left is first use + 30 − today. On the 30th day after first use this is 0; after that
    ''' the method returns −1. Both dates are at midnight, so TotalDays is whole and its string
    ''' parses as an Integer.
    ''' </summary>
    Public Function GetNumberOfDaysLeft() As Integer
        Try


            Dim today As Date = DateTime.Today


            ' If GetFirstUseDate returns Date.MinValue or 1900-01-01, this gives −1 at once, so
            ' the trial counts as expired.
            If today > GetFirstUseDate.AddDays(30) Then
                Return -1
            End If

            Dim intCheck As Integer = Integer.Parse(CStr(GetFirstUseDate.AddDays(30).Subtract(today).TotalDays))
            Return intCheck
        Catch

            Return 0

        End Try

    End Function

    ''' <summary>
    ''' Does the same calculation as the parameterless overload, with GetFirstUseDate as its source.
    ''' </summary>
    Public Function GetNumberOfDaysLeft(ByVal FirstUseDate As String) As Integer
        Try


            Dim today As Date = DateTime.Today


            If today > GetFirstUseDate.AddDays(30) Then
                Return -1
            End If

            Dim intCheck As Integer = Integer.Parse(CStr(GetFirstUseDate.AddDays(30).Subtract(today).TotalDays))
            Return intCheck
        Catch

            Return 0

        End Try

    End Function

    Public Function GetRegistrationMessage(ByVal result As Integer) As String


        ' The cases are the codes returned by GetRegistrationResult.
        Select Case result ' message based on the return value of license check
            Case 1
                Dim reg As New LicenseKeyCheck()
                ' The date is shown as d/M/yyyy with no zero padding. GetLastUseDate is called
                ' three times, once for each part.
                Return "The system clock has been reversed since ElvaRia Library was last operated. For this reason, ElvaRia Library will no longer function on this computer until the original date has been restored." & vbCrLf & vbCrLf & "ElvaRia Library was last used on " & reg.GetLastUseDate.Day.ToString & "/" & reg.GetLastUseDate.Month.ToString & "/" & reg.GetLastUseDate.Year.ToString & ". Please ensure that the system clock is corrected relative to this date."
            Case 2
                Return "Your 30 day trial of ElvaRia has expired." & vbCrLf & vbCrLf & "Please register ElvaRia Library online to obtain a ElvaRia user licence key." & vbCrLf & vbCrLf & "For more information please visit www.medialibrary.example"
            Case 3
                ' A result of −1 falls to Case Else.
                Dim numberOfDaysLeft As Integer = GetNumberOfDaysLeft(CStr(GetFirstUseDate))
                Select Case numberOfDaysLeft
                    Case 0
                        Return "Your 30 day trial of ElvaRia will expire at the end of today." & vbCrLf & vbCrLf & "Please register ElvaRia Library to obtain a ElvaRia user licence key by simply clicking 'Register Now'."
                    Case 1
                        Return "Your 30 day trial of ElvaRia will expire in 1 day." & vbCrLf & vbCrLf & "Please register ElvaRia Library to obtain a ElvaRia user licence key by simply clicking 'Register Now'."
                    Case Else
                        Return "Your 30 day trial of ElvaRia will expire in " & numberOfDaysLeft & " days." & vbCrLf & vbCrLf & "Please register ElvaRia Library to obtain a ElvaRia user licence key by simply clicking 'Register Now'."
                End Select
            Case 4
                Return "ElvaRia has a valid licence key"
            Case 5
                Return "ElvaRia has an invalid licence key." & vbCrLf & vbCrLf & "Please contact ElvaRia to obtain a valid ElvaRia user licence key."
            Case 6
                Return "ElvaRia has an expired licence key." & vbCrLf & vbCrLf & "Please renew your ElvaRia user licence by simply clicking 'Renew Now'."
            Case 7 'LICENCE NEARLY EXPIRED
                ' Both dates are midnight values, so CInt receives a whole number of days. Zero
                ' means the key expires today.
                Dim numberOfDaysLeft As Integer = CInt(GetLicenseExpiryDate(GetLicenseKey, GetSchoolName).Subtract(Date.Today).TotalDays)
                Select Case numberOfDaysLeft
                    Case 0
                        Return "Your ElvaRia user licence will expire at the end of today." & vbCrLf & vbCrLf & "Please renew your ElvaRia user licence by simply clicking 'Renew Now'."
                    Case 1
                        Return "Your ElvaRia user licence will expire in " & numberOfDaysLeft & " day." & vbCrLf & vbCrLf & "Please renew your ElvaRia user licence by simply clicking 'Renew Now'."
                    Case Else
                        Return "Your ElvaRia user licence will expire in " & numberOfDaysLeft & " days." & vbCrLf & vbCrLf & "Please renew your ElvaRia user licence by simply clicking 'Renew Now'."
                End Select
            Case Else
                Return String.Empty
        End Select

    End Function

    ''' <summary>
    ''' Checks run in this order: 0 when the last-use date could not be read, 1 when the clock has
    ''' gone back, then the key outcomes 7, 4, 5 and 6, and otherwise trial outcomes 2 or 3. Any
    ''' exception gives 3, the trial-running message.
    ''' </summary>
    Public Function GetRegistrationResult() As Integer
        Try

            '-- If system clock has been reversed scenario
            Dim lastUseDate As Date = GetLastUseDate()

            ' New Date(0) equals Date.MinValue, which is what GetLastUseDate returns as Nothing on
            ' error.
            If lastUseDate = New Date(0) Then
                Return 0
            ElseIf lastUseDate > Date.Today Then
                Return 1
            End If

            ' And does not short-circuit, so all three calls run every time. A valid key within 10
            ' days of expiry, including the expiry day itself, gets 7 before it can reach 4.
            If LicenseKeyExists() And validateElvaRiaLicense() And GetLicenseExpiryDate(GetLicenseKey, GetSchoolName).Subtract(Date.Today).TotalDays < 10 Then
                Return 7
            ElseIf LicenseKeyExists() And validateElvaRiaLicense() Then
                Return 4
            ElseIf LicenseKeyExists() And (Not isValid(GetLicenseKey, GetSchoolName)) Then
                Return 5
            ElseIf LicenseKeyExists() And GetLicenseExpiryDate(GetLicenseKey, GetSchoolName) < Date.Today Then
                Return 6
            Else
                ' With no usable key, the trial decides: −1 days left means expired (2); otherwise
                ' the trial is running (3).
                Dim daysLeft As Integer = GetNumberOfDaysLeft(CStr(GetFirstUseDate))
                If daysLeft < 0 Then
                    Return 2
                End If

                Return 3
            End If

        Catch

            Return 3

        End Try
    End Function

    Public Shared Function LicenseKeyExists() As Boolean

        Return Not (String.IsNullOrEmpty(GetLicenseKey) OrElse String.IsNullOrEmpty(GetSchoolName))

    End Function

    ''' <summary>
    ''' Decodes AssemblyID_A. (200000000000 − value) must divide exactly by 1928, and the quotient
    ''' is the date as ddMMyyyy.
    ''' </summary>
    Private Function GetFirstUseDate() As Date
        Try

            Dim libraryRegistryKey As RegistryKey = Registry.LocalMachine.CreateSubKey(LIBRARY_KEY_NAME)


            '-- If AssemblyID_A value is not there, set it
            If libraryRegistryKey.GetValue("AssemblyID_A") = "" Then
                SetFirstUseDate()
            End If

            '-- Extract Information from AssemblyID_A
            If (200000000000 - Long.Parse(CStr(libraryRegistryKey.GetValue("AssemblyID_A")))) Mod 1928 <> 0 Then
                ' A value that fails the divisibility test maps to 1900, which makes the trial
                ' expired.
                Return New Date(1900, 1, 1)
            End If

            Dim daysSince1900 As Long = CLng((200000000000 - Long.Parse(CStr(libraryRegistryKey.GetValue("AssemblyID_A")))) / 1928)
            ' Days 1–9 lose their leading zero when stored as a number, so PadLeft(8) restores it
            ' before the fixed Substring positions read day, month and year.
            Dim daysSince1900Str As String = daysSince1900.ToString.PadLeft(8, "0"c)

            Dim firstUseDate As New Date( _
             CInt(daysSince1900Str.Substring(4, 4)), _
             CInt(daysSince1900Str.Substring(2, 2)), _
             CInt(daysSince1900Str.Substring(0, 2)))

            Return firstUseDate

        Catch ex As Exception
            '-- Key error
            ServerLog.Log("An error has occurred whilst configuring the ElvaRia Publisher settings. Error: -1781" & vbCr & vbCr & "Please restart ElvaRia Publisher Service and try again.")
            ' Nothing becomes Date.MinValue, which GetNumberOfDaysLeft treats as an expired trial.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Uses the same encoding as GetFirstUseDate, read from AssemblyID_B. A value that fails the
    ''' divisibility test maps to year 3000, which GetRegistrationResult reports as a reversed clock
    ''' (1).
    ''' </summary>
    Private Function GetLastUseDate() As Date
        Try

            Dim libraryRegistryKey As RegistryKey = Registry.LocalMachine.CreateSubKey(LIBRARY_KEY_NAME)

            '-- If AssemblyID_B value is not there, set it as default
            If libraryRegistryKey.GetValue("AssemblyID_B") = "" Then
                Dim strFile As String = Path.Combine(appPath, "RenvoVelRequests.txt")

                If File.Exists(strFile) Then
                    Dim fi As New FileInfo(strFile)
                    ' When the value is missing and the request file holds 100 or more bytes, the
                    ' method returns Nothing instead of recording today. GetRegistrationResult
                    ' then returns 0.
                    If fi.Length < 100 Then

                        SetLastUseDate()
                    Else

                        ServerLog.Log("ElvaRia Publisher Service has detected that the ElvaRia system registry values have been altered. Error: -1010." & vbCr & vbCr & "Please contact ElvaRia to rectify this problem.")

                        Return Nothing
                    End If

                Else

                    SetLastUseDate()

                End If

            End If

            Try
                ' Parsed only as a check: a non-numeric value is overwritten with today's date
                ' before the decoding below.
                Dim aid As Long = Long.Parse(libraryRegistryKey.GetValue("AssemblyID_B").ToString.Trim)
            Catch ex As Exception

                ServerLog.Log("Some critical registry keys were found to be corrupted, the system will attempt to repair them. ")
                Try
                    SetLastUseDate()
                Catch

                End Try
            End Try

            '-- Extract Information from AssemblyID_B
            If (200000000000 - Long.Parse(CStr(libraryRegistryKey.GetValue("AssemblyID_B")))) Mod 1928 <> 0 Then
                Return New Date(3000, 1, 1)
            End If
            Dim daysSince1900 As Long = CLng((200000000000 - Long.Parse(CStr(libraryRegistryKey.GetValue("AssemblyID_B")))) / 1928)
            Dim daysSince1900Str As String = daysSince1900.ToString.PadLeft(8, "0"c)

            Dim lastUseDate As New Date( _
             CInt(daysSince1900Str.Substring(4, 4)), _
             CInt(daysSince1900Str.Substring(2, 2)), _
             CInt(daysSince1900Str.Substring(0, 2)))


            Return lastUseDate

        Catch
            '-- Key error
            ServerLog.Log("An error has occurred whilst configuring the ElvaRia Publisher settings. Error: -1782")
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Writes today as a ddMMyyyy number N and stores 200000000000 − 1928 × N. For example, day 7
    ''' of month 3 gives a string beginning "0703", and Long.Parse drops the leading zero, which the
    ''' readers restore.
    ''' </summary>
    Private Sub SetFirstUseDate()
        Try
            Dim libraryRegistryKey As RegistryKey = Registry.LocalMachine.CreateSubKey(LIBRARY_KEY_NAME)

            '-- Create AssemblyID_A value
            Dim daysSince1900 As Long = Long.Parse(Date.Today.Day.ToString.PadLeft(2, "0"c) & Date.Today.Month.ToString.PadLeft(2, "0"c) & Date.Today.Year.ToString.PadLeft(4, "0"c))
            Dim assemblyID_A As Long = 200000000000 - (1928 * daysSince1900)

            Dim strFile As String = Path.Combine(appPath, "RenvoVelRequests.txt")

            If File.Exists(strFile) Then
                Dim fi As New FileInfo(strFile)
                If fi.Length < 100 Then

                    libraryRegistryKey.SetValue("AssemblyID_A", assemblyID_A.ToString)

                Else

                    ' When the request file holds 100 or more bytes, a fixed value is stored
                    ' instead of today's encoding.
                    libraryRegistryKey.SetValue("AssemblyID_A", 1157152.ToString)

                End If
            Else

                libraryRegistryKey.SetValue("AssemblyID_A", assemblyID_A.ToString)
            End If

            libraryRegistryKey.Close()

        Catch
            '-- Key error at 1780
            ServerLog.Log("An error has occurred whilst configuring the ElvaRia Publisher settings. Error: -1780")
        End Try
    End Sub

    ''' <summary>
    ''' Public so callers can record today as the last-use date. Unlike SetFirstUseDate, it does not
    ''' check the request file.
    ''' </summary>
    Public Sub SetLastUseDate()
        Try
            Dim libraryRegistryKey As RegistryKey = Registry.LocalMachine.CreateSubKey(LIBRARY_KEY_NAME)

            '-- Create AssemblyID_B value
            Dim daysSince1900 As Long = Long.Parse(Date.Today.Day.ToString.PadLeft(2, "0"c) & Date.Today.Month.ToString.PadLeft(2, "0"c) & Date.Today.Year.ToString.PadLeft(4, "0"c))

            Dim assemblyID_B As Long = 200000000000 - (1928 * daysSince1900)

            libraryRegistryKey.SetValue("AssemblyID_B", assemblyID_B.ToString)
            libraryRegistryKey.Close()

        Catch
            '-- Key error at 1780
            ServerLog.Log("An error has occurred whilst configuring the ElvaRia Publisher settings. Error: -1780" & vbCr & vbCr & "Please restart ElvaRia Publisher Service and try again.")
        End Try
    End Sub
End Class

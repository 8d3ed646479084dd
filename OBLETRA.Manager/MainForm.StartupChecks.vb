' Startup and helper checks for the main form. DetectEssentialDll makes sure five DLLs are in the
' application folder and meet the minimum versions set in the constants below, then gathers every
' problem into one exception. Main enforces a single running instance before it builds the form
' and starts the message loop. The remaining members are independent helpers: an OS version gate,
' a regional-settings country check, conversion-progress arithmetic over selected video sections,
' an HTTP fetch that goes through the configured proxy, and two small predicates over form state
' and edit XML.
Imports ElvaRia.Res
Imports System.Configuration
Imports System.Threading
Imports System.Xml.Linq

Imports ElvaRia.Components.FootpedalLibrary
Imports B = ElvaRia.Base

Imports OBLETRA.Manager.ProxyManager
Imports OBLETRA.Manager.Schedule

Imports System.Net
Imports System.ServiceProcess
Imports CaptureAndConvert.MediaCaptureService

Imports CaptureAndConvert.Utilities
Imports ElvaRia.Components.ProfileManager

Imports ElvaRia.Base.FileSystem

Imports System.Text

Imports System.Globalization
Imports System.Configuration.ConfigurationManager
Imports System.Threading.Thread
Imports System.Xml.XPath
Imports System.Runtime.InteropServices
Imports System.Security

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IServiceProvider

#Region "Common DLLs"

    ''' <summary>
    ''' Minimum accepted versions for the DLL checks in DetectEssentialDll. Each error message there
    ''' repeats the same literal, so change a constant and its message together.
    ''' </summary>
    Private Const Convert_VERSION As String = "2.0.14.16"
    Private Const XP_TBL_VERSION As String = "1.0.2.0"
    Private Const CV_PROXY_VERSION As String = "1.0.0.16"
    Private Const CV_247_TUILITY_VERSION As String = "1.2.1.6"
    Private Const CV_247_LUCENE_VERSION As String = "1.3.3.1"

#End Region



#Region "Variables definition"


#End Region


    ''' <summary>
    ''' Throws one exception that lists all missing and outdated DLLs, so the user sees every
    ''' problem at once. It returns normally only when all five files are present and new enough.
    ''' Each present file's version is logged with its name padded to a fixed width.
    ''' </summary>
    Private Sub DetectEssentialDll()
        Dim missingFiles, wrongVersionFiles As ArrayList
        Dim version, message As String
        Try
            missingFiles = New ArrayList()
            wrongVersionFiles = New ArrayList()

            If Not System.IO.File.Exists(Application.StartupPath & "\CaptureAndConvert.dll") Then
                missingFiles.Add("- [CaptureAndConvert.dll]")
            Else
                version = GetDllOrAxFileVersion(Application.StartupPath & "\CaptureAndConvert.dll")
                Log("CaptureAndConvert.dll:".PadRight(Constants.LOG_FILE_PADDING, " "c) & version)
                ' A negative result is treated as the installed file being older than the minimum.
                ' Equal or newer versions pass.
                If CompareFileVersion(version, Convert_VERSION, ".") < 0 Then
                    wrongVersionFiles.Add("- [CaptureAndConvert.dll] Current version is " & version & ". Expected version is 2.0.14.16 or high.")
                End If
            End If

            If Not System.IO.File.Exists(Application.StartupPath & "\XPTable.dll") Then
                missingFiles.Add("- [XPTable.dll]")
            Else
                version = GetDllOrAxFileVersion(Application.StartupPath & "\XPTable.dll")
                Log("XPTable.dll:".PadRight(Constants.LOG_FILE_PADDING, " "c) & version)
                If CompareFileVersion(version, XP_TBL_VERSION, ".") < 0 Then
                    wrongVersionFiles.Add("- [XPTable.dll] Current version is " & version & ". Expected version is 1.0.2.0 or high.")
                End If
            End If

            If Not System.IO.File.Exists(Application.StartupPath & "\ZalroNex.dll") Then
                missingFiles.Add("- [ZalroNex.dll]")
            Else
                version = GetDllOrAxFileVersion(Application.StartupPath & "\ZalroNex.dll")
                Log("ZalroNex.dll:".PadRight(Constants.LOG_FILE_PADDING, " "c) & version)
                If CompareFileVersion(version, CV_PROXY_VERSION, ".") < 0 Then
                    wrongVersionFiles.Add("- [ZalroNex.dll] Current version is " & version & ". Expected version is 1.0.0.16 or high.")
                End If
            End If

            If Not System.IO.File.Exists(Application.StartupPath & "\ElvaRia.Components.DVRUtility.dll") Then
                missingFiles.Add("- [ElvaRia.Components.DVRUtility.dll]")
            Else
                version = GetDllOrAxFileVersion(Application.StartupPath & "\ElvaRia.Components.DVRUtility.dll")
                Log("ElvaRia.Components.DVRUtility.dll:".PadRight(Constants.LOG_FILE_PADDING, " "c) & version)
                If CompareFileVersion(version, CV_247_TUILITY_VERSION, ".") < 0 Then
                    wrongVersionFiles.Add("- [ElvaRia.Components.DVRUtility.dll] Current version is " & version & ". Expected version is 1.2.1.6 or high.")
                End If
            End If

            If Not System.IO.File.Exists(Application.StartupPath & "\Lucene.Net.dll") Then
                missingFiles.Add("- [Lucene.Net.dll]")
            Else
                version = GetDllOrAxFileVersion(Application.StartupPath & "\Lucene.Net.dll")
                Log("Lucene.Net.dll:".PadRight(Constants.LOG_FILE_PADDING, " "c) & version)
                If CompareFileVersion(version, CV_247_LUCENE_VERSION, ".") < 0 Then
                    wrongVersionFiles.Add("- [Lucene.Net.dll] Current version is " & version & ". Expected version is 1.3.3.1 or high.")
                End If
            End If

            ' The missing files come first, then the files with wrong versions. Each entry is
            ' followed by a blank line, and the install instruction ends the text.
            message = String.Empty
            If missingFiles.Count > 0 Or wrongVersionFiles.Count > 0 Then
                If missingFiles.Count > 0 Then
                    message &= "Following files are missing:" & vbCrLf & vbCrLf
                    For Each fileName As String In missingFiles
                        message = message & fileName & vbCrLf & vbCrLf
                    Next
                End If
                If wrongVersionFiles.Count > 0 Then
                    message &= "Following files have the wrong version:" & vbCrLf & vbCrLf
                    For Each fileInfo As String In wrongVersionFiles
                        message = message & fileInfo & vbCrLf & vbCrLf
                    Next
                End If
                message &= "Please download and reinstall the latest ElvaRia library upgrade from ElvaRia website."
                Throw New Exception(message)
            End If
            ' Writes an empty log line to close off the block of version lines.
            Log("")
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads the system's country code from locale information and compares it with code. On a
    ''' mismatch it warns the user and returns False. Any failure, including a value that cannot be
    ''' parsed as an integer, shows an administrator-account message and also returns False.
    ''' </summary>
    Public Function IsCountryCodeMatched(ByVal code As Integer) As Boolean
        Try
            Dim locale As Integer = 1024
            Dim localeType As Integer = 5
            ' Called twice: first with no buffer and length 0 to learn the size needed, then again
            ' to fill a buffer of that size.
            Dim size As Integer = GetLocaleInfo(locale, localeType, Nothing, 0)
            Dim data As New StringBuilder(size)
            size = GetLocaleInfo(locale, localeType, data, size)
            Dim culture As CultureInfo = CultureInfo.CurrentCulture
            ' The locale text is parsed as an integer and compared with code. For example, with
            ' code 44 and a locale value of "61", the warning is shown.
            If Integer.Parse(data.ToString()) <> code Then
                Dim countryName As String
                Select Case code
                    Case 61
                        countryName = CaptureAndConvert.Constants.AUS_COUNTRY_NAME
                    Case 44
                        countryName = CaptureAndConvert.Constants.GBR_COUNTRY_NAME
                    Case 64
                        countryName = CaptureAndConvert.Constants.NZL_COUNTRY_NAME
                    Case 27
                        countryName = CaptureAndConvert.Constants.ZAF_COUNTRY_NAME
                End Select
                MessageBox.Show(String.Format("{0} detected that 'Regional and Language Options' settings on this computer is not configured as the same as the ElvaRia 24-7 device that you are currently connecting to.", "ElvaRia 24-7 Manager"), "ElvaRia 24-7 Manager", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Return False
            End If
            Return True
        Catch ex As Exception
            MsgBox("ElvaRia 24-7 Manager encountered an error whilst checking your date and time format." & vbCrLf & vbCrLf & "Please run this application from a Administrative account.", MsgBoxStyle.Critical, Text)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a named mutex so only one instance runs at a time. If the mutex already exists, the
    ''' call does not take ownership, and this instance exits before creating any form.
    ''' </summary>
    <STAThread>
    Public Shared Sub Main(ByVal cmdArgs As String())
        Dim createdNew As Boolean
        Dim appMutex As New Mutex(True, "{B6C65CC8-BE80-4C2B-8412-76C35EA046C2}", createdNew)
        If Not createdNew Then
            MessageBox.Show("The application is already running.", "ElvaRia 24-7 Manager", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Application.Exit()
            Return
        End If
        ' Runs the whole process at idle priority so it yields the CPU to other work.
        Process.GetCurrentProcess().PriorityClass = ProcessPriorityClass.Idle
        ElvaRia.Resources.InitializeCultureInfo(False)
        ' Turns off WinForms' debug-time detection of control access from non-UI threads.
        Control.CheckForIllegalCrossThreadCalls = False
        Application.EnableVisualStyles()
        Dim managerForm As New MainForm()
        ' Services are initialised before Application.Run, so they exist when the form loads.
        managerForm.InitializeServices(Nothing)
        Application.Run(managerForm)
        ' Keeps the mutex reachable until the message loop ends. If it were collected earlier, its
        ' handle could be released and a second instance could start.
        GC.KeepAlive(appMutex)
    End Sub

    ''' <summary>
    ''' Rejects unsupported Windows versions by throwing an exception with a user-facing message.
    ''' Callers should treat an exception as the failure signal.
    ''' </summary>
    Private Function Check247ManagerOperatingSystemRequirements() As Boolean
        If DirectShowUtils.osDetector.IsUnknownWindowsVersion Then
            Throw New Exception("ElvaRia 24-7 Manager does not support current Windows version.")
        End If
        ' Server 2008 is tested before the Vista branch, so it is rejected whatever its service
        ' pack level.
        If DirectShowUtils.osDetector.IsWindowsServer2008 Then
            Throw New Exception("ElvaRia 24-7 Manager does not support Windows Server 2008.")
        End If
        If DirectShowUtils.osDetector.IsWindowsVista Then
            If DirectShowUtils.osDetector.ServicePackMajorNumber < 1 Then
                Throw New Exception("ElvaRia 24-7 Manager does not support Windows Vista without Service Pack 1 being installed.")
            End If
        ElseIf DirectShowUtils.osDetector.IsWindowsXP Then
            If DirectShowUtils.osDetector.ServicePackMajorNumber < 2 Then
                Throw New Exception("ElvaRia 24-7 Manager does not support Windows XP without Service Pack 2 being installed.")
            End If
        ElseIf Not DirectShowUtils.osDetector.IsWindowsServer2003 AndAlso DirectShowUtils.osDetector.IsWindows2000 Then
            Throw New Exception("ElvaRia 24-7 Manager does not support Windows 2000.")
        End If
    End Function

    ''' <summary>
    ''' True in standalone mode, or when a sub-channel is selected and it is a live-streaming
    ''' device. A null selection with standalone off gives False.
    ''' </summary>
    Private Function IsShareShowDisabled() As Boolean
        Return Envt.Standalone OrElse (Not IsNothing(selectedSubChannel) AndAlso selectedSubChannel.IsLiveStreamingDevice())
    End Function

    ''' <summary>
    ''' Converts the whole-number percentage to a fraction (for example 50 becomes 0.5) and takes
    ''' the selected duration from the sections. Both are then passed to the overload below.
    ''' </summary>
    Private Function GetCurrentConversionProgress(ByRef selSections As ArrayList, ByRef ttlDuration As Long, ByRef ttlPercentage As Integer) As Integer
        Try
            Dim selDuration As Long = GetSelectedVideoDuration(selSections)
            Return GetCurrentConversionProgress(selSections, selDuration, ttlDuration, ttlPercentage / 100.0)
        Catch ex As Exception
            ' After logging, the function ends without a Return, so it yields the Integer default
            ' of 0.
            Log("Encountered an exception in GetCurrentConversionProgress" & vbCrLf & ex.ToString())
        End Try
    End Function

    ''' <summary>
    ''' Maps overall progress onto the selected sections only. Each item of selSections is an
    ''' ArrayList holding a start at index 0 and an end at index 1, and sections are expected in
    ''' ascending order.
    ''' </summary>
    Private Function GetCurrentConversionProgress(ByRef selSections As ArrayList, ByRef selDuration As Long, ByRef ttlDuration As Long, ByRef ttlPercentage As Double) As Integer
        Try
            ' Example: ttlDuration 1000 and ttlPercentage 0.5 give position 500. With sections
            ' [0,200], [300,600] and [700,900], the first adds 200 and the second adds
            ' 500-300=200, so 400 in total. With selDuration 600, the result is 66.67, which
            ' rounds to 67.
            Dim currentPosition As Long = Convert.ToInt64(ttlDuration * ttlPercentage)
            Dim convertedDuration As Long = 0
            For i As Integer = 0 To selSections.Count - 1
                Dim section As ArrayList = CType(selSections(i), ArrayList)
                Dim startPosition As Long = CLng(section(0))
                Dim endPosition As Long = CLng(section(1))
                If startPosition <= currentPosition And endPosition >= currentPosition Then
                    convertedDuration += currentPosition - startPosition
                    Exit For
                End If
                If currentPosition > endPosition Then
                    convertedDuration += endPosition - startPosition
                ElseIf currentPosition < startPosition Then
                    Exit For
                End If
            Next
            ' Long division here yields a Double. If selDuration is 0, the result is infinite or
            ' NaN, Convert.ToInt32 throws, and the catch below returns 0.
            Return Convert.ToInt32(convertedDuration / selDuration * 100)
        Catch ex As Exception
            Log("Encountered an exception in GetCurrentConversionProgress" & vbCrLf & ex.ToString())
        End Try
    End Function

    ''' <summary>
    ''' Builds a request to urlParams with a 10-second timeout and the current proxy, then returns
    ''' the response. The caller owns the response and must close it. Each stage wraps its failure
    ''' in an ApplicationException with a message for the user.
    ''' </summary>
    Private Function GetHttpResponse(ByVal urlParams As String) As WebResponse
        Dim response As WebResponse = Nothing
        Dim request As WebRequest = Nothing
        Try
            Try
                request = WebRequest.Create(urlParams)
                ' The timeout is in milliseconds, so 10000 means 10 seconds.
                request.Timeout = 10000
            Catch ex As ThreadAbortException
            Catch ex As ConfigurationErrorsException
                Throw New ApplicationException("Could not create a HTTP request." & vbCrLf & vbCrLf & ex.Message, ex)
            Catch ex As Exception
                Throw New ApplicationException("Could not create a HTTP request." & vbCrLf & vbCrLf & ex.Message, ex)
            End Try

            Try
                request.Proxy = GetCurrentProxy()
            Catch ex As ThreadAbortException
            Catch ex As ConfigurationErrorsException
            Catch ex As Exception
                Log(ex.ToString())
                Throw New ApplicationException("Could not get current proxy from ZalroNex.dll. " & vbCrLf & vbCrLf & "If proxy setting is in use, please check the username and password are entered correctly.", ex)
            End Try

            Try
                response = request.GetResponse()
            Catch ex As ThreadAbortException
            Catch ex As Exception
                Log(ex.ToString())
                Throw New ApplicationException("Please ensure that this computer can access the Internet and then try again. " & vbCrLf & "If proxy setting is in use, please check the username and password are entered correctly." & vbCrLf & vbCrLf & ex.Message, ex)
            End Try

            Return response
        Catch ex As ThreadAbortException
        Catch ex As Exception
            Log("Encountered an exception in GetHttpResponse." & vbCrLf & vbCrLf & ex.ToString())
            Throw
        End Try
    End Function

    ''' <summary>
    ''' True when the edit is not marked Deleted=1 and its EditStatus element is zero or greater.
    ''' For example, Deleted 0 with EditStatus 2 gives True, while EditStatus -1 gives False.
    ''' </summary>
    Public Function IsImporting(ByVal edit As XElement) As Boolean
        ' A missing Deleted attribute gives Nothing, which CInt converts to 0, so the edit counts
        ' as not deleted.
        Dim deleted As Integer = CInt(edit.@Deleted)
        Dim editStatus As Integer = CInt(edit.Element("EditStatus"))
        Return deleted <> 1 AndAlso Not editStatus < 0
    End Function
End Class

' Reads licence details and starts an external licence-activation program. The constructor's flag
' decides where GetLicenseKey and GetLicenseName look. In local mode they read a local-machine
' registry key; otherwise they use a '|'-separated reply from a SyncSocket connection, with the
' key in field 0 and the name in field 1. In local mode a missing key or value shows a message,
' requests Application.Exit and returns Nothing, so callers must handle a Nothing result. Renew
' runs the activation program from the application's own folder and blocks until it exits.
Imports Microsoft.Win32
Imports System.IO

Public Class Subscriptions
#Region "Constructor"
    ''' <summary>
    ''' Contructs a Subscriptions object with specified param values
    ''' </summary>
    ''' <param name="islocalManager">True if the call is from a local library manager.
    ''' False otherwise.</param>
    ''' <remarks></remarks>
    Sub New(ByVal islocalManager As Boolean, ByVal databasePath As String, ByVal invalidVideosCount As Integer)
        Me.localManager = islocalManager
        Me.databasePath = databasePath
        Me.invalidVideosCount = invalidVideosCount
    End Sub
#End Region

#Region "Constants"
    ''' <summary>
    ''' The activation program is looked up under this file name in the same directory as the
    ''' running executable.
    ''' </summary>
    Private Const LICENSE_ACTIVATION_EXECUTABLE_FILE_NAME As String = "ElvaRia.Library.InitializeWizard.exe"
#End Region

#Region "Member Variables"
    Private localManager As Boolean = True

    Private applicationDataPath As String
    Private databasePath As String
    Private useProxyServer As Boolean
    Private proxyAddress As String
    Private proxyPort As String
    Private proxyUserName As String
    Private proxyPassword As String

    Private invalidVideosCount As Integer

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Calls activation.exe in order to update license.key file
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Renew() As Boolean
        Dim licenseActivationExecutableFileName As String = Nothing
        Dim applicationName As String = Nothing

        If Me.localManager Then
            applicationName = "ElvaRia Publisher"
        Else
            applicationName = "ElvaRia Publisher"
        End If

        '' Find the directory path where the server executable is located
        licenseActivationExecutableFileName = IO.Path.Combine(IO.Path.GetDirectoryName(Application.ExecutablePath), LICENSE_ACTIVATION_EXECUTABLE_FILE_NAME)

        '' -------------------------------------------------------
        '' Ensure license activation program is found on the disk
        '' -------------------------------------------------------
        If String.IsNullOrEmpty(licenseActivationExecutableFileName) Then
            MessageBox.Show(String.Format("{0} Server was not able to start license activation process.{1}{1}License activation program is missing.", applicationName, vbNewLine), applicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf Not File.Exists(licenseActivationExecutableFileName) Then
            ' A missing file shows an error naming the full path, and the function falls through
            ' to return False.
            MessageBox.Show(String.Format("{0} Server was not able to start license activation process.{1}{1}License activation program is missing.{1}{1}File: {2}", applicationName, vbNewLine, licenseActivationExecutableFileName), applicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' WaitForExit blocks the calling thread until the activation program ends; only exit
            ' code 0 counts as a successful renewal.
            Dim proc As Process = Process.Start(New ProcessStartInfo With {.FileName = licenseActivationExecutableFileName, .Arguments = "/w:activate"})
            proc.WaitForExit()

            Return proc.ExitCode = 0
        End If

        Return False
    End Function

    Private Function GetRemainder(ByVal licenseKey As String, ByVal moddedby As Long) As Long
        ' Computes (high·10^10 + low) mod m from two 10-digit halves using ((high·10^10 mod m) +
        ' (low mod m)) mod m. For example, key "00000000010000000005" with m = 7 gives 4 + 5 = 9,
        ' then 9 mod 7 = 2. A key shorter than 20 characters makes Substring throw, and a
        ' non-numeric half makes the conversion throw.
        Dim keyOfhigherOrderDigits As Double = CDbl(licenseKey.Substring(0, 10)) * 10000000000
        Dim keyOfLowerOrderDigits As Long = CLng(licenseKey.Substring(10, 10))

        Return ((keyOfhigherOrderDigits Mod moddedby + keyOfLowerOrderDigits Mod moddedby) Mod moddedby)
    End Function

    Public Function GetLicenseKey() As String
        Dim localRegistryKey As RegistryKey
        Dim licenseKey As String

        If Me.localManager Then
            Try
                ' OpenSubKey returns Nothing instead of throwing when the key is absent; the
                ' GetValue call below then throws, which the Catch turns into an empty key and the
                ' error message.
                localRegistryKey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")
            Catch ex As Exception
                MsgBox("ElvaRia Publisher was unable to find the ElvaRia configuration information within the Windows system registry.", MsgBoxStyle.Critical, "ElvaRia Publisher")
                Application.Exit()
                Return Nothing
            End Try

            Try
                licenseKey = localRegistryKey.GetValue("License Key")

            Catch ex As Exception
                licenseKey = ""
            End Try
            ' In Visual Basic, Nothing compares equal to "", so a missing value also reaches this
            ' branch.
            If licenseKey = "" Then
                MsgBox("The installer was unable locate your ElvaRia licence key." & vbCrLf & vbCrLf & "Please ensure that a valid licence key has been entered into ElvaRia.", MsgBoxStyle.Critical, "ElvaRia Publisher")
                Application.Exit()
                Return Nothing
            End If
        Else
            Try
                Dim tmpSocket As New SyncSocket
                ' Any connection or parsing failure returns Nothing without showing a message or
                ' exiting.
                licenseKey = tmpSocket.StartConnection21().Split("|"c)(0)
            Catch ex As Exception
                Return Nothing
            End Try
        End If

        Return licenseKey
    End Function


    Public Function GetLicenseName() As String
        Dim localRegistryKey As RegistryKey
        Dim schoolName As String = ""

        If Me.localManager Then
            ' First go to find LocalRegistry key
            Try
                localRegistryKey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")
            Catch ex As Exception
                MsgBox("ElvaRia Publisher was unable to find the ElvaRia configuration information within the Windows system registry.", MsgBoxStyle.Critical, "ElvaRia Publisher")
                Application.Exit()
                Return Nothing
            End Try
            'Then try go to value for school name...

            Try
                schoolName = localRegistryKey.GetValue("School Name")

            Catch ex As Exception
                schoolName = ""

            End Try
            If schoolName = "" Then
                MsgBox("The installer was unable to locate your ElvaRia licence name." & vbCrLf & vbCrLf & "Please ensure that a valid ElvaRia licence key has been entered into ElvaRia.", MsgBoxStyle.Critical, "ElvaRia Publisher")
                Application.Exit()
                Return Nothing
            End If
        Else
            Dim tmpSocket As New SyncSocket
            ' This has no Try, so a failed connection, or a reply without a '|' that makes index 1
            ' invalid, throws to the caller.
            schoolName = tmpSocket.StartConnection21().Split("|"c)(1)
        End If

        Return schoolName
    End Function

#End Region

End Class

Imports System.ComponentModel
Imports System.ServiceProcess

Namespace ElvaRia.Components.MediaEditor

    ''' <summary>
    ''' Starts and stops a Windows service. When the call is refused for lack of rights and
    ''' tryRunAs is set, the program runs itself elevated with "-startsvc:name" / "-stopsvc:name"
    ''' (the switches its Main handles) and reports that run's result.
    ''' </summary>
    Public Class ServiceHelper

        Private Const ERROR_ACCESS_DENIED As Integer = 5
        Private Shared ReadOnly ServiceTimeout As TimeSpan = TimeSpan.FromSeconds(60)

        Public Shared Function StartService(ByVal tryRunAs As Boolean, ByVal serviceName As String) As Boolean
            Return ChangeService(tryRunAs, serviceName, True)
        End Function

        Public Shared Function StopService(ByVal tryRunAs As Boolean, ByVal serviceName As String) As Boolean
            Return ChangeService(tryRunAs, serviceName, False)
        End Function

        Private Shared Function ChangeService(ByVal tryRunAs As Boolean, ByVal serviceName As String, ByVal start As Boolean) As Boolean
            Try
                Using service As New ServiceController(serviceName)
                    Dim wanted As ServiceControllerStatus = If(start, ServiceControllerStatus.Running, ServiceControllerStatus.Stopped)
                    If service.Status = wanted Then Return True
                    If start Then service.Start() Else service.Stop()
                    service.WaitForStatus(wanted, ServiceTimeout)
                    Return True
                End Using
            Catch ex As InvalidOperationException When IsAccessDenied(ex)
                If tryRunAs AndAlso MayUnderUAC() Then
                    Return RunAs(String.Format("""{0}:{1}""", If(start, "-startsvc", "-stopsvc"), serviceName)) = 0
                End If
                Return False
            Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is System.ServiceProcess.TimeoutException OrElse TypeOf ex Is Win32Exception
                Trace.WriteLine(ex.Message)
                Return False
            End Try
        End Function

        Private Shared Function IsAccessDenied(ByVal ex As Exception) As Boolean
            Dim win32 = TryCast(ex.InnerException, Win32Exception)
            Return win32 IsNot Nothing AndAlso win32.NativeErrorCode = ERROR_ACCESS_DENIED
        End Function

        ''' <summary>Runs the program itself elevated with the arguments, waits and returns its exit code (-1 when refused).</summary>
        Protected Shared Function RunAs(ByVal arguments As String) As Integer
            Try
                Dim info As New ProcessStartInfo(Application.ExecutablePath, arguments) With {.Verb = "runas", .UseShellExecute = True}
                Using process As Process = Process.Start(info)
                    process.WaitForExit()
                    Return process.ExitCode
                End Using
            Catch ex As Win32Exception
                ' The user declined the elevation prompt.
                Return -1
            End Try
        End Function

        ''' <summary>True on Windows Vista or later when this process is not elevated, i.e. an elevated run may succeed where it failed.</summary>
        Protected Shared Function MayUnderUAC() As Boolean
            Dim os = Environment.OSVersion
            If os.Platform <> PlatformID.Win32NT OrElse os.Version.Major < 6 Then Return False
            Using identity = Security.Principal.WindowsIdentity.GetCurrent()
                Return Not New Security.Principal.WindowsPrincipal(identity).IsInRole(Security.Principal.WindowsBuiltInRole.Administrator)
            End Using
        End Function

    End Class

End Namespace

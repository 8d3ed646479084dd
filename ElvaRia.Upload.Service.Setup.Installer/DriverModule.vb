' Console setup routine that installs and starts the upload service from the executable sitting
' beside this program. Main checks that the executable exists, wraps it in a transacted assembly
' installer and hands that to the install step. The install step refuses to continue unless the
' dependency service is registered, and skips installing when the service already is. Service
' presence is found by scanning the machine's services for an exact service-name match, and any
' exception from these steps is printed and sets the exit code to 1.
Imports System.Collections.Generic
Imports System.Configuration.Install
Imports System.IO
Imports System.ServiceProcess

Module DriverModule

    ''' <summary>
    ''' Matched against ServiceController.ServiceName, so it must equal the installed service's
    ''' service name, not just its display name.
    ''' </summary>
    Public Const SERVICE_NAME As String = "ElvaRia Online Upload Service"

    Public Const DEPEND_SERVICE_NAME As String = "ElvaRia Library Server"

    Public Const SERVICE_ASSEMBLY_NAME As String = "ElvaRiaOnlineUploadService.exe"

    Public Sub Main()

        Console.WriteLine("")
        Console.WriteLine("***********************************************")
        Console.WriteLine("{0} Installation", SERVICE_NAME)
        Console.WriteLine("***********************************************")
        Console.WriteLine("")

        Try

            Dim servicePath As String = String.Format("{0}\{1}", AppDomain.CurrentDomain.BaseDirectory, SERVICE_ASSEMBLY_NAME)

            If File.Exists(servicePath) = False Then
                Console.WriteLine("Error : {0} - Assembly file doesn't exist.", servicePath)
                Console.WriteLine("Press the enter key to continue.")
                ' Waits for input so the message stays visible, then Main returns without
                ' installing anything.
                Console.Read()
                Return
            End If

            Using installer As TransactedInstaller = GetInstaller(servicePath)
                InstallService(installer)
            End Using

        Catch ex As Exception
            Console.WriteLine("Exception raised : {0}", ex.Message)
            Environment.ExitCode = 1
        End Try

    End Sub

    Private Function GetInstaller(ByVal assemblyFilePath As String) As TransactedInstaller

        Dim cmdLineParams As New List(Of String)

        Dim installer As New TransactedInstaller()

        ' An empty argument array means the assembly's installers run with no command-line
        ' options; the enclosing transacted installer rolls all of them back if any step fails.
        Dim assInstaller As New AssemblyInstaller(assemblyFilePath, cmdLineParams.ToArray())
        installer.Installers.Add(assInstaller)

        Dim context As New InstallContext()
        installer.Context = context

        Return installer

    End Function

    Private Sub InstallService(ByVal installer As TransactedInstaller)

        If Not ServiceInstalled(DEPEND_SERVICE_NAME) Then
            Console.WriteLine("Cannot install ""{0}"" without ""{1}"" installed.", SERVICE_NAME, DEPEND_SERVICE_NAME)
            Return
        End If

        ' The fresh Hashtable collects the installers' saved state; an exception from Install
        ' propagates to Main, so the start step below is skipped.
        If Not ServiceInstalled(SERVICE_NAME) Then
            ' Try and install the service.
            installer.Install(New Hashtable())
            Console.WriteLine("{0} has been successfully installed.", SERVICE_NAME)

            ' Looks the service up again after installing; if it is not found, nothing is started
            ' and no start message is printed.
            Using svc As ServiceController = GetServiceController(SERVICE_NAME)
                If svc IsNot Nothing Then
                    svc.Start()
                    Console.WriteLine("{0} has now been started.", SERVICE_NAME)
                End If
            End Using
        Else
            Console.WriteLine("{0} was already installed on this machine.", SERVICE_NAME)
        End If

    End Sub

    Private Sub UninstallService(ByVal installer As TransactedInstaller)

        If ServiceInstalled(SERVICE_NAME) Then
            ' Try and uninstall the service.
            installer.Uninstall(Nothing)
            Console.WriteLine("{0} has been successfully uninstalled.", SERVICE_NAME)
        Else
            Console.WriteLine("{0} was not located on this machine.", SERVICE_NAME)
        End If

    End Sub

    Private Sub RegisterDependency()

        Try

            Dim start As New System.Diagnostics.ProcessStartInfo()
            start.FileName = "sc.exe"
            start.Verb = "runas"
            ' sc.exe needs the space after "depend=", which this format string keeps.
            start.Arguments = String.Format("config ""{0}"" depend= ""{1}""", SERVICE_NAME, DEPEND_SERVICE_NAME)

            Using reg As System.Diagnostics.Process = System.Diagnostics.Process.Start(start)
                ' Waits at most 30000 ms (30 seconds), then carries on to the message below.
                reg.WaitForExit(30000)
            End Using

            Console.WriteLine("{0} depends on {1}.", SERVICE_NAME, DEPEND_SERVICE_NAME)

        Catch ex As Exception
            Console.WriteLine("Error occurred while registering service dependency. {0}", ex.Message)
        End Try

    End Sub

    Private Function ServiceInstalled(ByVal serviceName As String) As Boolean

        Using svc As ServiceController = GetServiceController(serviceName)
            Return (svc IsNot Nothing)
        End Using

    End Function

    Private Function GetServiceController(ByVal serviceName As String) As ServiceController

        ' Returns the first controller whose service name equals the argument, or Nothing when
        ' none does.
        For Each svc As ServiceController In ServiceController.GetServices()
            If (svc.ServiceName = serviceName) Then
                Return svc
            End If
        Next

        Return Nothing

    End Function

End Module  'DriverModule

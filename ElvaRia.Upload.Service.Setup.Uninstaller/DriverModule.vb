' Uninstalls a Windows service from a console by running the installer classes inside the service
' executable that sits beside this program. Main builds the executable's path, wraps an
' AssemblyInstaller for it in a TransactedInstaller, then scans the registered services for
' SERVICE_NAME. What it finds decides whether uninstall runs or only a message is printed. Errors
' are printed and reported through the process exit code.
Imports System.IO
Imports System.ServiceProcess
Imports System.Configuration.Install

Module DriverModule

    ''' <summary>
    ''' The ServiceName of each registered service is compared with this value to decide whether the
    ''' service is present, and it also appears in every status message.
    ''' </summary>
    Public Const SERVICE_NAME As String = "ElvaRia Online Upload Service"
    ''' <summary>
    ''' Looked up only in this program's base directory, so the uninstaller must be deployed in the
    ''' same folder as the service executable.
    ''' </summary>
    Public Const SERVICE_ASSEMBLY_NAME As String = "ElvaRiaOnlineUploadService.exe"

    ''' <summary>
    ''' Console input is line-buffered, so Console.Read does not return until enter is pressed. It
    ''' is only called when the executable is missing.
    ''' </summary>
    Public Sub Finish()
        Console.Write("Press the enter key to continue.")
        Console.Read()
    End Sub

    <STAThread()> _
    Sub Main()

        Dim argsList As New ArrayList()
        Dim uninstall As Boolean = True
        Dim ti As TransactedInstaller = New TransactedInstaller()
        Dim serviceAssemblyPath As String = System.AppDomain.CurrentDomain.BaseDirectory.ToString() & String.Format("\{0}", SERVICE_ASSEMBLY_NAME)

        Console.WriteLine("")
        Console.WriteLine("***********************************************")
        Console.WriteLine("{0} Installation", SERVICE_NAME)
        Console.WriteLine("***********************************************")
        Console.WriteLine("")

        Try

            ' A missing executable stops the run before any installer is created, and the exit
            ' code stays at zero.
            If (System.IO.File.Exists(serviceAssemblyPath) = False) Then
                Console.WriteLine("{0}Error : {1} - Assembly file doesn't exist.", vbCrLf, serviceAssemblyPath)
                Finish()
                Exit Sub
            End If

            ' The empty options array passes no command-line options to the service's installers.
            ' The TransactedInstaller then drives them through its own Install and Uninstall
            ' calls.
            Dim ai As AssemblyInstaller = New AssemblyInstaller(serviceAssemblyPath, CType(argsList.ToArray(GetType(String)), String()))
            ti.Installers.Add(ai)

            ' An empty context supplies no log file or parameters to the installers.
            Dim ic As InstallContext = New InstallContext()
            ti.Context = ic

            Dim scS As ServiceController() = System.ServiceProcess.ServiceController.GetServices()

            Dim alreadyInstalled As Boolean = False
            ' The loop checks every service even after a match, and one match is enough to set the
            ' flag.
            For Each sc As ServiceController In scS
                If sc.ServiceName = SERVICE_NAME Then
                    alreadyInstalled = True
                End If
            Next

            Dim serviceController As ServiceController = Nothing
            If (uninstall = False) Then

                If (alreadyInstalled = False) Then
                    ti.Install(New Hashtable()) ' No Saved State Needed.
                    Console.WriteLine("{0} has been successfully installed.", SERVICE_NAME)
                    Console.WriteLine("")

                    For Each sc As ServiceController In ServiceController.GetServices()
                        If sc.ServiceName = SERVICE_NAME Then
                            sc.Start()
                            Console.WriteLine("{0} has now been started.", SERVICE_NAME)
                            Console.WriteLine("")
                        End If
                    Next
                Else
                    Console.WriteLine("{0} was already installed on this machine.", SERVICE_NAME)
                    Console.WriteLine("")
                End If

            Else

                If (serviceController IsNot Nothing AndAlso serviceController.Status <> ServiceControllerStatus.Stopped) Then
                    serviceController.Stop()
                End If

                If (alreadyInstalled = True) Then
                    ' Uninstall runs only for a registered service, and Nothing is passed because
                    ' no saved install state is kept.
                    ti.Uninstall(Nothing)
                    Console.WriteLine("{0} has been successfully uninstalled.", SERVICE_NAME)
                    Console.WriteLine("")
                Else
                    Console.WriteLine("{0} was not located on this machine.", SERVICE_NAME)
                    Console.WriteLine("")
                End If

            End If

        Catch ex As Exception
            ' Any failure in lookup or uninstall ends here; the message is shown and a non-zero exit code is set.
            Console.WriteLine("{0}Exception raised : {1}", vbCrLf, ex.Message)
            ' A value of 1 lets a calling script tell failure apart from the normal paths, which
            ' leave the code at zero.
            Environment.ExitCode = 1

        End Try

    End Sub

End Module

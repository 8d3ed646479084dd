' Installs a Windows service from an executable expected beside this console program, then starts
' it. Main builds a TransactedInstaller around an AssemblyInstaller for that file, scans the
' Service Control Manager for a service named "ElvaRia Library Server", and installs only when no
' such service exists. After a fresh install it queries the services again to find and start the
' new entry. Errors are printed and reported through the process exit code.
Imports System
Imports System.Configuration.Install
Imports System.Reflection
Imports System.Collections
Imports System.ServiceProcess
Imports System.IO

Module Module1

    Sub Main()
        Dim NewAssemblyInstaller As AssemblyInstaller
        Dim NewInstallContext As InstallContext
        Dim NewTransactedInstaller As TransactedInstaller
        Dim MyServiceName As String
        ' Left empty, so the AssemblyInstaller receives no command-line options.
        Dim ServiceNames As Collections.ArrayList
        Dim UnInstall As Boolean
        Dim ServiceInstalled As Boolean
        Dim sc As ServiceController
        Dim ServicesFound As ServiceController()
        Dim ToStop As ServiceController

        ServiceNames = New Collections.ArrayList()
        MyServiceName = Nothing
        UnInstall = False
        ServiceInstalled = False
        sc = Nothing

        NewTransactedInstaller = New TransactedInstaller()

        ' Path to the service to be installed.
        MyServiceName = AppDomain.CurrentDomain.BaseDirectory.ToString
        ' The path comes from the running program's folder, not the current directory, so the
        ' service executable must be deployed next to this installer.
        MyServiceName += "\BrireRen.exe"

        Console.WriteLine("")
        Console.WriteLine("***********************************************")
        Console.WriteLine(" ElvaRia Library Server Service Installation")
        Console.WriteLine("***********************************************")
        Console.WriteLine("")

        Try
            ' A missing file prints an error, waits for Enter through Finish and returns, leaving
            ' the exit code at zero.
            If Not File.Exists(MyServiceName) Then
                Console.WriteLine(vbCrLf & "Error : {0} - Assembly file doesn't exist.", MyServiceName)
                Finish()
                Return
            End If

            ' Instantiate an AssemblyInstaller for the service.
            NewAssemblyInstaller = New AssemblyInstaller(MyServiceName, ServiceNames.ToArray(GetType(String)))
            ' Running the assembly installer inside the transaction means a failure during Install
            ' rolls back the steps already completed before the exception reaches the Catch.
            NewTransactedInstaller.Installers.Add(NewAssemblyInstaller)

            ' Create an InstallContext
            NewInstallContext = New InstallContext()
            ' A parameterless context carries no log file and no parameters for the installers.
            NewTransactedInstaller.Context = NewInstallContext

            ' Check if is already installed
            ServicesFound = ServiceController.GetServices()
            ServiceInstalled = False
            ' The scan does not stop at a match; the resulting flag alone decides whether
            ' installation happens.
            For Each sc In ServicesFound
                If (sc.ServiceName = "ElvaRia Library Server") Then
                    ServiceInstalled = True
                End If
            Next
            ToStop = Nothing
            sc = Nothing
            If UnInstall = False Then
                ' If the service is not installed
                If ServiceInstalled = False Then
                    ' Install the service into the SCM by invoking the Install method
                    ' of the TrasactedInstaller.
                    NewTransactedInstaller.Install(New Hashtable())
                    Console.WriteLine("The ElvaRia Library Server Service has been successfully installed.")
                    Console.WriteLine("")
                    ' The list is queried again because the earlier snapshot was taken before the
                    ' install and cannot contain the new service.
                    ServicesFound = ServiceController.GetServices()
                    For Each sc In ServicesFound
                        If (sc.ServiceName = "ElvaRia Library Server") Then
                            ' Start sends the start request and returns without waiting for the
                            ' service to reach the Running state.
                            sc.Start()
                            Console.WriteLine("The ElvaRia Library Server Service has now been started.")
                            Console.WriteLine("")
                        End If
                    Next
                    sc = Nothing
                    If ToStop Is Nothing = False Then
                        Return
                    End If
                Else
                    ' An existing service is left as it is, neither reinstalled nor started.
                    Console.WriteLine("The ElvaRia Library Server Service was already installed on this machine.")
                    Console.WriteLine("")
                End If
            Else
                If ToStop Is Nothing = False Then
                    If ToStop.Status <> ServiceControllerStatus.Stopped Then
                        ToStop.Stop()
                    End If
                End If
                If ServiceInstalled = True Then
                    NewTransactedInstaller.Uninstall(Nothing)
                    Console.WriteLine("The ElvaRia Library Server Service has been successfully uninstalled.")
                    Console.WriteLine("")
                Else
                    Console.WriteLine("The ElvaRia Library Server Service was not located on this machine.")
                    Console.WriteLine("")
                End If
            End If

        Catch ex As Exception
            ' This path sets exit code 1 but does not call Finish, so the console does not pause
            ' here.
            Console.WriteLine(vbCrLf & "Exception raised : {0}", ex.Message)
            Environment.ExitCode = 1
        End Try
    End Sub

    ''' <summary>
    ''' Console.Read blocks until input arrives, and line-buffered console input returns it only
    ''' once Enter is pressed.
    ''' </summary>
    Sub Finish()
        ' Wait for enter
        Console.Write("Press the enter key to continue.")
        Console.Read()
    End Sub

End Module

' Process entry point for the upload service. Main initializes the loggers first, then remoting
' from the configuration file, an unhandled-exception logger and the process priority, so each
' later step can already log. In an interactive session it runs ServiceMain directly and waits for
' "exit" typed on the console. Otherwise it hands control to the service controller through
' ServiceBase.Run. Loggers are closed after that call returns.
Imports System.ServiceProcess
Imports System.Threading
Imports System.Configuration.Install
Imports ElvaRia.Upload.Service.Log

Imports FenviNor
Imports FenviNor.Log
Imports System.Runtime.Remoting

Public Class Driver
    Private Const DEFAULT_PROCESS_PRIORITY = ProcessPriorityClass.BelowNormal

    <MTAThread()> _
    Public Shared Sub Main()
        ' Must run first because the handler, the priority change and both startup branches all
        ' record to ServiceLog.
        InitializeLogManagers()

        'Initialize remoting from the application configuration file.
        RemotingConfiguration.Configure(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, True)

        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Service_UnhandledException
        ChangeServicePriority()

        If Environment.UserInteractive Then
            ServiceLog.RecordMessage(Nothing, String.Format("Service started as a console application."), "{4F91BF01-7B60-40ce-AAD8-403FEB314FC6}")
            Dim servMain As ServiceMain = Nothing
            servMain = New ServiceMain()
            servMain.StartServiceProcess()

            Dim s As String = String.Empty
            ' The loop ends only on a non-empty line that equals "exit" ignoring case, so "EXIT"
            ' also stops it. ReadLine returns Nothing at end of input, which IsNullOrEmpty treats
            ' as a reason to keep looping. Each line read is followed by a one-second pause.
            Do Until (Not String.IsNullOrEmpty(s)) AndAlso (s.ToLower = "exit")
                s = Console.ReadLine
                Thread.Sleep(1000)
            Loop

            servMain.StopServiceProcess()
            ' Environment.Exit ends the process here, so CloseLogManagers below is reached only on
            ' the service branch.
            Environment.Exit(0)
        Else
            ServiceLog.RecordMessage(Nothing, String.Format("Service started as a Windows service."), "{27F547BB-2751-4dc5-A69C-118CAB62AF68}")
            ' Blocks until the service stops, and only then falls through to closing the loggers.
            ServiceBase.Run(New ServiceBase() {New ServiceMain})
        End If

        CloseLogManagers()
    End Sub

    Private Shared Sub InitializeLogManagers()
        Try
            'Initialize the ServiceLog class in order to initialize the XML document inside it.
            'If not initialized, any logging with ServiceLog class will fail.
            Dim svclog As New ServiceLog
            Dim convLog As New ConversionLog
            Dim netLog As New NetworkLog

            Dim cvlog2 As New Upload.Components.CvLog
            Dim cvlog1 As New CvLog

            'Initialize the logging.
            LoggerManager(Of ServiceLogger).InitializeLogger()
            ' Both CvLogger managers reuse the ServiceLogger instance, so component messages land
            ' in the service log. These assignments must follow InitializeLogger so that they copy
            ' an initialized logger.
            LoggerManager(Of Upload.Components.CvLogger).Logger = LoggerManager(Of ServiceLogger).Logger
            LoggerManager(Of CvLogger).Logger = LoggerManager(Of ServiceLogger).Logger

            LoggerManager(Of NetworkLogger).InitializeLogger()
            LoggerManager(Of ConversionLogger).InitializeLogger()
        Catch ex As Exception
            ' Failures go to the console because the loggers being set up may not be usable yet.
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Shared Sub CloseLogManagers()
        Try
            ' The CvLogger managers are not closed separately, because they share the
            ' ServiceLogger closed here.
            LoggerManager(Of ServiceLogger).CloseLogger()
            LoggerManager(Of NetworkLogger).CloseLogger()
            LoggerManager(Of ConversionLogger).CloseLogger()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Shared Sub ChangeServicePriority()
        Try
            Dim priorityName As String = My.Settings.ServicePriority
            Dim pType As Type = GetType(ProcessPriorityClass)
            ' IsDefined matches the name exactly, so "BelowNormal" is applied, while "belownormal"
            ' or an unknown name leaves the priority unchanged. A Nothing setting makes IsDefined
            ' throw, and the catch below logs that.
            If [Enum].IsDefined(pType, priorityName) Then
                Dim priority = [Enum].Parse(pType, priorityName)
                Process.GetCurrentProcess.PriorityClass = CType(priority, ProcessPriorityClass)
            End If
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Cannot change current service's priority.", "{4100192D-D2F0-4A58-B25D-099226F1B9DC}")
        End Try
    End Sub

    Private Shared Sub Service_UnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Try
            ' DirectCast throws if the unhandled object is not an Exception, and the catch then
            ' falls back to writing both objects to the console.
            ServiceLog.RecordMessage(DirectCast(e.ExceptionObject, Exception), "Unhandled exception occurred.", "{08D73BEB-33E3-444D-B963-9898237DC54A}")
        Catch ex As Exception
            Console.WriteLine("UnhandledException: {0};{1}Exception while handling: {2}", e.ExceptionObject.ToString(), vbCrLf, e.ToString())
        End Try
    End Sub
End Class

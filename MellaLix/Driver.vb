' Main is the program entry point and runs in one of two ways. If a service, share or credential
' switch is on the command line, it does that one task and returns an exit code without showing
' any window. Otherwise it makes sure only one copy is running and starts the shared loggers. It
' then sets the default web proxy and loads the remoting settings. Finally it builds the
' LibraryMain form, registers it with the UI helper extensions and runs the message loop until the
' form closes.
Imports FenviNor
Imports System.Runtime.InteropServices
Imports System.Runtime.Remoting
Imports FenviNor.Log
Imports ElvaRia.Upload.Manager
Imports ElvaRia.Library.DownloadService.Ui.Logic
Imports FenviNor.WindowsService

Public Class Driver

#Region "Methods"

    ''' <summary>
    ''' Returns False after showing a message box when another process has this one's name but a
    ''' different id. The outer count check skips the scan when only this process has the name.
    ''' </summary>
    Private Shared Function IsUniqueProcess() As Boolean
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            Dim vProcess As Process
            For Each vProcess In Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)
                If vProcess.ProcessName.Equals(Process.GetCurrentProcess.ProcessName) And Not vProcess.Id.Equals(Process.GetCurrentProcess.Id) Then
                    MsgBox("This application is already running.", MsgBoxStyle.Information, "ElvaRia Publisher")
                    Return False
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds each component's log class and starts the general and import loggers. It then points
    ''' every component logger at the one general logger, so their output goes to a single log while
    ''' the import logger stays separate. Any exception is written to the console and startup
    ''' carries on.
    ''' </summary>
    Private Shared Sub InitializeLogManagers()
        Try
            ' Creating a GeneralLog runs its shared constructor, which sets the category name
            ' before InitializeLogger runs below.
            Dim elvariaLogger As GeneralLog = New GeneralLog()
            Dim elvariaCacheLogger As ElvaRia.Cache.Manager.ManagerLog = New ElvaRia.Cache.Manager.ManagerLog()

            Dim elvariaUploadComponentLogger As ElvaRia.Upload.Components.CvLog = New ElvaRia.Upload.Components.CvLog()
            Dim elvariaUploadFormLogger As ElvaRia.Upload.Forms.CvLog = New ElvaRia.Upload.Forms.CvLog()
            Dim elvaRiaUploadManagerLogger As ElvaRia.Upload.Manager.ManagerLog = New ElvaRia.Upload.Manager.ManagerLog()


            Dim selvoRaLogger As New SelvoRa.CvLog
            Dim fenviNorLogger As New FenviNor.CvLog

            Dim usageReportLogger As New UsageReport.CvLog
            Dim elvariaIOLogger As New ElvaRia.CvIO.CvLog

            Dim amLogger As New CalnoRex.AmLog
            Dim podcastManagerLogger As New DalneZo.Log
            Dim elvaRiaDownloadServiceLogger As New ImportLog
            LoggerManager(Of GeneralLogger).InitializeLogger()
            LoggerManager(Of ImportLogger).InitializeLogger()


            ' Each assignment below reuses the general logger started just above, so these lines
            ' must come after InitializeLogger.
            LoggerManager(Of ElvaRia.Cache.Manager.CvLogger).Logger = LoggerManager(Of GeneralLogger).Logger
            LoggerManager(Of ElvaRia.Upload.Components.CvLogger).Logger = LoggerManager(Of GeneralLogger).Logger
            LoggerManager(Of ElvaRia.Upload.Forms.CvLogger).Logger = LoggerManager(Of GeneralLogger).Logger
            LoggerManager(Of ElvaRia.Upload.Manager.ManagerLogger).Logger = LoggerManager(Of GeneralLogger).Logger
            LoggerManager(Of SelvoRa.CvLogger).Logger = LoggerManager(Of GeneralLogger).Logger
            LoggerManager(Of FenviNor.CvLogger).Logger = LoggerManager(Of GeneralLogger).Logger
            LoggerManager(Of UsageReport.CvLogger).Logger = LoggerManager(Of GeneralLogger).Logger
            LoggerManager(Of ElvaRia.CvIO.CvLogger).Logger = LoggerManager(Of GeneralLogger).Logger

            LoggerManager(Of CalnoRex.AccessManagerLogger).Logger = LoggerManager(Of GeneralLogger).Logger
            LoggerManager(Of DalneZo.PodcastManagerLogger).Logger = LoggerManager(Of GeneralLogger).Logger
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Called only after the message loop ends. Errors go to the console instead of being raised,
    ''' so Main still returns 0.
    ''' </summary>
    Private Shared Sub CloseLogManagers()
        Try
            LoggerManager(Of GeneralLogger).CloseLogger()
            LoggerManager(Of ImportLogger).CloseLogger()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Attached only when -exception is passed, and shows the full exception text including its
    ''' stack trace.
    ''' </summary>
    Private Shared Sub HandleException(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
        MessageBox.Show(e.ExceptionObject.ToString)
    End Sub

    ''' <summary>
    ''' Reads a serialized start credential from a file and applies it to the named service. Returns
    ''' False for an empty name or path, a missing file, or any exception while deserializing or
    ''' applying. Returns True only when SetCredential finishes without throwing.
    ''' </summary>
    Private Shared Function SaveServiceCredential(ByVal serviceName As String, ByVal serializedCredentialFilePath As String) As Boolean
        Try
            If String.IsNullOrEmpty(serviceName) OrElse String.IsNullOrEmpty(serializedCredentialFilePath) Then
                Return False
            End If
            If IO.File.Exists(serializedCredentialFilePath) Then
                Dim serviceMgr As New ElvaRia.Upload.Components.Controller.WindowsService.WindowsServiceManager(serviceName)
                Dim credential As ElvaRia.Upload.Components.Controller.WindowsService.ServiceStartCredential = Nothing
                credential = serviceMgr.DeserializeCredential(serializedCredentialFilePath)
                serviceMgr.SetCredential(credential)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets the process-wide default proxy used by WebRequest to the helper's current proxy, then
    ''' disposes the helper.
    ''' </summary>
    Private Shared Sub InitializeServices()
        Using proxyHelper As New CvNetEx
            System.Net.WebRequest.DefaultWebProxy = proxyHelper.GetCurrentProxy()
        End Using
    End Sub

    ''' <summary>
    ''' The switches are tested in order, and the first one found decides the mode. Every
    ''' command-line mode returns before the single-instance check, so these tasks can run while the
    ''' publisher window is open. The start, stop and credential modes return 0 for success and 1
    ''' for failure.
    ''' </summary>
    <STAThread()> _
    Public Shared Function Main(ByVal args() As String) As Integer
        ElvaRia.Resources.InitializeCultureInfo(False)
            Dim serviceName As String = Nothing
            Dim shareName As String = Nothing
            If CommandArgsHelper.TryGetArgumentValue("-startsvc", serviceName) Then
                If ElvaRia.Components.MediaEditor.ServiceHelper.StartService(False, serviceName) Then
                    Return 0
                Else
                    Return 1
                End If
            ElseIf CommandArgsHelper.TryGetArgumentValue("-stopsvc", serviceName) Then
                If ElvaRia.Components.MediaEditor.ServiceHelper.StopService(False, serviceName) Then
                    Return 0
                Else
                    Return 1
                End If
            ElseIf CommandArgsHelper.TryGetArgumentValue("-createShare", shareName) Then
                Dim strSharePath As String = Nothing
                CommandArgsHelper.TryGetArgumentValue("-sharePath", strSharePath)
                If Not [String].IsNullOrEmpty(shareName) AndAlso Not (String.IsNullOrEmpty(strSharePath)) Then
                    Return NetworkShareHelper.CreateShare(False, shareName, strSharePath)
                End If
                Return 0
            ElseIf CommandArgsHelper.TryGetArgumentValue("-deleteShare", shareName) Then
                If Not [String].IsNullOrEmpty(shareName) Then
                    Return NetworkShareHelper.DeleteShare(False, shareName)
                End If
                Return 0
            ElseIf CommandArgsHelper.TryGetArgumentValue("-servicename", serviceName) Then
                Dim serviceCredentialPath As String = Nothing
                If CommandArgsHelper.TryGetArgumentValue("-servicecredential", serviceCredentialPath) AndAlso SaveServiceCredential(serviceName, serviceCredentialPath) Then
                    Return 0
                Else
                    Return 1
                End If
            End If
            ' Reached only when no command-line mode matched. A second copy exits here with 1.
            If Not (IsUniqueProcess()) Then Return 1
            If CommandArgsHelper.HasArgument("-exception", True) Then
                AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf HandleException
            End If
            Application.EnableVisualStyles()
            ' Lets controls be touched from threads other than the one that created them without
            ' raising InvalidOperationException.
            Control.CheckForIllegalCrossThreadCalls = False
            ' Logging and the default proxy are set up before the form is built, so its work can
            ' log and use the proxy.
            InitializeLogManagers()
            InitializeServices()

            ' Loads remoting settings from this application's own config file.
            RemotingConfiguration.Configure(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, True)
            ' The form is handed to the action and UI-invoke helpers before Application.Run. Run
            ' blocks until the form closes, so CloseLogManagers runs only at shutdown.
            Dim libMain As LibraryMain = New LibraryMain()
            ActionExtension.BaseForm = libMain
            ElvaRia.Player.Ui.Windows.UiInvokerExtension.SetBaseControl(libMain)
            ElvaRia.Upload.Forms.UiInvokeExtension.SetBaseForm(libMain)
            Application.Run(libMain)
            CloseLogManagers()
            Return 0
    End Function

#End Region

End Class

' Checks the local "ElvaRia DVR Record Service" Windows service and either stops it after asking
' the user, or makes sure it logs on as the local system account and starts it. Progress is shown
' on a load screen throughout. Each public check creates its own ServiceController. It waits out
' pending states by running OnWaitForDVRRecordingServiceStatus on a new thread and joining it at
' once, then refreshes and re-reads the status to decide what to do next. The load screen is
' opened by the constructor and must stay open until CloseLoadScreen, because every progress
' message goes through it. Logging goes through overridable methods that a subclass can replace.
Imports ElvaRia.Components
Imports ElvaRia.Components.DVRUtility.Common
Imports CaptureAndConvert.Utilities.ThreadFactory
Imports CaptureAndConvert
Imports CaptureAndConvert.Utilities
Imports System.Runtime.InteropServices
Imports ElvaRia.CvControls
Imports System.ServiceProcess

Public Class CDVRServiceController
    ''' <summary>
    ''' Raised when the stop request and the wait that follows it complete without throwing, whether
    ''' or not the service actually reached Stopped.
    ''' </summary>
    Public Event EventDVRServiceStop As EventHandler

   ''' <summary>
   ''' Set and shown by both constructors and disposed by CloseLoadScreen; UpdateDVRLoadScreenMsg
   ''' writes to it, so neither check method may run after CloseLoadScreen.
   ''' </summary>
   Private Property loadScreen() As CVBasicLoadScreen

    ''' <summary>
    ''' Uses an existing load screen, keeps it out of the taskbar and shows it immediately.
    ''' </summary>
    Sub New(ByVal newLoadScreen As CVBasicLoadScreen)
        loadScreen = newLoadScreen
        loadScreen.ShowInTaskbar = False
        loadScreen.Show()
    End Sub

    ''' <summary>
    ''' Builds a new load screen that shows the given initial message, keeps it out of the taskbar
    ''' and shows it.
    ''' </summary>
    Sub New(ByVal initMag As String)
        loadScreen = New CVBasicLoadScreen(initMag, 300, 65)
        loadScreen.ShowInTaskbar = False
        loadScreen.Show()
    End Sub

    ''' <summary>
    ''' Returns True only when the service was Stopped at the first check, or when the user agreed
    ''' to stop it and it reached Stopped afterwards. A No answer, a stop that does not finish, a
    ''' status such as Paused, or any exception while reading the status gives False.
    ''' </summary>
    Public Function CheckAndStopDVRRecordingService() As Boolean
        Dim checkAndStopDVRRecordingServiceRet As Boolean = False
        Try
            UpdateDVRLoadScreenMsg("Checking ElvaRia DVR Recording Service.", onScreen:=2000, showWait:=True)
            Using dvrService As New ServiceController()
            ' "." addresses the local machine.
            dvrService.MachineName = "."
            dvrService.ServiceName = "ElvaRia DVR Record Service"
            ' ServiceController caches its status, so Refresh is needed here for the Select below
            ' to see the current state.
            dvrService.Refresh()

            Log("ElvaRia DVR Recording Service status - " & [Enum].GetName(GetType(ServiceControllerStatus), dvrService.Status))

            Dim stopRecordingService As Boolean = False
            Select Case dvrService.Status
                ' A pending state is waited out for up to 30 seconds until it reaches the state
                ' the transition leads to. For example, StartPending waits for Running and
                ' StopPending waits for Stopped.
                Case ServiceControllerStatus.StopPending, ServiceControllerStatus.StartPending
                    Dim strStatus As String = ""
                    Dim strStatusPending As ServiceControllerStatus
                    Select Case dvrService.Status
                        Case ServiceControllerStatus.StartPending
                            strStatus = "starting"
                            strStatusPending = ServiceControllerStatus.Running
                        Case ServiceControllerStatus.StopPending
                            strStatus = "stopping"
                            strStatusPending = ServiceControllerStatus.Stopped
                    End Select
                    UpdateDVRLoadScreenMsg(String.Format("ElvaRia DVR Recording Service is {0}.", strStatus), onScreen:=2000, showWait:=True)
                    ' Start followed directly by Join blocks this method until WaitForStatus
                    ' returns or times out. A timeout is logged inside the worker and is not
                    ' thrown here.
                    Dim thd As Threading.Thread = CreateThread(AddressOf OnWaitForDVRRecordingServiceStatus)
                    Dim sscw As New ServiceStatusCheckWrapper
                    sscw.m_serviceController = dvrService
                    sscw.m_serviceStatus = strStatusPending
                    thd.Start(sscw)
                    thd.Join()
                    ' WaitForStatus passes nothing back to this thread, so the status is re-read
                    ' to learn whether the target state was reached.
                    dvrService.Refresh()
                    ' If the target state was not reached, for example the service is still
                    ' StartPending after 30 seconds, the user is offered the stop.
                    If dvrService.Status <> strStatusPending Then
                        UpdateDVRLoadScreenMsg("ElvaRia DVR Recording Service encountered an error.", onScreen:=2000, showWait:=False)
                        stopRecordingService = True
                    End If
                    ' A service that has finished starting is running now, so the user is asked
                    ' to stop it as below.
                    If dvrService.Status = ServiceControllerStatus.Running Then stopRecordingService = True

                Case ServiceControllerStatus.Running
                    UpdateDVRLoadScreenMsg(String.Format("ElvaRia DVR Recording Service is running."), onScreen:=2000, showWait:=True)
                    stopRecordingService = True

                Case ServiceControllerStatus.Stopped
                    checkAndStopDVRRecordingServiceRet = True
            End Select

            ' Set when the service is Running, has just finished starting, or did not complete its
            ' pending transition.
            If stopRecordingService Then
                Dim msgStr As String = String.Format("The ElvaRia Digital Video Recorder has detected that the {0} is running. The service must be stopped before changing the ElvaRia DVR recording folder.", "ElvaRia DVR Recording Service")
                msgStr &= vbCrLf & vbCrLf & String.Format("Do you wish to continue to stop the {0}?", "ElvaRia DVR Recording Service")
                ' Only a Yes answer goes on to stop the service; No leaves the result False.
                If MsgBox(msgStr, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "ElvaRia Digital Video Recorder") = MsgBoxResult.Yes Then
                    UpdateDVRLoadScreenMsg("Stop ElvaRia DVR Recording Service.", onScreen:=2000, showWait:=True)
                    Try
                        MediaEditor.ServiceHelper.StopService(True, "ElvaRia DVR Record Service")
                        ' After the stop request, waits up to 30 seconds for Stopped, using the
                        ' same dvrService instance as before.
                        Dim thd As Threading.Thread = CreateThread(AddressOf OnWaitForDVRRecordingServiceStatus)
                        Dim sscw As New ServiceStatusCheckWrapper
                        sscw.m_serviceController = dvrService
                        sscw.m_serviceStatus = ServiceControllerStatus.Stopped
                        thd.Start(sscw)
                        thd.Join()
                        dvrService.Refresh()
                        ' The result becomes True only if the refreshed status is Stopped;
                        ' otherwise it stays False even though the event below is still raised.
                        If dvrService.Status = ServiceControllerStatus.Stopped Then
                            checkAndStopDVRRecordingServiceRet = True
                            UpdateDVRLoadScreenMsg("ElvaRia DVR Recording Service is stopped.", onScreen:=2000, showWait:=True)
                        End If

                        RaiseEvent EventDVRServiceStop(Me, EventArgs.Empty)
                    Catch ex As Exception
                        LogException(ex)

                        ' If the stop request or the wait throws, this falls back to killing the
                        ' first process with this name. When no such process exists, exProcess(0)
                        ' throws and the inner Catch absorbs it. The result stays False on this
                        ' path.
                        Dim exProcess() As Process
                        exProcess = Process.GetProcessesByName("ElvaRiaDVRRecordService")
                        Try
                            exProcess(0).Kill()
                        Catch exProc As Exception

                        End Try
                    End Try

                End If
            End If

            ' Returning inside Using still disposes dvrService.
            Return checkAndStopDVRRecordingServiceRet
            End Using
        Catch ex As Exception
            ' Reached by any exception not caught inside, such as reading Status for a service
            ' that is not installed.
            MsgBox(String.Format("ElvaRia Digital Video Recorder could not detect {0} status.", "ElvaRia DVR Recording Service") & vbCrLf & vbCrLf & _
                                "Please restart the ElvaRia Digital Video Recorder.", _
                                MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the service ends up Running under the local system account. Pending states
    ''' are waited out first, and the service is stopped without asking if its transition does not
    ''' complete. Next the logon account is checked. A Running service under another account is
    ''' stopped, switched to local system and started again. A Stopped service is started, after its
    ''' account is switched if needed. Other statuses, such as Paused, set neither flag and return
    ''' False.
    ''' </summary>
    Public Function CheckAndStartDVRRecordingService() As Boolean
        Dim checkProgramConfigDVRService As Boolean = False
        Try
            UpdateDVRLoadScreenMsg("Checking ElvaRia DVR Recording Service.", onScreen:=2000, showWait:=True)

            Dim startDVRService As Boolean = False
            Dim setServiceLogonCred As Boolean = False
            Dim dvrServiceLogInForm As DVRRecordingServiceLogInForm
            Using dvrService As New ServiceController()
            dvrService.MachineName = "."
            dvrService.ServiceName = "ElvaRia DVR Record Service"
            dvrService.Refresh()

            Log("ElvaRia DVR Recording Service status - " & [Enum].GetName(GetType(ServiceControllerStatus), dvrService.Status))

            ' Unlike CheckAndStopDVRRecordingService, a transition that does not reach its target
            ' here leads straight to a stop without asking the user.
            If dvrService.Status = ServiceControllerStatus.StartPending OrElse dvrService.Status = ServiceControllerStatus.StopPending Then
                Dim strStatus As String = ""
                Dim strStatusPending As ServiceControllerStatus
                Select Case dvrService.Status
                    Case ServiceControllerStatus.StartPending
                        strStatus = "starting"
                        strStatusPending = ServiceControllerStatus.Running
                    Case ServiceControllerStatus.StopPending
                        strStatus = "stopping"
                        strStatusPending = ServiceControllerStatus.Stopped
                End Select
                UpdateDVRLoadScreenMsg(String.Format("ElvaRia DVR Recording Service is {0}.", strStatus), onScreen:=2000, showWait:=True)
                Dim thd As Threading.Thread = CreateThread(AddressOf OnWaitForDVRRecordingServiceStatus)
                Dim sscw As New ServiceStatusCheckWrapper
                sscw.m_serviceController = dvrService
                sscw.m_serviceStatus = strStatusPending
                thd.Start(sscw)
                thd.Join()
                dvrService.Refresh()
                If dvrService.Status <> strStatusPending Then
                    UpdateDVRLoadScreenMsg("ElvaRia DVR Recording Service encountered an error.", onScreen:=2000, showWait:=False)
                    UpdateDVRLoadScreenMsg("Stop ElvaRia DVR Recording Service.", onScreen:=2000, showWait:=True)
                    Try
                        MediaEditor.ServiceHelper.StopService(True, "ElvaRia DVR Record Service")
                        ' The thread and wrapper from the first wait are replaced, since a thread
                        ' that has already run cannot be started again.
                        thd = CreateThread(AddressOf OnWaitForDVRRecordingServiceStatus)
                        sscw = New ServiceStatusCheckWrapper
                        sscw.m_serviceController = dvrService
                        sscw.m_serviceStatus = ServiceControllerStatus.Stopped
                        thd.Start(sscw)
                        thd.Join()
                    Catch ex As Exception
                        LogException(ex)
                        ' Same fallback as in CheckAndStopDVRRecordingService: kill the first
                        ' matching process, and an empty array is absorbed by the inner Catch.
                        Dim exProcess() As Process
                        exProcess = Process.GetProcessesByName("ElvaRiaDVRRecordService")
                        Try
                            exProcess(0).Kill()
                        Catch exProc As Exception

                        End Try
                    End Try
                End If

            End If

            ' Re-read after the possible waits and stop, so the Select below works on the current
            ' state.
            dvrService.Refresh()

            dvrServiceLogInForm = New DVRRecordingServiceLogInForm
            ' The credential check runs once here; the Running and Stopped branches below both
            ' read its result.
            dvrServiceLogInForm.CheckServiceCredential()

            Select Case dvrService.Status
                Case ServiceControllerStatus.Running
                    If dvrServiceLogInForm.IsServiceLogOnAsLocalSystemAccount Then
                        checkProgramConfigDVRService = True
                        UpdateDVRLoadScreenMsg("ElvaRia DVR Recording Service has started.", onScreen:=2000, showWait:=True)
                    Else
                        ' Running under another account: the service is stopped so its logon can
                        ' be changed. setServiceLogonCred is set even if the service did not reach
                        ' Stopped.
                        UpdateDVRLoadScreenMsg("Stopping ElvaRia DVR Recording Service.", onScreen:=2000, showWait:=True)
                        MediaEditor.ServiceHelper.StopService(True, "ElvaRia DVR Record Service")
                        Dim thd As Threading.Thread = CreateThread(AddressOf OnWaitForDVRRecordingServiceStatus)
                        Dim sscw As New ServiceStatusCheckWrapper
                        sscw.m_serviceController = dvrService
                        sscw.m_serviceStatus = ServiceControllerStatus.Stopped
                        thd.Start(sscw)
                        thd.Join()
                        dvrService.Refresh()
                        If dvrService.Status = ServiceControllerStatus.Stopped Then
                            UpdateDVRLoadScreenMsg("ElvaRia DVR Recording Service is stopped.", onScreen:=2000, showWait:=True)
                        End If
                        setServiceLogonCred = True
                    End If
                Case ServiceControllerStatus.Stopped
                    If dvrServiceLogInForm.IsServiceLogOnAsLocalSystemAccount Then
                        startDVRService = True
                    Else
                        setServiceLogonCred = True
                    End If
            End Select
            If setServiceLogonCred Then
                ' Whether the start is attempted depends on SaveLocalSystemCredential succeeding;
                ' if it fails, the result stays False.
                startDVRService = dvrServiceLogInForm.SaveLocalSystemCredential()
                If Not startDVRService Then
                    UpdateDVRLoadScreenMsg("ElvaRia DVR Recording Service is not started.", onScreen:=2000, showWait:=True)
                End If
            End If

            If startDVRService Then
                Try
                    UpdateDVRLoadScreenMsg("ElvaRia DVR Recording Service is starting.", onScreen:=2000, showWait:=True)
                    ' The wait for Running happens only when StartService reports success. In
                    ' every case the status is refreshed, and only Running gives True.
                    If MediaEditor.ServiceHelper.StartService(True, "ElvaRia DVR Record Service") Then

                        Dim thd As Threading.Thread = CreateThread(AddressOf OnWaitForDVRRecordingServiceStatus)
                        Dim sscw As New ServiceStatusCheckWrapper
                        sscw.m_serviceController = dvrService
                        sscw.m_serviceStatus = ServiceControllerStatus.Running
                        thd.Start(sscw)
                        thd.Join()
                    End If
                    dvrService.Refresh()
                    If dvrService.Status = ServiceControllerStatus.Running Then
                        checkProgramConfigDVRService = True
                        UpdateDVRLoadScreenMsg("ElvaRia DVR Recording Service has started.", onScreen:=2000, showWait:=True)
                    End If
                Catch ex As Exception
                    ' A start failure shows the exception message to the user and returns False,
                    ' instead of the outer "could not detect" message.
                    MsgBox(String.Format("ElvaRia Digital Video Recorder could not start {0}.", "ElvaRia DVR Recording Service") & vbCrLf & vbCrLf & _
                        "Please restart the ElvaRia Digital Video Recorder." & vbCrLf & vbCrLf & _
                        "Error Message:" & vbCrLf & ex.Message, _
                        MsgBoxStyle.Critical, "ElvaRia Digital Video Recorder")
                End Try
            End If
            Log("dvrServiceStarted: " & checkProgramConfigDVRService.ToString)
            Return checkProgramConfigDVRService
            End Using
        Catch ex As Exception
            MsgBox(String.Format("ElvaRia Digital Video Recorder could not detect {0} status.", "ElvaRia DVR Recording Service") & vbCrLf & vbCrLf & _
                                "Please restart the ElvaRia Digital Video Recorder.", _
                                MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Once the screen is disposed and cleared, UpdateDVRLoadScreenMsg, and so both check methods,
    ''' can no longer be used on this instance.
    ''' </summary>
    Public Sub CloseLoadScreen()
        loadScreen.Dispose()
        loadScreen = Nothing
    End Sub


    ''' <summary>
    ''' Thread entry point, so it takes Object. A wrong argument type makes DirectCast throw, and
    ''' the exception is logged. If the service does not reach the status within 30 seconds,
    ''' WaitForStatus throws System.ServiceProcess.TimeoutException, which is logged and absorbed.
    ''' Callers learn the outcome only by refreshing the status.
    ''' </summary>
    Private Sub OnWaitForDVRRecordingServiceStatus(ByVal sscw As Object)
        Try
            Dim serverStatusCheck As ServiceStatusCheckWrapper = DirectCast(sscw, ServiceStatusCheckWrapper)
            If Not IsNothing(serverStatusCheck) Then

                serverStatusCheck.m_serviceController.WaitForStatus(serverStatusCheck.m_serviceStatus, New TimeSpan(0, 0, 30))
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' When showWait is True, adds a blank line and "Please wait..." to the message. onScreen is
    ''' passed as the display time in milliseconds, 2000 by default.
    ''' </summary>
    Protected Sub UpdateDVRLoadScreenMsg(ByVal msg As String, Optional ByVal onScreen As Integer = 2000, Optional ByVal showWait As Boolean = True)
        loadScreen.UpdateMessage(msg & If(showWait, vbCrLf & vbCrLf & "Please wait...", ""), displayTimeMilliSeconds:=onScreen)
    End Sub

    ''' <summary>
    ''' Each logging helper forwards to Logger and is Overridable, so a subclass can send output
    ''' elsewhere.
    ''' </summary>
    Protected Overridable Sub LogException(ByVal ex As Exception)
        Logger.Log(ex.ToString)
    End Sub
    Protected Overridable Sub LnLog(ByVal msg As String)
        Logger.LnLog(msg)
    End Sub
    Protected Overridable Sub Log(ByVal msg As String)
        Logger.Log(msg)
    End Sub
    Protected Overridable Sub LogLn(ByVal msg As String)
        Logger.LogLn(msg)
    End Sub
End Class

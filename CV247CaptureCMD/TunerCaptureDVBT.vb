Imports CaptureAndConvert
Imports CaptureAndConvert.Utilities
Imports ElvaRia.Components.DVRUtility
Imports System.IO
Imports AppModule.InterProcessComm
Imports CalbeVex


Namespace OBLETRA
    ''' <summary>
    ''' Adds a live streaming helper process and a second IPC pipe manager to the DVB capture. Each
    ''' exists at most once at a time, and a null field means none exists.
    ''' </summary>
    Public Class TunerCaptureDVBT : Inherits TunerCaptureDVB
#Region "private member variables"
        ' /// streaming store
        Private _streamingPs As Process
        ' for smooth streaming
        Private asfStreamingPipeManager As CVPipeManager
#End Region

#Region "public porperty"
        Private Property streamingPs() As Process
            Get
                Return _streamingPs
            End Get
            Set(value As Process)
                _streamingPs = value
            End Set
        End Property
#End Region

#Region "Constructor"
        Public Sub New()
            MyBase.New()

            streamingPs = Nothing
        End Sub
#End Region

#Region "Override Methods/Functions ..."
        ''' <summary>
        ''' Only the restart command is handled. The reply is always sent from Finally: SUCCESS only
        ''' when every restart step returned, and FAILURE for any other message, an exception, or
        ''' streaming being disabled.
        ''' </summary>
        Protected Overrides Sub OnReceivePipeMessage_Internal(msg As String)
            Dim bStatus As Boolean = False

            Try
                LnLog("OnReceivePipeMessage_Internal: " & msg)

                If Not IsNothing(msg) AndAlso msg.StartsWith("OBLETRA::S2T::RestartSmoothStreaming") Then
                    ' Returning here still runs Finally, so the caller gets FAILURE rather than no
                    ' reply.
                    If Not RegistryEditor.Instance().IsLiveStreamingEnabled(TunerFriendlyID) Then
                        Log("Smoothing stream is not enabled. return.")
                        Return
                    End If

                    ' There is a chance that the smooth streaming process will hang
                    ' In this case, we want to kill the smooth streaming process and smooth streaming IPC pipe manager and start them again
                    ' Kill smooth streaming process
                    StopIISSmoothStreamingProcess()
                    ' Kill the smooth streaming pipe manager
                    StopIISSmoothStreamingPipeManager()

                    ' Smooth streaming is not running. 
                    ' Wait 5 seconds for IIS to purge the smooth streaming process
                    System.Threading.Thread.Sleep(5000)

                    ' Start the smoothstreaming again
                    CheckAndStartLiveStreaming()

                    ' StopIISSmoothStreamingProcess logs its own exceptions instead of throwing, so
                    ' a failed stop of the old helper still ends in SUCCESS here.
                    bStatus = True
                Else
                    Log("Unsupported IPC command. return.")
                End If
            Catch ex As Exception
                LogException(ex)
            Finally
                Try
                    ' Send response
                    SendAsyncMessage(ClientPipeName, "OBLETRA::T2S::RestartSmoothStreaming_" & If(bStatus, "SUCCESS", "FAILURE"))
                Catch ex As Exception
                    LogException(ex)
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Both steps return early if their object already exists, so calling this while streaming
        ''' runs starts nothing new.
        ''' </summary>
        Protected Overrides Sub CheckAndStartLiveStreaming()
            If RegistryEditor.Instance.IsLiveStreamingEnabled(TunerFriendlyID) Then
                ' Create smoothstream capture pipe manager
                CreateIISSmoothStreamingPipeManager()

                ' Start smooth streaming process
                StartIISSmoothStreamingProcess()
            End If
        End Sub

        Public Overrides Sub ExitProcess()
            StopIISSmoothStreamingPipeManager()

            MyBase.ExitProcess()
        End Sub

        Protected Overrides Sub CheckAndStopLiveStreaming()
            ' Stop smoothstreaming process
            StopIISSmoothStreamingProcess()
        End Sub

        Protected Sub StartIISSmoothStreamingProcess()
            LnLog("StartIISSmoothStreamingProcess...")
            ' streamingPs is cleared only by StopIISSmoothStreamingProcess. A helper that exited by
            ' itself still blocks a new start until that method runs.
            If Not IsNothing(streamingPs) Then
                Log("SmoothStreaming process is created already. return.")
                Return
            End If

            streamingPs = New Process()
            streamingPs.StartInfo.FileName = "ElvaRiaSmoothStreaming.exe"
            streamingPs.StartInfo.WorkingDirectory = "C:\TalmeNex"

            ' Create the iis client pipe name
            Dim iisStreamServerPipeName As String = GetStreamingClientPipeName
            Dim iisStreamClientPipeName As String = GetRecorderToStreamingPipeName
            ' Every argument is quoted so a capture path with spaces stays one argument, e.g. "3"
            ' "D:\Rec\my show.ts" "<server pipe>" "<client pipe>".
            Dim args As String = String.Format("""{0}"" ""{1}"" ""{2}"" ""{3}""", TunerFriendlyID, _
                                                             CaptureFileInfo.FullName, _
                                                             iisStreamServerPipeName, _
                                                             iisStreamClientPipeName)

            streamingPs.StartInfo.Arguments = args
            Log("Capture process arguments: " & streamingPs.StartInfo.Arguments)

            ' CreateNoWindow only takes effect when UseShellExecute is False.
            streamingPs.StartInfo.UseShellExecute = False
            streamingPs.StartInfo.CreateNoWindow = True

            ' Disable Smooth Streaming Exit Event
            streamingPs.EnableRaisingEvents = False
            streamingPs.Start()
            Log("Smooth streaming process is started.")
            LogLn("StartIISSmoothStreamingProcess done.")
        End Sub

        Protected Sub StopIISSmoothStreamingProcess()
            Try
                LnLog("StopIISmoothStreamingProcess...")
                If IsNothing(streamingPs) Then
                    Log("smooth streaming process does not exist. return.")
                    Return
                End If

                Log("smooth streaming process is detected.")

                ' Send the ipc command to the streamingPs process to ask it shut down and dispose the smoothstreaming filter graph
                streamingPs.Refresh()
                ' The dispose request waits up to 40000 ms for a reply, then the helper gets 2 s
                ' more to exit by itself before the kill below.
                If Not streamingPs.HasExited Then
                    SendSynchronousMessage(Me.GetStreamingClientPipeName, "OBLETRA::SmoothStreaming_DisposeGraph", _waitForPipeMsgEvent, 40000)
                    Threading.Thread.Sleep(2000)
                End If

                ' If the smooth streaming process has not exited, assume that the streaming process is stragged
                If Not streamingPs.HasExited Then
                    ' Force kill the smooth streaming process
                    Log("Streaming process is still live after IPC command, force to kill it...")
                    streamingPs.Kill()
                End If

                ' Dispose and clear even after a kill so the guard in
                ' StartIISSmoothStreamingProcess lets the next start through. An exception before
                ' this point skips the clearing and is only logged.
                streamingPs.Dispose()
                streamingPs = Nothing
                LogLn("StopIISmoothStreamingProcess done.")
            Catch ex As Exception
                LogException(ex)
            End Try
        End Sub

        ' for smooth streaming
        Protected Sub CreateIISSmoothStreamingPipeManager()
            LnLog("CreateIISSmoothStreamingPipeManager...")

            If Not IsNothing(asfStreamingPipeManager) Then
                Log("Detected an existing IPC manager for smooth streaming. Return.")

                Return
            End If

            asfStreamingPipeManager = New CVPipeManager(GetRecorderToStreamingPipeName)
            asfStreamingPipeManager.LogDirectory = GetIPCLogDirectory()
            asfStreamingPipeManager.Initialize()

            ' The handler is not removed in StopIISSmoothStreamingPipeManager; the manager is
            ' stopped, disposed and dropped instead.
            AddHandler Me.asfStreamingPipeManager.IPCMsgReceivedEvent, AddressOf OnReceivePipeMessage

            LogLn("CreateIISSmoothStreamingPipeManager done.")
        End Sub

        Protected Sub StopIISSmoothStreamingPipeManager()
            LnLog("StopIISSmoothStreamingPipeManager...")

            If IsNothing(asfStreamingPipeManager) Then
                Log("Could not detect existing IPC manager for smooth streaming. Return.")

                Return
            End If

            ' Stop
            asfStreamingPipeManager.Stop()
            ' Release
            asfStreamingPipeManager.Dispose()
            ' Clearing the field lets CreateIISSmoothStreamingPipeManager build a fresh manager on
            ' restart.
            asfStreamingPipeManager = Nothing

            LogLn("StopIISSmoothStreamingPipeManager done.")
        End Sub
#End Region
    End Class
End Namespace

' Runs the upload service. OnStart begins IPC state broadcasting, then runs a SyncScheduler on its
' own worker thread. OnStop aborts that thread if it is still alive, waits for it, disposes the
' scheduler, and ends broadcasting and tracking. StartServiceProcess and StopServiceProcess drive
' the same path from outside the service control manager. Dispose repeats scheduler disposal and
' StopIPC, so after OnStop those steps run twice.
Imports System.ServiceProcess
Imports System.Threading
Imports ElvaRia.Upload.Service.Log

Public Class ServiceMain
    Inherits ServiceBase

#Region "ATTRIBUTES"

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' StartSchedule creates this on the worker thread, so it can still be Nothing when OnStop or
    ''' Dispose runs; both check for that.
    ''' </summary>
    Private _hdlSyncScheduler As SyncScheduler

    Private _hdlThreadProc As Thread

#End Region

#Region "WIN SVC METHODS"

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'UserService overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (Not components Is Nothing) Then
                components.Dispose()
            End If
            ' Scheduler errors go to the console here, and StopIPC still runs after them.
            Try
                If Not _hdlSyncScheduler Is Nothing Then
                    _hdlSyncScheduler.Dispose()
                End If
            Catch exTA As ThreadAbortException
                'Do nothing to let thread be aborted
                Throw
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
            Me.StopIPC()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CanShutdown = True
        Me.ServiceName = "ElvaRia Online Upload Service"
    End Sub

    Public Sub StartServiceProcess()
        ' Passes Nothing for args, which is safe only while OnStart never reads them.
        Me.OnStart(Nothing)
    End Sub

    Public Sub StopServiceProcess()
        Me.OnStop()
    End Sub

    Protected Overloads Overrides Sub OnStart(ByVal args() As String)
        'Initialize IPC
        Try
            ServiceIPC.StateBroadcaster.DefaultBroadcaster.BeginBroadcast()
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Failed to start IPC for message broadcasting.", "{7DBD7FC1-6970-40A1-BA2A-2D9C1D05AAA2}")
        End Try
        'Start scehdulers. 
        Try
            ' Start the scheduler in a new thread, as it runs an infinite loop, eating up the thread's time.
            Me._hdlThreadProc = New Thread(AddressOf Me.StartSchedule)
            Me._hdlThreadProc.Start()
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Failed to start Online Upload service.", "{4C90EEA7-C88D-48E7-954D-8C5FCA5CAA69}")
        End Try
    End Sub

    Protected Overrides Sub OnStop()
        Try
            ' ThreadState is a bit field, so a zero result after masking with Stopped Or Aborted
            ' means the thread is still live. A finished thread is never aborted.
            If Not Me._hdlThreadProc Is Nothing AndAlso _
            (Me._hdlThreadProc.ThreadState And (System.Threading.ThreadState.Stopped Or System.Threading.ThreadState.Aborted)) = 0 Then

                Me._hdlThreadProc.Abort()
                ' Shutdown continues after 5000 ms even if the thread has not ended.
                Me._hdlThreadProc.Join(5000)
            End If
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "An error occurred while stopping the service.", "{10957CA5-73AD-4A42-81EF-6FF266A75C24}")
        End Try
        Try
            If Not Me._hdlSyncScheduler Is Nothing Then
                Me._hdlSyncScheduler.Dispose()
            End If
            ' This shares a Try with scheduler disposal, so an exception there skips StopIPC in
            ' OnStop.
            Me.StopIPC()
            ServiceLog.RecordMessage(Nothing, "Service terminated.", "{39DC6E01-0A79-4b42-9460-94592B7C3F97}")
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "An error occurred while disposing various sync scheduler.", "{C1E88831-2DDB-4097-A739-6DD6E7356576}")
        End Try
    End Sub

#End Region

#Region "PRIVATE SCH METHODS"

    Private Sub StartSchedule()
        Me._hdlSyncScheduler = New SyncScheduler
        Me._hdlSyncScheduler.StartSchedule()
    End Sub

    Private Sub StopIPC()
        ' Each step has its own Try, so a broadcast failure still lets tracking services
        ' unregister.
        Try
            ServiceIPC.StateBroadcaster.DefaultBroadcaster.EndBroadcast()
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Failed to stop IPC message broadcasting.", "{51FCFF9F-A7BD-487C-AAE1-3DA974292860}")
        End Try

        Try
            Tracking.TrackingServices.UnregisterAll()
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Failed to unregister services.", "{6ECE1912-3CE6-40D1-8EF2-6233B37E2471}")
        End Try
    End Sub

#End Region

End Class

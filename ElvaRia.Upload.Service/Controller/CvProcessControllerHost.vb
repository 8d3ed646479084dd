' Runs a background procedure on its own lowest-priority thread and reports on it through the
' ProcedureStarted, ProcedureFinished and ProcedureAborted events. Start creates the thread over
' the overridable Run, which does nothing here, so derived classes supply the work. Stop and Abort
' both end the thread through StopProcedure; they differ only in whether they wait. A
' ServiceContainer chained to the parent provider answers GetService until Dispose, which stops
' the thread first and then disposes the container.
Imports ElvaRia.Upload.Components.Controller
Imports System.ComponentModel.Design
Imports System.Threading

Namespace Controller
Friend Class CvProcessControllerHost

    Implements IProcedureController, IServiceProvider

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            ' The thread is stopped, waiting up to WAIT_ABORT_TIME, before the container is
            ' disposed. A failure while disposing the container is written to the console and not
            ' rethrown.
            Me.Stop()
            Try
                If Not services Is Nothing Then services.Dispose()
                services = Nothing
            Catch ex As Exception
                Console.WriteLine(ex.ToString())
            End Try
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public Event ProcedureAborted As EventHandler Implements IProcedureController.ProcedureAborted
    Public Event ProcedureFinished As EventHandler Implements IProcedureController.ProcedureFinished
    Public Event ProcedureStarted As EventHandler Implements IProcedureController.ProcedureStarted

    Protected services As ServiceContainer

    ''' <summary>
    ''' This is read once when the instance is created, so it keeps whatever CvSyncState.LibraryInfo
    ''' returned at that moment.
    ''' </summary>
    Protected libInfo As ILibraryServerInfo = CvSyncState.LibraryInfo

    ''' <summary>
    ''' Milliseconds that Stop passes to Thread.Join: 10000 is ten seconds.
    ''' </summary>
    Private Const WAIT_ABORT_TIME As Integer = 10000
    Private thdProc As Thread = Nothing

    ''' <summary>
    ''' The parameter is not used. A ThreadAbortException raises ProcedureAborted and is rethrown;
    ''' any other failure to create or start the thread is logged and reported through
    ''' ProcedureAborted instead.
    ''' </summary>
    Public Sub Start(ByVal parameter As Object) Implements IProcedureController.Start
        Try
            thdProc = New Thread(AddressOf Me.Run)
            thdProc.Priority = ThreadPriority.Lowest
            thdProc.Start()
        Catch tae As Threading.ThreadAbortException
            OnProcedureAborted(New FenviNor.CvEventArgs(Nothing, tae))
            Throw
        Catch ex As Exception
            Log.ServiceLog.RecordMessage(ex, "Error occurred while starting upload monitor process.", "{60BC1866-9D05-408f-A713-CD7C7EFB8912}")
            OnProcedureAborted(New FenviNor.CvEventArgs(Nothing, ex))
        End Try
    End Sub

    Protected Overridable Sub StopProcedure(ByVal wait As Boolean)

        Try
            If Me.Running Then
                thdProc.Abort()
                If wait Then thdProc.Join(WAIT_ABORT_TIME)
                ' The reference is cleared even when Join times out, so Running reports False from
                ' here on whether or not the thread has finished unwinding.
                thdProc = Nothing
            End If
        Catch tae As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Log.ServiceLog.RecordMessage(ex, , "{FD333695-5378-471B-BE37-315858204524}")
        End Try
    End Sub

    Public Sub Abort() Implements IProcedureController.Abort
        Me.StopProcedure(False)
    End Sub

    Public Sub [Stop]() Implements IProcedureController.Stop
        Me.StopProcedure(True)
    End Sub

    Protected Overridable Sub OnProcedureStarted(ByVal e As EventArgs)
        RaiseEvent ProcedureStarted(Me, e)
    End Sub

    Protected Overridable Sub OnProcedureAborted(ByVal e As EventArgs)
        RaiseEvent ProcedureAborted(Me, e)
    End Sub

    Protected Overridable Sub OnProcedureFinished(ByVal e As EventArgs)
        RaiseEvent ProcedureFinished(Me, e)
    End Sub

    Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
        If Not services Is Nothing Then
            Return services.GetService(serviceType)
        End If
        Return Nothing
    End Function

    Protected ReadOnly Property Disposed() As Boolean
        Get
            Return Me.disposedValue
        End Get
    End Property

    Public ReadOnly Property Running() As Boolean
        Get
            ' Any state without the Stopped or Aborted bit counts as running, including Unstarted
            ' and AbortRequested. For AbortRequested (128), 128 And (16 Or 256) is 0, which gives
            ' True.
            If Not thdProc Is Nothing AndAlso (thdProc.ThreadState And (ThreadState.Stopped Or ThreadState.Aborted)) = 0 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public Sub New(ByVal parentProvider As IServiceProvider)
        services = New ServiceContainer(parentProvider)

        Me.disposedValue = False
        Me.thdProc = Nothing
    End Sub

    Protected Overridable Sub Run()
    End Sub

End Class
End Namespace

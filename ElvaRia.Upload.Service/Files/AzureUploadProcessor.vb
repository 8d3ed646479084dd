' Runs one Azure upload on a background thread and reports its outcome through the three procedure
' events. Start stops any earlier run, then PutFileToAzure installs an AzureUploadDisplayer in
' this instance's service container and runs AzureDataUploader. It passes the checksum, path and
' location properties, which must be set before Start. Uploader events are re-raised as this
' object's own. On finish, the sync info is saved through a FileSyncManager service before
' ProcedureFinished is raised. Any failure becomes ProcedureAborted carrying the exception.
Imports System
Imports System.Threading
Imports System.ComponentModel
Imports System.ComponentModel.Design

Imports FenviNor
Imports ElvaRia.Upload.Components.Net
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller
Imports ElvaRia.Upload.Components.Controller.Database

Namespace Files
    Friend Class AzureUploadProcessor
        Implements IDisposable, IServiceProvider, IProcedureController

#Region " Dispose Pattern Implementation "
        ''' <summary>
        ''' Set once the container has been released, so that a second Dispose does nothing.
        ''' </summary>
        Private disposed As Boolean = False
        Private services As ServiceContainer = Nothing

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Only the service container is released, and errors from it are swallowed so that Dispose
        ''' does not throw. A running worker thread is left alone.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not disposed Then
                Try
                    ' Dispose managed code here.
                    If Not (services Is Nothing) Then
                        services.Dispose()
                    End If
                Catch ex As Exception
                    ' Ignore any errors.
                End Try
                disposed = True
            End If
        End Sub

        ''' <summary>
        ''' ServiceContainer answers from its own registrations first and then asks the parent
        ''' provider given to the constructor.
        ''' </summary>
        Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
            If services Is Nothing Then Return Nothing
            Return services.GetService(serviceType)
        End Function
#End Region

#Region "IProcedureController Interface Implementation"
        Public Event ProcedureStarted(ByVal sender As Object, ByVal e As System.EventArgs) Implements IProcedureController.ProcedureStarted
        Public Event ProcedureAborted(ByVal sender As Object, ByVal e As System.EventArgs) Implements IProcedureController.ProcedureAborted
        Public Event ProcedureFinished(ByVal sender As Object, ByVal e As System.EventArgs) Implements IProcedureController.ProcedureFinished

        ''' <summary>
        ''' Worker thread of the most recent Start; each Start replaces it.
        ''' </summary>
        Private proc As Thread

        ''' <summary>
        ''' The parameter is ignored, because the work reads its inputs from the properties. Stop
        ''' runs first so the previous worker is aborted and waited for before a new thread takes
        ''' its place.
        ''' </summary>
        Public Sub Start(ByVal parameter As Object) Implements ElvaRia.Upload.Components.Controller.IProcedureController.Start
            [Stop]()

            proc = New Thread(AddressOf PutFileToAzure)
            proc.Start()
        End Sub

        Public Sub [Stop]() Implements ElvaRia.Upload.Components.Controller.IProcedureController.Stop
            ' Returns early when there is no thread or it is unstarted, stopped or aborted.
            ' Otherwise it aborts the thread and waits at most 30 seconds (30 * 1000 ms) for it to
            ' end.
            If proc Is Nothing OrElse (proc.ThreadState And (Threading.ThreadState.Unstarted Or Threading.ThreadState.Stopped Or Threading.ThreadState.Aborted)) <> 0 Then Return
            proc.Abort()
            proc.Join(30 * 1000)
        End Sub

        ''' <summary>
        ''' Unlike Stop, this requests the abort and returns without waiting.
        ''' </summary>
        Public Sub Abort() Implements ElvaRia.Upload.Components.Controller.IProcedureController.Abort
            If proc Is Nothing OrElse (proc.ThreadState And (Threading.ThreadState.Unstarted Or Threading.ThreadState.Stopped Or Threading.ThreadState.Aborted)) <> 0 Then Return
            proc.Abort()
        End Sub
#End Region

#Region " Properties "
        Public Property SourceFilePath() As String

        Public Property FileChecksum() As String

        Public Property DataLocation() As DataLocations

        Public Property FileId() As Integer

        Public Property RecordId() As Integer

        ''' <summary>
        ''' ThreadState is a flag set, so states such as Running, WaitSleepJoin or AbortRequested
        ''' give True. Any of the three tested flags gives False.
        ''' </summary>
        Public ReadOnly Property Running() As Boolean
            Get
                If proc Is Nothing Then Return False
                If (CInt(proc.ThreadState) And CInt(Threading.ThreadState.Unstarted Or Threading.ThreadState.Stopped Or Threading.ThreadState.Aborted)) > 0 Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

#End Region


        ''' <summary>
        ''' Private, so instances can only come through the public constructor, which always creates
        ''' the container.
        ''' </summary>
        Private Sub New()
            ' not to be implemented
        End Sub

        Public Sub New(ByVal parentProvider As IServiceProvider)
            MyClass.New()

            ' A parent is given so that lookups this container cannot answer, such as
            ' FileSyncManager, fall through to the caller's provider.
            services = New ServiceContainer(parentProvider)
        End Sub

        ''' <summary>
        ''' Runs on the caller's thread and leaves proc unchanged, so Stop, Abort and Running do not
        ''' see this run.
        ''' </summary>
        Public Sub StartWithoutThread()
            PutFileToAzure()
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

        Private Sub PutFileToAzure()
            Try
                ' The displayer keeps a back reference to read FileId when broadcasting. Any
                ' earlier displayer is removed first because AddService throws when the type is
                ' already registered, as it would be on a second run.
                Dim displayer As New AzureUploadDisplayer With {.AzureUploader = Me}
                services.RemoveService(GetType(IProgressDisplayer))
                services.AddService(GetType(IProgressDisplayer), displayer)

                ' The uploader receives this object as its service provider, which is how it finds
                ' the displayer and the parent's services.
                Using uploader As New AzureDataUploader(Me)
                    AddHandler uploader.ProcedureStarted, AddressOf uploader_ProcedureStarted
                    AddHandler uploader.ProcedureAborted, AddressOf uploader_ProcedureAborted
                    AddHandler uploader.ProcedureFinished, AddressOf uploader_ProcedureFinished
                    uploader.Run(FileChecksum, SourceFilePath, DataLocation)
                End Using
            Catch ex As Exception
                ' This also catches a ThreadAbortException from Stop or Abort, so an abort raises
                ' ProcedureAborted before the runtime rethrows it.
                Dim args As New FenviNor.CvEventArgs With {.Exception = ex}
                OnProcedureAborted(args)
            End Try
        End Sub

        Private Sub uploader_ProcedureStarted(ByVal sender As Object, ByVal e As EventArgs)
            OnProcedureStarted(e)
        End Sub

        Private Sub uploader_ProcedureAborted(ByVal sender As Object, ByVal e As EventArgs)
            OnProcedureAborted(e)
        End Sub

        ''' <summary>
        ''' The sync info is saved before ProcedureFinished, so listeners see the saved state. If
        ''' saving fails, the error is logged and ProcedureAborted is raised instead of
        ''' ProcedureFinished.
        ''' </summary>
        Private Sub uploader_ProcedureFinished(ByVal sender As Object, ByVal e As EventArgs)
            Try
                UpdateFileOnlineStatus()
                OnProcedureFinished(e)
            Catch x As Threading.ThreadAbortException
                Throw
            Catch x As Exception
                FenviNor.Log.LoggerManager(Of ElvaRia.Upload.Components.CvLogger).RecordMessage(x, Nothing, "{60F85CA6-E841-4446-8214-72F483BA74F9}")
                OnProcedureAborted(New FenviNor.CvEventArgs With {.Exception = x})
            End Try
        End Sub

        ''' <summary>
        ''' The result is used without a null check. If no FileSyncManager is registered, the
        ''' resulting exception takes the abort path in uploader_ProcedureFinished.
        ''' </summary>
        Private Sub UpdateFileOnlineStatus()
            Dim fsm = Me.GetService(Of FileSyncManager)()
            fsm.SaveDataSyncInfoToXml(FileChecksum, DataLocation)
        End Sub

    End Class
End Namespace

' Uploads a non-video file to a named cloud container on a background thread, using the same
' Start, Stop, Abort and event pattern as AzureUploadProcessor. The constructor fills a service
' container with a home-user object, the current proxy and an admin object using that proxy, so
' the uploader can resolve them through this instance. UploadFileToCloud installs a
' FileUploadDisplayer and runs AzureNonVideoDataUploader with the identifier, path and container
' properties, re-raising its events. Any exception becomes ProcedureAborted. Finishing triggers no
' extra save step.
Imports System
Imports System.Net
Imports System.Threading
Imports System.ComponentModel
Imports System.ComponentModel.Design

Imports FenviNor
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Net
Imports ElvaRia.Upload.Components.Controller

Namespace Files
    Public Class FileUploadProcessor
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
        ''' Only the service container is released, and errors are swallowed so that Dispose does
        ''' not throw. A running worker thread is not stopped.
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
        Private _proc As Thread = Nothing

        ''' <summary>
        ''' The parameter is ignored, because inputs come from the properties. Stop runs first so
        ''' the previous worker is aborted and waited for before a new one starts.
        ''' </summary>
        Public Sub Start(ByVal parameter As Object) Implements ElvaRia.Upload.Components.Controller.IProcedureController.Start
            [Stop]()

            _proc = New Thread(AddressOf UploadFileToCloud)
            _proc.Start()
        End Sub

        Public Sub [Stop]() Implements ElvaRia.Upload.Components.Controller.IProcedureController.Stop
            ' Returns early when there is no thread or it is unstarted, stopped or aborted.
            ' Otherwise it aborts the thread and waits up to 30 seconds for it to end.
            If _proc Is Nothing OrElse (_proc.ThreadState And (Threading.ThreadState.Unstarted Or Threading.ThreadState.Stopped Or Threading.ThreadState.Aborted)) <> 0 Then Return
            _proc.Abort()
            _proc.Join(30 * 1000)
        End Sub

        Public Sub Abort() Implements ElvaRia.Upload.Components.Controller.IProcedureController.Abort
            ' Requests the abort and returns without waiting, unlike Stop.
            If _proc Is Nothing OrElse (_proc.ThreadState And (Threading.ThreadState.Unstarted Or Threading.ThreadState.Stopped Or Threading.ThreadState.Aborted)) <> 0 Then Return
            _proc.Abort()
        End Sub
#End Region

#Region " Properties "
        Public Property SourceFilePath() As String

        Public Property FileIdentifier() As String

        Public Property TargetContainer() As String


        Public ReadOnly Property Running() As Boolean
            Get
                If _proc Is Nothing Then Return False
                ' ThreadState is a flag set, so Running, WaitSleepJoin or AbortRequested give
                ' True. Any of the three tested flags gives False.
                If (CInt(_proc.ThreadState) And CInt(Threading.ThreadState.Unstarted Or Threading.ThreadState.Stopped Or Threading.ThreadState.Aborted)) > 0 Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

#End Region

        ''' <summary>
        ''' The same instances registered in the container, kept so the admin object can be built
        ''' with the same proxy.
        ''' </summary>
        Private _homeUser As CvHomeUser = Nothing
        Private _svcHome As CvHomeAdmin = Nothing
        Private _proxy As IWebProxy = Nothing

        ''' <summary>
        ''' Private, so every instance is built through the constructor that creates and fills the
        ''' container.
        ''' </summary>
        Private Sub New()
            'not to be implemented
        End Sub

        Public Sub New(ByVal parentProvider As IServiceProvider)
            MyClass.New()

            services = New System.ComponentModel.Design.ServiceContainer(parentProvider)

            _homeUser = New CvHomeUser()
            services.AddService(GetType(CvHomeUser), _homeUser)

            _proxy = CommonUtility.GetCurrentProxySettings()
            services.AddService(GetType(System.Net.IWebProxy), _proxy)

            ' The admin object is given the same proxy that was registered, so both reach the
            ' network through one proxy.
            _svcHome = New CvHomeAdmin With {.Proxy = _proxy}
            services.AddService(GetType(CvHomeAdmin), _svcHome)
        End Sub

        ''' <summary>
        ''' Runs on the caller's thread and does not set _proc, so Stop, Abort and Running ignore
        ''' this run.
        ''' </summary>
        Public Sub StartWithoutThread()
            UploadFileToCloud()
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

        Private Sub UploadFileToCloud()
            Try
                Dim displayer As New FileUploadDisplayer
                ' Any earlier displayer is removed first because AddService throws for a type
                ' already registered, as on a second run.
                services.RemoveService(GetType(IProgressDisplayer))
                services.AddService(GetType(IProgressDisplayer), displayer)

                ' This instance serves as the uploader's provider, exposing the displayer, proxy,
                ' home-user and admin services.
                Using uploader As New AzureNonVideoDataUploader(Me)
                    AddHandler uploader.ProcedureStarted, AddressOf uploader_ProcedureStarted
                    AddHandler uploader.ProcedureAborted, AddressOf uploader_ProcedureAborted
                    AddHandler uploader.ProcedureFinished, AddressOf uploader_ProcedureFinished
                    uploader.Run(FileIdentifier, SourceFilePath, TargetContainer)
                End Using
            Catch ex As Exception
                ' This also catches a ThreadAbortException from Stop or Abort, raising
                ' ProcedureAborted before the runtime rethrows the abort.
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

        Private Sub uploader_ProcedureFinished(ByVal sender As Object, ByVal e As EventArgs)
            OnProcedureFinished(e)
        End Sub

    End Class
End Namespace

' Runs a procedure on its own background thread and reports on it through three events. Start
' takes an optional service provider, stops any thread still running, then launches Run on a fresh
' thread. The base Run raises ProcedureStarted and then ProcedureFinished, and turns any exception
' into ProcedureAborted, so these events fire on the worker thread. Stop and Abort both abort the
' thread, and Stop also waits up to six seconds for it to end. The services container set by Start
' is what GetDisplayer searches.
Imports System.ServiceModel
Imports ElvaRia.Upload.Components.Controller
Imports FenviNor
Imports FenviNor.Log

Class ProcedureControllerBase
    Inherits System.ComponentModel.Component
    Implements IProcedureController

#Region " Component Designer generated code "

    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (Not container Is Nothing) Then
            container.Add(Me)
        End If

    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            ' Aborts the worker even when disposing is False, and without joining it, so disposal
            ' does not wait for the procedure to end.
            Abort()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    ''' <summary>
    ''' Milliseconds Stop waits for the aborted thread to end; when that time passes, the thread may
    ''' still be running after Stop returns.
    ''' </summary>
    Private Const STOP_WAIT_TIMEOUT As Integer = 6000

    Public Event ProcedureStarted As EventHandler Implements IProcedureController.ProcedureStarted
    Public Event ProcedureAborted As EventHandler Implements IProcedureController.ProcedureAborted
    Public Event ProcedureFinished As EventHandler Implements IProcedureController.ProcedureFinished

    ''' <summary>
    ''' Start sets this only when its argument is an IServiceProvider, which becomes the parent of a
    ''' new container; otherwise the container from an earlier Start stays in place.
    ''' </summary>
    Protected services As System.ComponentModel.Design.ServiceContainer

    Public Sub Start(ByVal parameter As Object) Implements IProcedureController.Start
        If (TypeOf parameter Is IServiceProvider) Then services = New System.ComponentModel.Design.ServiceContainer(DirectCast(parameter, IServiceProvider))

        ' The previous thread is aborted and joined, up to STOP_WAIT_TIMEOUT, before the field is
        ' replaced, so the field holds only the newest worker.
        If Running Then [Stop]()
        hdlThdProc = New Threading.Thread(AddressOf Run)
        hdlThdProc.Start()
    End Sub

    Public Sub Abort() Implements IProcedureController.Abort
        [Stop](False)
    End Sub
    Public Sub [Stop]() Implements IProcedureController.Stop
        [Stop](True)
    End Sub

    Private hdlThdProc As System.Threading.Thread

    Protected Overridable Sub OnProcedureStarted(ByVal e As EventArgs)
        RaiseEvent ProcedureStarted(Me, e)
    End Sub

    Protected Overridable Sub OnProcedureAborted(ByVal e As EventArgs)
        RaiseEvent ProcedureAborted(Me, e)
    End Sub

    Protected Overridable Sub OnProcedureFinished(ByVal e As EventArgs)
        RaiseEvent ProcedureFinished(Me, e)
    End Sub

    Private Sub [Stop](ByVal wait As Boolean)
        Try
            If Running Then
                hdlThdProc.Abort()
                ' A join with a timeout returns within six seconds whether or not the thread has
                ' ended.
                If wait Then hdlThdProc.Join(STOP_WAIT_TIMEOUT)
            End If
        Catch ex As Exception
            ' Any failure while aborting or joining is logged and swallowed, so Stop and Abort do
            ' not throw.
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{9A6413CB-57BC-40A6-BFB6-66503DB5876F}")
        End Try
    End Sub

    Public ReadOnly Property Running() As Boolean
        Get
            ' The thread counts as running while it exists and its state has neither the Stopped
            ' nor the Aborted flag, so a thread in AbortRequested still counts.
            If Not (hdlThdProc Is Nothing) AndAlso _
                (hdlThdProc.ThreadState And (System.Threading.ThreadState.Stopped Or System.Threading.ThreadState.Aborted)) = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Sub WaitForFinished()
        ' Joins with no timeout, so this blocks until Run returns or the thread is aborted.
        If Running Then hdlThdProc.Join()
    End Sub

    Protected Overridable Sub Run()
        Try
            OnProcedureStarted(System.EventArgs.Empty)
            OnProcedureFinished(EventArgs.Empty)
        Catch ex As Exception
            ' An exception thrown by a handler of ProcedureStarted or ProcedureFinished is
            ' reported as ProcedureAborted, with the exception carried in CvEventArgs.
            OnProcedureAborted(New CvEventArgs With {.Exception = ex})
        End Try
    End Sub

    Protected Overridable Function GetDisplayer(Of T)() As T
        Dim displayer As IProgressDisplayer = Nothing
        If services IsNot Nothing Then
            ' Looks up a service registered under T, casts it to T and then to IProgressDisplayer,
            ' and returns it as T; with no services, or when no service is found, the result is
            ' Nothing.
            displayer = CType(CType(services.GetService(GetType(T)), T), IProgressDisplayer)
        End If
        Return CType(CObj(displayer), T)
    End Function

End Class

Imports System.IO
Imports System.IO.Pipes
Imports System.Net
Imports System.Runtime.Serialization
Imports System.Threading
Imports System.Web.Services.Protocols
Imports ElvaRia.Upload.Components.Controller.Database

' The types below are the ones the capture-and-convert worker (CaptureAndConvertUtility) calls; nothing else uses them.

Namespace ElvaRia.Upload.Components.Conversion

    ''' <summary>
    ''' A conversion that runs on its own thread. SignalHandle is set on every progress step, so a
    ''' watchdog registered on it (RegisteredWaitHandle) can tell progress from a stall.
    ''' </summary>
    Public MustInherit Class CvConverter
        Implements Controller.IProcedureController

        Protected blDisposed As Boolean
        Protected blStopping As Boolean
        Private ReadOnly hdlSignal As New AutoResetEvent(False)

        Public Event ProcedureStarted As EventHandler Implements Controller.IProcedureController.ProcedureStarted
        Public Event ProcedureAborted As EventHandler Implements Controller.IProcedureController.ProcedureAborted
        Public Event ProcedureFinished As EventHandler Implements Controller.IProcedureController.ProcedureFinished

        Public Property SourceFilePath As String = String.Empty
        Public Property DestinationFilePath As String = String.Empty
        Public Property RegisteredWaitHandle As RegisteredWaitHandle

        Public ReadOnly Property SignalHandle As EventWaitHandle
            Get
                Return hdlSignal
            End Get
        End Property

        ''' <summary>
        ''' A converter without a pre-processing step is converting as soon as it runs.
        ''' </summary>
        Public Overridable ReadOnly Property IsPreProcessCompleted As Boolean
            Get
                Return True
            End Get
        End Property

        Public MustOverride Sub Start(ByVal parameter As Object) Implements Controller.IProcedureController.Start
        Public MustOverride Sub [Stop]() Implements Controller.IProcedureController.Stop
        Public MustOverride Sub Abort() Implements Controller.IProcedureController.Abort
        Public MustOverride Sub WaitForFinish()

        ''' <summary>
        ''' Ends the watchdog registered on SignalHandle, so its owner need not unregister it.
        ''' </summary>
        Public Sub CloseHandles()
            Dim handle = RegisteredWaitHandle
            RegisteredWaitHandle = Nothing
            If handle IsNot Nothing Then handle.Unregister(Nothing)
        End Sub

        Protected Overridable Sub OnProcedureStarted(ByVal e As EventArgs)
            RaiseEvent ProcedureStarted(Me, e)
        End Sub

        Protected Overridable Sub OnProcedureAborted(ByVal e As EventArgs)
            hdlSignal.Set()
            RaiseEvent ProcedureAborted(Me, e)
        End Sub

        Protected Overridable Sub OnProcedureFinished(ByVal e As EventArgs)
            hdlSignal.Set()
            RaiseEvent ProcedureFinished(Me, e)
        End Sub

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If blDisposed Then Return
            If disposing Then
                CloseHandles()
                hdlSignal.Close()
            End If
            blDisposed = True
        End Sub
    End Class

    Partial Public Class CvImageConverter
        ''' <summary>
        ''' Cover image of a record, at most the size covers are cached in (640 x 320, as
        ''' ClkCacheWriter writes them). The worker's "-cmd image -method ConvertToCoverImage"
        ''' calls it with source and destination only.
        ''' </summary>
        Public Function ConvertToCoverImage(ByVal sourceFilePath As String, ByVal destinationFilePath As String) As String
            Return Convert(sourceFilePath, destinationFilePath, 640, 320)
        End Function
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Util

    ''' <summary>
    ''' A conversion that made no progress within the allowed time.
    ''' </summary>
    <Serializable()>
    Public Class CvConversionTimeoutException
        Inherits Exception

        ''' <summary>
        ''' 30000 * 20 = 600000. TimeoutTime starts at this value in every instance.
        ''' </summary>
        Public Const DefaultTimeout As Long = 30000 * 20

        Public Property TimeoutTime As Long = DefaultTimeout

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.IPC

    Public Enum ConversionStaus As Integer
        PreProcessing = 0
        Converting = 1
    End Enum

    ''' <summary>
    ''' What a conversion worker tells the process that started it: progress and status, or in
    ''' Tag the exception that ended it, with the log file to look at.
    ''' </summary>
    <Serializable()>
    Public Class CvConversionMessage
        Public Property Progress As Double
        Public Property Status As ConversionStaus
        Public Property LogFilePath As String
        Public Property Tag As Object
    End Class

    ''' <summary>
    ''' Writes to the named pipe of the process that started this one. The path is the pipe's
    ''' name, optionally in the \\server\pipe\name form.
    ''' </summary>
    Public Class NamedPipeClient
        Implements IDisposable

        Private Const CONNECT_TIMEOUT As Integer = 10000
        Private ReadOnly pipe As NamedPipeClientStream
        Private pending As IAsyncResult

        Public Sub New(ByVal pipePath As String)
            Dim server = "."
            Dim name = pipePath
            If pipePath.StartsWith("\\") Then
                Dim parts = pipePath.Substring(2).Split(New Char() {"\"c}, 3)
                server = parts(0)
                name = parts(parts.Length - 1)
            End If
            pipe = New NamedPipeClientStream(server, name, PipeDirection.Out)
        End Sub

        ''' <summary>
        ''' Starts writing the stream's content from offset (relative to origin) to the pipe.
        ''' </summary>
        Public Sub BeginWrite(ByVal stream As Stream, ByVal offset As Long, ByVal origin As SeekOrigin)
            If Not pipe.IsConnected Then pipe.Connect(CONNECT_TIMEOUT)
            stream.Seek(offset, origin)
            Dim data(CInt(stream.Length - stream.Position) - 1) As Byte
            stream.Read(data, 0, data.Length)
            pending = pipe.BeginWrite(data, 0, data.Length, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Waits until the write started by BeginWrite is done.
        ''' </summary>
        Public Sub EndWrite()
            If pending Is Nothing Then Return
            pipe.EndWrite(pending)
            pipe.Flush()
            pending = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            pipe.Dispose()
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Net

    ''' <summary>
    ''' Upload progress (percent) or, in Tag, what ended the upload.
    ''' </summary>
    <Serializable()>
    Public Class CvUploadMessage
        Public Property Progress As Double
        Public Property Tag As Object
    End Class

    ''' <summary>
    ''' Sends one file with an HTTP request (PUT by default) to the address the Home service gives
    ''' out, on its own thread. MessageReceived reports Progress (percent); UploadFinished or
    ''' UploadAborted (with CvEventArgs carrying the exception) ends it.
    ''' </summary>
    Public Class Uploader
        Implements IDisposable

        Private Const BUFFER_SIZE As Integer = 64 * 1024
        Private worker As Thread
        Private stopping As Boolean

        Public Event MessageReceived As EventHandler
        Public Event UploadAborted As EventHandler
        Public Event UploadFinished As EventHandler

        Public ReadOnly Property Headers As New WebHeaderCollection()
        Public Property Proxy As IWebProxy
        Public Property UploadMethodName As String = "PUT"
        Public Property AllowWriteStreamBuffering As Boolean
        Public Property SendChunked As Boolean
        Public Property WebRequestKeepAlive As Boolean
        Public Property Progress As Integer?

        Public Sub StartUploadFile(ByVal filePath As String, ByVal url As String)
            stopping = False
            Progress = Nothing
            worker = New Thread(Sub() Upload(filePath, url)) With {.IsBackground = True}
            worker.Start()
        End Sub

        Public Sub StopUploadFile()
            stopping = True
        End Sub

        Public Sub WaitForUploadFinish()
            Dim running = worker
            If running IsNot Nothing AndAlso running IsNot Thread.CurrentThread Then running.Join()
        End Sub

        Private Sub Upload(ByVal filePath As String, ByVal url As String)
            Try
                Dim request = CType(WebRequest.Create(url), HttpWebRequest)
                request.Method = UploadMethodName
                request.Proxy = Proxy
                request.Headers.Add(Headers)
                request.AllowWriteStreamBuffering = AllowWriteStreamBuffering
                request.SendChunked = SendChunked
                request.KeepAlive = WebRequestKeepAlive
                Using source = FileUtil.GetReadOnlyFileStream(filePath)
                    request.ContentLength = source.Length
                    Using body = request.GetRequestStream()
                        Dim buffer(BUFFER_SIZE - 1) As Byte
                        Dim sent As Long = 0
                        Do
                            If stopping Then Throw New OperationCanceledException("The upload was stopped.")
                            Dim read = source.Read(buffer, 0, buffer.Length)
                            If read <= 0 Then Exit Do
                            body.Write(buffer, 0, read)
                            sent += read
                            Progress = CInt(If(source.Length = 0, 100, sent * 100 \ source.Length))
                            RaiseEvent MessageReceived(Me, EventArgs.Empty)
                        Loop
                    End Using
                End Using
                request.GetResponse().Close()
                RaiseEvent UploadFinished(Me, EventArgs.Empty)
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                RaiseEvent UploadAborted(Me, New FenviNor.CvEventArgs(Nothing, ex))
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            StopUploadFile()
        End Sub
    End Class

    Partial Public Class CvHomeAdmin

        Public Function SyncLybraryServerVideoUploadLocationV2InThread(ByVal userName As String, ByVal password As String, ByVal checksum As String, ByVal location As DataLocations, ByVal fileSize As Long) As au.com.elvaria.home.PutInfo
            Return InThread(Function() SyncLybraryServerVideoUploadLocationV2(userName, password, checksum, location, fileSize))
        End Function

        Public Sub SyncLybraryServerVideoUploadConfirmInThread(ByVal userName As String, ByVal password As String, ByVal checksum As String, ByVal location As DataLocations)
            InThread(Function() SyncLybraryServerVideoUploadConfirm(userName, password, checksum, location))
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.au.com.elvaria.home

    <Serializable()>
    Public Class Header
        Public Property Key As String
        Public Property Value As String
    End Class

    ''' <summary>
    ''' Where and how to put a file: the address and the HTTP headers the request must carry.
    ''' </summary>
    <Serializable()>
    Public Class PutInfo
        Public Property Url As String
        Public Property Headers As Header()
    End Class

    Partial Public Class HomeService

        <SoapDocumentMethod("http://home.elvaria.com.au/SyncLybraryServerVideoUploadLocationV2")>
        Public Function SyncLybraryServerVideoUploadLocationV2(ByVal userName As String, ByVal password As String, ByVal checksum As String, ByVal location As Integer, ByVal fileSize As Long) As PutInfo
            Return CType(Invoke("SyncLybraryServerVideoUploadLocationV2", New Object() {userName, password, checksum, location, fileSize})(0), PutInfo)
        End Function

        <SoapDocumentMethod("http://home.elvaria.com.au/SyncLybraryServerVideoUploadConfirm")>
        Public Function SyncLybraryServerVideoUploadConfirm(ByVal userName As String, ByVal password As String, ByVal checksum As String, ByVal location As Integer) As Boolean
            Return CBool(Invoke("SyncLybraryServerVideoUploadConfirm", New Object() {userName, password, checksum, location})(0))
        End Function
    End Class

End Namespace

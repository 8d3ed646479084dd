' Downloads one HTTP resource to a local file on a background thread, resuming from the length of
' an existing local file with a Range request where it can. StartDownload stops any running worker
' and starts StartDownloadProcessAsync, which prepares the file, builds the request, begins the
' asynchronous response and then blocks on hdlDownloadDone. ReadGetResponseCallback receives the
' response and starts a chain of ReadGetResponseDataCallBack reads; each read appends to the file
' and advances lngDownloadedContentLength until a zero-byte read or an error sets hdlDownloadDone.
' A thread-pool wait aborts the request if no response arrives within five minutes, and the flag
' blStopping tells every cleanup path whether to end pending asynchronous calls. Separate HEAD
' requests serve GetConnectionStatus, GetContentHeader and the cached content length.
Option Explicit On

Imports System.Net
Imports System.Security.Principal
Imports System.IO

''' <summary>Downloader</summary>
''' <remarks>
''' Do NOT download file directly to the network location.
''' </remarks>
Public Class Downloader
  Implements IDisposable

  ''' <summary>
  ''' Bundles the objects of one download so they can travel as the async state through
  ''' BeginGetResponse and BeginRead. The worker's Finally releases all of them with one Dispose
  ''' call.
  ''' </summary>
  Private Class RequestState
    Implements IDisposable

    '/ Data buffer
    Friend Const DataBufferSize = 131072    '/ 128 KB
    ''' <summary>
    ''' Holds the count returned by the latest EndRead; zero marks the end of the response stream in
    ''' the data callback.
    ''' </summary>
    Private intByteRead As Integer = 0 '/ Number of the byte read
    ''' <summary>
    ''' The bounds 0 To DataBufferSize give DataBufferSize + 1 elements (131073). Reads only ever
    ''' ask for DataBufferSize bytes starting at index 0, so the last element is never filled.
    ''' </summary>
    Private hdlArrDataBuffer(0 To DataBufferSize) As Byte

    '/ Request
    Private hdlRequest As HttpWebRequest = Nothing

    '/ Response
    Private hdlResponse As HttpWebResponse = Nothing
    Private hdlResStream As Stream = Nothing

    '/ Output stream
    Private hdlDesStream As Stream = Nothing

    '/ Registered wait handle
    Private hdlRegisteredWait As Threading.RegisteredWaitHandle = Nothing

    Friend Property ByteRead() As Integer
      Get
        Return intByteRead
      End Get
      Set(ByVal Value As Integer)
        intByteRead = Value
      End Set
    End Property

    Friend Property DataBuffer() As Byte()
      Get
        Return hdlArrDataBuffer
      End Get
      Set(ByVal lArrValue() As Byte)
        hdlArrDataBuffer = lArrValue
      End Set
    End Property

    Friend Property Request() As HttpWebRequest
      Get
        Return hdlRequest
      End Get
      Set(ByVal hdlValue As HttpWebRequest)
        hdlRequest = hdlValue
      End Set
    End Property

    Friend Property Response() As HttpWebResponse
      Get
        Return hdlResponse
      End Get
      Set(ByVal hdlValue As HttpWebResponse)
        hdlResponse = hdlValue
      End Set
    End Property

    Friend Property ResponseStream() As Stream
      Get
        Return hdlResStream
      End Get
      Set(ByVal hdlValue As Stream)
        hdlResStream = hdlValue
      End Set
    End Property

    Friend Property DestinationStream() As Stream
      Get
        Return hdlDesStream
      End Get
      Set(ByVal hdlValue As Stream)
        hdlDesStream = hdlValue
      End Set
    End Property

    ''' <summary>
    ''' Keeps the registration returned by RegisterWaitForSingleObject, so that both the timeout
    ''' callback and Dispose can unregister it.
    ''' </summary>
    Friend Property RegisteredWaitHandle() As Threading.RegisteredWaitHandle
      Get
        Return hdlRegisteredWait
      End Get
      Set(ByVal hdlValue As Threading.RegisteredWaitHandle)
        hdlRegisteredWait = hdlValue
      End Set
    End Property

    Friend Sub New()
    End Sub

    ''' <summary>
    ''' Aborts the request before closing the response and the streams, which cancels any pending
    ''' asynchronous operation first. Every field is set to Nothing, so a repeated call finds
    ''' nothing left to release and does nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
      hdlArrDataBuffer = Nothing

      If hdlRequest IsNot Nothing Then
        hdlRequest.Abort()
      End If
      hdlRequest = Nothing

      If hdlResponse IsNot Nothing Then
        hdlResponse.Close()
      End If
      hdlResponse = Nothing

      If hdlResStream IsNot Nothing Then
        hdlResStream.Close()
      End If
      hdlResStream = Nothing

      If hdlDesStream IsNot Nothing Then
        hdlDesStream.Close()
      End If
      hdlDesStream = Nothing

      If hdlRegisteredWait IsNot Nothing Then
        ' Passing Nothing means no wait handle is signalled when the unregistration completes.
        hdlRegisteredWait.Unregister(Nothing)
      End If
      hdlRegisteredWait = Nothing
    End Sub
  End Class

  ''' <summary>
  ''' Carried in the event arguments when a callback receives no usable state. IsTimeout and
  ''' TimeoutTime are plain values for whoever raises or handles it.
  ''' </summary>
  Public Class DownloadException
    Inherits Exception

    Private blIsTimeout As Boolean = False
    Private intTimeout As Integer = 0

    Public Property IsTimeout() As Boolean
      Get
        Return blIsTimeout
      End Get
      Set(ByVal Value As Boolean)
        blIsTimeout = Value
      End Set
    End Property

    Public Property TimeoutTime() As Integer
      Get
        Return intTimeout
      End Get
      Set(ByVal Value As Integer)
        intTimeout = Value
      End Set
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal msg As String)
      MyBase.New(msg)
    End Sub
  End Class

  ''' <summary>
  ''' blStopping is set by StopDownload, by Dispose and by every error path. It is read before the
  ''' request is started and in the Finally blocks of the worker and callbacks, where it decides
  ''' whether pending asynchronous calls are ended.
  ''' </summary>
  Private blDisposed As Boolean
  Private blStopping As Boolean
  Private blDefaultCredentialEnabled As Boolean
  Private blAlwaysDeleteDownloadedContent As Boolean
  Private blWebReqKeptAlive As Boolean

  ''' <summary>
  ''' Holds the bytes already on disk. FileSaveAs sets it from the file length, each read adds to
  ''' it, and it drops to 0 when the server ignores the requested range.
  ''' </summary>
  Private lngDownloadedContentLength As Long = 0
  ''' <summary>
  ''' A value of -1 means the length is unknown or not yet queried; ContentLength fills it on demand
  ''' with a HEAD request.
  ''' </summary>
  Private lngTotalContentLength As Long

  Private strUrl As String
  Private strSavedFileName As String

  Private hdlProxy As IWebProxy
  Private hdlThdProc As Threading.Thread
  ''' <summary>
  ''' Manual-reset event the worker waits on after starting the request. Only the callbacks set it,
  ''' once no further read is pending.
  ''' </summary>
  Private hdlDownloadDone As Threading.ManualResetEvent

  ''' <summary>
  ''' Authentication types of the current Windows identity for which its default credentials are
  ''' sent with requests; IsDefaultCredentialEnabled compares against them without regard to case.
  ''' </summary>
  Private lstAcceptDefaultAuthenticationTypes() As String = {"NTLM", "Digest", "Kerberos", "Negotiate"}

  ''' <summary>
  ''' The disposing argument is not consulted. StopDownload runs first, so the worker has ended
  ''' before the event it waits on is closed. blDisposed makes every later call do nothing.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not blDisposed Then
      blStopping = True
      StopDownload()

      If hdlDownloadDone IsNot Nothing Then
        hdlDownloadDone.Close()
      End If

      strUrl = Nothing
      strSavedFileName = Nothing
      hdlProxy = Nothing
      hdlThdProc = Nothing
      hdlDownloadDone = Nothing
      blDisposed = True
    End If
  End Sub

  Public Event DownloadFinish As EventHandler
  Public Event DownloadAborted As EventHandler

#Region "Downloader properties"
  Public Property Proxy() As IWebProxy
    Get
      Return hdlProxy
    End Get
    Set(ByVal hdlValue As IWebProxy)
      hdlProxy = hdlValue
    End Set
  End Property
  ''' <summary>URL of the file to be downloaded.</summary>
  Public Property DownloadUrl() As String
    Get
      Return strUrl
    End Get
    Set(ByVal strValue As String)
      strUrl = strValue
      ' Resetting to -1 makes the next read of ContentLength issue a fresh HEAD request for the
      ' new URL instead of returning the length of the old one.
      lngTotalContentLength = -1
    End Set
  End Property
  ''' <summary>Path of the file in the client.</summary>
  Public Property FileSaveAs() As String
    Get
      Return strSavedFileName
    End Get
    Set(ByVal strValue As String)
      Dim fiFile As FileInfo = Nothing

      ' FileInfo turns a relative path into a full path. The length of an existing file becomes
      ' the resume offset: a 40000-byte file makes the next download ask for the bytes from offset
      ' 40000 onward.
      fiFile = New FileInfo(strValue)
      If File.Exists(fiFile.FullName) Then
        '/ Downloading started
        lngDownloadedContentLength = fiFile.Length
      Else
        '/ New downloading
        lngDownloadedContentLength = 0
      End If

      strSavedFileName = fiFile.FullName
    End Set
  End Property

  ''' <summary>Whether always delete the partial(or full) file if it already exists.</summary>
  Public Property AlwaysDeleteDownloadedContent() As Boolean
    Get
      Return blAlwaysDeleteDownloadedContent
    End Get
    Set(ByVal blValue As Boolean)
      blAlwaysDeleteDownloadedContent = blValue
    End Set
  End Property
  ''' <summary>Connection type.</summary>
  Public Property HttpRequestKeepAlive() As Boolean
    Get
      Return blWebReqKeptAlive
    End Get
    Set(ByVal blValue As Boolean)
      blWebReqKeptAlive = blValue
    End Set
  End Property
  ''' <summary>Size of downloaded file.</summary>
  Public ReadOnly Property DownloadedContentLength() As Long
    Get
      Return lngDownloadedContentLength
    End Get
  End Property
  ''' <summary>Content length of the file to be downloaded.</summary>
  Public ReadOnly Property ContentLength() As Long
    Get
      ' An empty URL yields -1 without touching the network. A cached -1 triggers
      ' GetContentLength, and since a failed lookup also returns -1, every later read retries the
      ' HEAD request until one succeeds.
      If strUrl.Length = 0 Then
        lngTotalContentLength = -1
      ElseIf lngTotalContentLength = -1 Then
        lngTotalContentLength = GetContentLength()
      End If
      Return lngTotalContentLength
    End Get
  End Property

  ''' <summary>Thread state of download thread.</summary>
  Public ReadOnly Property DownloadProcess() As Threading.ThreadState
    Get
      ' Before the first StartDownload no thread object exists, so Unstarted is reported instead.
      If hdlThdProc Is Nothing Then
        Return Threading.ThreadState.Unstarted
      End If

      Return hdlThdProc.ThreadState()
    End Get
  End Property
#End Region

  ''' <summary>
  ''' Exceptions other than a thread abort are logged and not rethrown, so construction returns an
  ''' object even when a step here fails.
  ''' </summary>
  Public Sub New()
    Try
      blStopping = False
      blAlwaysDeleteDownloadedContent = False
      blDisposed = False
      blWebReqKeptAlive = True
      lngDownloadedContentLength = 0
      lngTotalContentLength = -1

      strUrl = String.Empty
      strSavedFileName = String.Empty

      hdlProxy = Nothing
      hdlThdProc = Nothing
      hdlDownloadDone = New Threading.ManualResetEvent(False)

      ' Computed once per instance; a change of Windows identity afterwards is not seen by
      ' GetHttpRequest.
      blDefaultCredentialEnabled = IsDefaultCredentialEnabled()
    Catch ex As Threading.ThreadAbortException
      Throw
    Catch ex As Exception
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while initializing downloader.", "{2F34813B-79D5-4c43-B1B6-4A8FA0127864}")
    End Try
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  ''' <summary>Get the status code returned by the connected server when request the content header.</summary>
  ''' <remarks>
  ''' Examples of returned status code:
  ''' 0 : unknown error
  ''' 200 : content header returned, and whatever you requested is OK - successful 
  ''' 404 : URL is wrong - network location not found
  ''' 500 : internal server error
  ''' </remarks>
  Public Function GetConnectionStatus() As HttpStatusCode
    ' 0 is not a defined HttpStatusCode value; it stands for the case where no status could be
    ' obtained.
    Dim rstCode As HttpStatusCode = 0

    Dim hdlReq As HttpWebRequest = Nothing
    Dim hdlWebRes As WebResponse = Nothing
    Dim hdlHttpRes As HttpWebResponse = Nothing

    Try
      ' GetHttpRequest applies proxy, credentials, keep-alive and HTTP/1.1, and rethrows on
      ' failure, which the general handler below turns into 0.
      hdlReq = GetHttpRequest(strUrl)

      '/ Change the request method to HEAD to get only the content header.
      hdlReq.Method = "HEAD"

      hdlWebRes = hdlReq.GetResponse()
      hdlHttpRes = CType(hdlWebRes, HttpWebResponse)

      rstCode = hdlHttpRes.StatusCode
      Return rstCode
    Catch ex As Threading.ThreadAbortException
      Throw
    Catch ex As WebException
      If ex.Response IsNot Nothing Then
        ' Assigning the error response here lets the Finally block close it.
        hdlHttpRes = CType(ex.Response, HttpWebResponse)
        rstCode = hdlHttpRes.StatusCode
      Else
        Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while trying to access the Network location.", "{84986E54-624D-4614-B01C-2CD3C07A6EAA}")
        rstCode = 0
      End If
      Return rstCode
    Catch ex As Exception
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while trying to get the content header.", "{316F410F-8A3E-41d3-B7BC-C057EFF4638A}")
      Return 0
    Finally
      ' Runs after the Return value has been computed. hdlWebRes and hdlHttpRes refer to the same
      ' response object after the cast on success.
      If hdlWebRes IsNot Nothing Then
        hdlWebRes.Close()
      End If
      If hdlHttpRes IsNot Nothing Then
        hdlHttpRes.Close()
      End If
      If hdlReq IsNot Nothing Then
        hdlReq.Abort()
      End If
    End Try
  End Function

  ''' <summary>Get the HTTP header of the file to be downloaded.</summary>
  Public Function GetContentHeader() As System.Net.WebHeaderCollection
    Dim hdlReq As HttpWebRequest = Nothing
    Dim hdlRes As HttpWebResponse = Nothing

    Try
      ' Built directly rather than through GetHttpRequest, so only the proxy is applied, with no
      ' credentials or keep-alive setting. Setting Proxy to Nothing means no proxy is used for
      ' this request.
      hdlReq = CType(WebRequest.Create(strUrl), HttpWebRequest)
      hdlReq.Proxy = hdlProxy

      '/ Change the request method to HEAD to get only the content header.
      hdlReq.Method = "HEAD"

      hdlRes = CType(hdlReq.GetResponse(), HttpWebResponse)

      ' The returned collection belongs to a response that the Finally block closes; any failure
      ' yields Nothing instead.
      Return hdlRes.Headers
    Catch ex As Threading.ThreadAbortException
      Throw
    Catch ex As WebException
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while trying to access the Network location.", "{F9D33EAB-2B6A-408e-B3C8-0A14BCD6CFE9}")
      Return Nothing
    Catch ex As Exception
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while trying to get the content header.", "{467BC68E-A58F-47a5-ADEB-6BFE507BED7A}")
      Return Nothing
    Finally
      If hdlRes IsNot Nothing Then
        hdlRes.Close()
      End If
      If hdlReq IsNot Nothing Then
        hdlReq.Abort()
      End If
    End Try
  End Function

  ''' <summary>
  ''' Reading ContentLength may issue a HEAD request. Only an exact match counts as done: 1000 of
  ''' 1000 returns True, while an unknown length (-1) or a local file longer than the remote one
  ''' falls through both branches and returns False.
  ''' </summary>
  Public Function HasDownloadCompleted() As Boolean
    Dim blIsDone As Boolean = False

    Try
      If lngDownloadedContentLength < ContentLength Then
        '/ Download is not finished.
        blIsDone = False
      ElseIf lngDownloadedContentLength = ContentLength Then
        '/ Download completed.
        blIsDone = True
      End If

      Return blIsDone
    Catch ex As Threading.ThreadAbortException
      Throw
    Catch ex As Exception
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while checking whether download finishes or not. File: " & strSavedFileName, "{B7B96C4E-4684-45bf-BDB0-8413E9F6CF3D}")
      Return False
    End Try
  End Function

  ''' <summary>Start download.</summary>
  ''' <remarks>
  ''' Based on Microsoft - "FileRequestResponseStateObject.vb" and "TimeoutWaitForResponse.vb".
  ''' </remarks>
  Public Sub StartDownload()
    Try
      ' Stopping first keeps at most one worker thread per instance. blStopping is cleared
      ' afterwards because StopDownload sets it to True.
      StopDownload()
      blStopping = False

      hdlThdProc = New Threading.Thread(AddressOf StartDownloadProcessAsync)
      ' A background thread does not keep the process alive when the application exits.
      hdlThdProc.IsBackground = True
      hdlThdProc.Start()
    Catch ex As Threading.ThreadAbortException
      Throw
    Catch ex As Exception
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while starting download. File: " & strSavedFileName, "{DF1EF528-5AAD-4595-A8EF-DF5555052901}")
    End Try
  End Sub
  ''' <summary>Start download.</summary>
  ''' <param name="lpDownloadUrl">URL of the file.</param>
  ''' <param name="lpSaveAsFileName">Save-as location of the file.</param>
  Public Sub StartDownload(ByVal lpDownloadUrl As String, ByVal lpSaveAsFileName As String)
    Try
      StopDownload()
      blStopping = False

      ' Both setters run before the thread starts: DownloadUrl clears the cached length, and
      ' FileSaveAs reads the existing file length that the worker uses as the resume offset.
      Me.DownloadUrl = lpDownloadUrl
      Me.FileSaveAs = lpSaveAsFileName

      hdlThdProc = New Threading.Thread(AddressOf StartDownloadProcessAsync)
      hdlThdProc.IsBackground = True
      hdlThdProc.Start()
    Catch ex As Threading.ThreadAbortException
      Throw
    Catch ex As Exception
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while starting download. File: " & strSavedFileName, "{935337A3-FC30-4b52-B2A0-1050F5E4CCB4}")
    End Try
  End Sub

  ''' <summary>Stop download.</summary>
  Public Sub StopDownload()
    Try
      ' Set before the abort so that callbacks still running on pool threads see the stop and end
      ' their pending calls.
      blStopping = True

      '/ Abort the worker thread
      If hdlThdProc IsNot Nothing Then
        Try
          ' Aborts only a thread that is not Unstarted, Stopped or Aborted. The abort surfaces in
          ' StartDownloadProcessAsync, whose Finally aborts the request and disposes the state,
          ' ending the callback chain. Join waits for that cleanup, except when called on the
          ' worker itself, where Join could never return. Any other exception from Abort or Join
          ' is ignored.
          If (hdlThdProc.ThreadState And (Threading.ThreadState.Unstarted Or Threading.ThreadState.Stopped Or Threading.ThreadState.Aborted)) = 0 Then
            hdlThdProc.Abort()
            If Threading.Thread.CurrentThread.GetHashCode <> hdlThdProc.GetHashCode Then
              hdlThdProc.Join()
            End If
          End If
        Catch ex As Threading.ThreadAbortException
          Throw
        Catch ex As Exception
        End Try
      End If
    Catch ex As Threading.ThreadAbortException
      Throw
    Catch ex As Exception
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while stopping download.", "{0E1245F1-2F48-4e2c-BD88-A42528BCFB12}")
    End Try
  End Sub

  ''' <summary>Wait for download.</summary>
  Public Sub WaitForDownloadFinish()
    Try
      ' Returns at once when no worker exists, when called on the worker thread, or when the
      ' worker has already stopped or been aborted.
      If hdlThdProc IsNot Nothing AndAlso Threading.Thread.CurrentThread.GetHashCode <> hdlThdProc.GetHashCode Then
        If (hdlThdProc.ThreadState And (Threading.ThreadState.Stopped Or Threading.ThreadState.Aborted)) = 0 Then
          hdlThdProc.Join()
        End If
      End If
    Catch ex As Threading.ThreadAbortException
      Throw
    Catch ex As Exception
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while waiting for download finish. File: " & strSavedFileName, "{55B92C19-4CB9-4aaa-8484-85056CB17FD8}")
    End Try
  End Sub

  ''' <summary>Wait for download.</summary>
  ''' <param name="lpTimeoutTime">Timeout in milliseconds.</param>
  Public Sub WaitForDownloadFinish(ByVal lpTimeoutTime As Integer)
    Try
      If hdlThdProc IsNot Nothing AndAlso Threading.Thread.CurrentThread.GetHashCode <> hdlThdProc.GetHashCode Then
        If (hdlThdProc.ThreadState And (Threading.ThreadState.Stopped Or Threading.ThreadState.Aborted)) = 0 Then
          ' The result of Join is discarded, so callers learn whether the download ended within
          ' the timeout only through DownloadProcess or the events.
          hdlThdProc.Join(lpTimeoutTime)
        End If
      End If
    Catch ex As Threading.ThreadAbortException
      Throw
    Catch ex As Exception
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while waiting for download finish. File: " & strSavedFileName, "{8C061B04-0D5C-4d44-B794-6FFBD7E559EC}")
    End Try
  End Sub

  ''' <summary>
  ''' Returns the Content-Length the server reports for a HEAD request; HttpWebResponse gives -1
  ''' when the header is absent, so -1 means both "unknown" and "lookup failed".
  ''' </summary>
  Private Function GetContentLength() As Long
    Dim hdlReq As HttpWebRequest = Nothing
    Dim hdlRes As HttpWebResponse = Nothing

    Try
      hdlReq = CType(WebRequest.Create(strUrl), HttpWebRequest)
      hdlReq.Proxy = hdlProxy

      '/ Change the request method to HEAD to get only the content header.
      hdlReq.Method = "HEAD"

      hdlRes = CType(hdlReq.GetResponse(), HttpWebResponse)

      Return hdlRes.ContentLength
    Catch ex As Threading.ThreadAbortException
      Throw
    Catch ex As WebException
      Dim stStatus As HttpStatusCode = 0

      If ex.Response IsNot Nothing Then
        stStatus = CType(ex.Response, HttpWebResponse).StatusCode
        ' hdlRes was never assigned on this path, so the error response is closed here rather than
        ' in Finally.
        ex.Response.Close()
        Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Cannot get content length. File: " & strSavedFileName & ", Status: " & stStatus.ToString(), "{5D1CBB78-D276-47a6-BAB9-3B04E9CACFDF}")
      Else
        Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while getting content length from the web. File: " & strSavedFileName, "{59C237FA-9562-4d30-BF35-A5048DEFA7D9}")
      End If

      Return -1
    Catch ex As Exception
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while getting content length from the web. File: " & strSavedFileName, "{9A651F6B-FD82-4fbc-970C-6EF634E2DEB3}")
      Return -1
    Finally
      If hdlRes IsNot Nothing Then
        hdlRes.Close()
      End If
      If hdlReq IsNot Nothing Then
        hdlReq.Abort()
      End If
    End Try
  End Function

  ''' <summary>Start download process asynchronously.</summary>
  Private Sub StartDownloadProcessAsync()
    ' 300000 ms is 5 × 60 × 1000; it limits only the wait for the response, not the reading of the
    ' body.
    Const TIMEOUT_TIME As Integer = 300000   '/ 5 minutes

    Dim hdlReq As HttpWebRequest = Nothing
    Dim objState As RequestState = Nothing
    Dim hdlAsyncRes As IAsyncResult = Nothing

    Dim evtArgs As CvEventArgs = Nothing

    Dim objNetEx As CvNetEx = Nothing

    Try
      '/ The object for passing the delegate parameter
      evtArgs = New CvEventArgs()

      ' Clears a Set left by a previous run; otherwise WaitOne below would return immediately.
      hdlDownloadDone.Reset()

      '/ Before start the downloading, check whether the url is given.
      If strUrl.Length = 0 Then
        '/ No valid url address provided - the downloading is failure.
        Throw New ArgumentException("No download url provided, or the download url is not available.")
      End If

      Try
        ' With AlwaysDeleteDownloadedContent every run starts from an empty file. Attributes are
        ' reset to Normal first so a read-only file can still be deleted.
        If blAlwaysDeleteDownloadedContent Then
          '/ Always delete the partial file have been downloaded
          If File.Exists(strSavedFileName) Then
            '/ Delete the corrupt file
            With New FileInfo(strSavedFileName)
              .Attributes = FileAttributes.Normal
              .Delete()
            End With
          End If
        Else
          ' ContentLength comes first because reading it fills lngTotalContentLength, which the
          ' next operand compares. A local file longer than the remote one (5000 bytes against
          ' 4000) cannot be a prefix of it and is deleted.
          If ContentLength <> -1 AndAlso lngDownloadedContentLength > lngTotalContentLength AndAlso File.Exists(strSavedFileName) Then
            '/ Delete the corrupt file
            With New FileInfo(strSavedFileName)
              .Attributes = FileAttributes.Normal
              .Delete()
            End With
          End If
        End If

        ' Running the setter again re-reads the file: after a deletion the offset becomes 0,
        ' otherwise it stays at the existing length.
        FileSaveAs = strSavedFileName  '/ For the check of file's existences
      Catch ex As Threading.ThreadAbortException
        ' These handlers mark the run as failed in blStopping and raise DownloadAborted; the check
        ' just before BeginGetResponse then ends the run without starting the request.
        blStopping = True
        evtArgs.Exception = ex
        RaiseEvent DownloadAborted(Me, evtArgs)
      Catch ex As Exception
        blStopping = True
        evtArgs.Exception = ex
        Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while initializing the save-as-file. File: " & strSavedFileName, "{A335EEAD-EAB8-4a2a-992B-8A45B0C3CA9C}")
        RaiseEvent DownloadAborted(Me, evtArgs)
      End Try

      Try
        objNetEx = New CvNetEx

        '/ Get the Length to be downloaded
        hdlReq = CType(WebRequest.Create(strUrl), HttpWebRequest)
        ' The download request is built with WebRequest.Create and only the proxy, not through
        ' GetHttpRequest, so the credential, keep-alive and protocol settings there do not apply
        ' to it.
        hdlReq.Proxy = hdlProxy
      Catch ex As Threading.ThreadAbortException
        blStopping = True
        evtArgs.Exception = ex
        RaiseEvent DownloadAborted(Me, evtArgs)
      Catch ex As Exception
        blStopping = True
        evtArgs.Exception = ex
        Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while initializing download request. File: " & strSavedFileName, "{B798E179-A905-4199-A79A-9814E903D55B}")
        RaiseEvent DownloadAborted(Me, evtArgs)
      End Try

      If blAlwaysDeleteDownloadedContent = False Then
        ' Examples: 40000 of 100000 bytes on disk sends a range starting at 40000; 100000 of
        ' 100000 raises DownloadFinish without opening the file; 40000 on disk with an unknown
        ' total (-1) still asks for a range; 0 bytes on disk sends no range and downloads
        ' everything.
        If lngDownloadedContentLength < lngTotalContentLength And _
           lngDownloadedContentLength > 0 Then
          '/ Resume to downloading
          hdlReq.AddRange(lngDownloadedContentLength)
        ElseIf lngDownloadedContentLength = lngTotalContentLength And _
               lngTotalContentLength > 0 Then
          '/ Already downloaded
          RaiseEvent DownloadFinish(Me, evtArgs)
          ' Leaving here still runs the Finally block, which aborts the unused request.
          Exit Sub
        ElseIf lngDownloadedContentLength > 0 And _
               lngTotalContentLength <= 0 Then
          '/ Resume to downloading
          hdlReq.AddRange(lngDownloadedContentLength)
        End If
      End If

      Try
        objState = New RequestState()
        ' Append opens or creates the file and positions at its end, so the resumed bytes follow
        ' the existing partial content. The stream belongs to objState and is closed by its
        ' Dispose.
        objState.DestinationStream = New FileStream(strSavedFileName, FileMode.Append, FileAccess.Write)
        objState.Request = hdlReq
      Catch ex As Threading.ThreadAbortException
        blStopping = True
        evtArgs.Exception = ex
        RaiseEvent DownloadAborted(Me, evtArgs)
      Catch ex As IO.IOException
        blStopping = True
        evtArgs.Exception = ex
        Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Cannot access the destination file while initializing download. File: " & strSavedFileName, "{6C4030EE-DE88-4fa3-AB3C-BEB57DBBD537}")
        RaiseEvent DownloadAborted(Me, evtArgs)
      Catch ex As Exception
        blStopping = True
        evtArgs.Exception = ex
        Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Cannot initialize download. File: " & strSavedFileName, "{9A1E2617-5C37-40ab-BAF3-9E7535283EE5}")
        RaiseEvent DownloadAborted(Me, evtArgs)
      End Try

      ' Any failed preparation step above, or a concurrent StopDownload, has set blStopping, so no
      ' network request is started.
      If blStopping Then Exit Sub

      '/ Get the response..., and read the data
      hdlAsyncRes = hdlReq.BeginGetResponse(AddressOf ReadGetResponseCallback, objState)

      ' BeginGetResponse returns at once and ReadGetResponseCallback runs later on a pool thread.
      ' The wait fires once, either when the response handle is signalled (isTimeout False,
      ' nothing done) or after the timeout, when the request is aborted.
      objState.RegisteredWaitHandle = Threading.ThreadPool.RegisterWaitForSingleObject(hdlAsyncRes.AsyncWaitHandle, AddressOf WaitForDownloadResponseCallbackOrTimeout, objState, TIMEOUT_TIME, True)

      ' Blocks the worker until a callback sets the event at end of stream or on error; an abort
      ' from StopDownload also interrupts this wait.
      hdlDownloadDone.WaitOne()

      Try
        ' The data callback has already closed this stream on success; Close may be called again
        ' on a FileStream.
        If objState.DestinationStream IsNot Nothing Then
          objState.DestinationStream.Close()
        End If
      Catch ex As Exception
        Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Cannot release downloaded file. File: " & strSavedFileName, "{E0F8F9F5-3FAA-4db5-99E1-EF2EABF5AC3D}")
      End Try

      ' Raised whenever the wait ends, including after a callback has already raised
      ' DownloadAborted, so handlers may receive both events for one run. Events are raised on the
      ' worker or pool threads, not the caller's thread.
      RaiseEvent DownloadFinish(Me, evtArgs)
    Catch ex As Threading.ThreadAbortException
      blStopping = True
      evtArgs.Exception = ex
      RaiseEvent DownloadAborted(Me, evtArgs)
    Catch ex As Exception
      blStopping = True
      evtArgs.Exception = ex
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while downloading file. File: " & strSavedFileName, "{6FD0F452-DEC9-41bf-8B0C-AA18D28BF6B1}")
      RaiseEvent DownloadAborted(Me, evtArgs)
    Finally
      ' When stopping, the pending response is ended so the request does not stay outstanding; an
      ' exception here, such as when BeginGetResponse never ran, is ignored.
      If blStopping Then
        If hdlReq IsNot Nothing Then
          Try
            hdlReq.EndGetResponse(hdlAsyncRes)
          Catch ex As Exception
            '/ Nothing
          End Try
        End If
      End If

      Try
        If hdlReq IsNot Nothing Then
          hdlReq.Abort()
        End If
      Catch ex As Exception
        '/ Nothing
      End Try

      Try
        If objState IsNot Nothing Then
          ' Closes the response and both streams and unregisters the timeout wait, whatever path
          ' led here.
          objState.Dispose()
        End If
      Catch ex As Exception
        '/ Nothing
      End Try

      If objNetEx IsNot Nothing Then
        objNetEx.Dispose()
      End If
    End Try
  End Sub

  ''' <summary>Callback for timeout.</summary>
  ''' <param name="lpState"></param>
  ''' <param name="isTimeout"></param>
  Private Sub WaitForDownloadResponseCallbackOrTimeout(ByVal lpState As Object, ByVal isTimeout As Boolean)
    Try
      '/ Abort the request after the request time out
      If isTimeout Then
        Dim objStatus As RequestState = Nothing
        If TypeOf lpState Is RequestState Then
          objStatus = CType(lpState, RequestState)
          If objStatus.Request IsNot Nothing Then
            objStatus.Request.Abort()
          End If

          If objStatus.RegisteredWaitHandle IsNot Nothing Then
            objStatus.RegisteredWaitHandle.Unregister(Nothing)
          End If
        End If
      End If
    Catch ex As Threading.ThreadAbortException
    Catch ex As Exception
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while handling download response callback or timeout", "{ADA77AED-95CB-4183-B14A-93BA248183B4}")
    End Try
  End Sub

  ''' <summary>Callback for download request.</summary>
  ''' <param name="lpAsyncResult"></param>
  ''' <remarks>
  ''' When the response started...
  ''' </remarks>
  Private Sub ReadGetResponseCallback(ByVal lpAsyncResult As IAsyncResult)
    ' False means no read chain was started, so the Finally block must set hdlDownloadDone itself
    ' or the worker would wait forever.
    Dim blStartRead As Boolean = True
    Dim objState As RequestState = Nothing
    Dim evtArgs As CvEventArgs = Nothing
    Dim asyncRes As IAsyncResult = Nothing

    Try
      '/ Get the status from the request - current download status
      If lpAsyncResult.AsyncState Is Nothing Then
        '/ Download initialization failure
        blStartRead = False
        evtArgs = New CvEventArgs
        evtArgs.Exception = New DownloadException("Error occurred while getting response from remote server. The state is empty. File: " & strSavedFileName)
        Log.LoggerManager(Of CvLogger).RecordMessage(evtArgs.Exception, Nothing, "{0146888D-8709-4992-AC06-5D5B4AA16D98}")
        RaiseEvent DownloadAborted(Me, evtArgs)
        Exit Sub
      ElseIf TypeOf lpAsyncResult.AsyncState IsNot RequestState Then
        '/ Download initialization failure
        blStartRead = False
        evtArgs = New CvEventArgs
        evtArgs.Exception = New DownloadException("Error occurred while getting response from remote server. Cannot identify the state. File: " & strSavedFileName)
        Log.LoggerManager(Of CvLogger).RecordMessage(evtArgs.Exception, Nothing, "{1DA1B4D7-218A-4440-8B81-76B85ABD1E01}")
        RaiseEvent DownloadAborted(Me, evtArgs)
        Exit Sub
      Else
        '/ Got the state, ready to read the stream from response
        blStartRead = True
        objState = CType(lpAsyncResult.AsyncState, RequestState)
        ' EndGetResponse throws a WebException for error statuses and for a request aborted by the
        ' timeout callback or by Dispose.
        objState.Response = CType(objState.Request.EndGetResponse(lpAsyncResult), HttpWebResponse)
        ' The Append stream is closed before Create reopens the file, since a second write handle
        ' on the same file would be refused. Example: with 40000 bytes on disk and a 200 reply,
        ' the file is truncated to empty and the count restarts at 0.
        If lngDownloadedContentLength > 0 AndAlso objState.Response.StatusCode <> HttpStatusCode.PartialContent Then
          '/ The range was not honoured - the full content is sent, so start the file again
          objState.DestinationStream.Close()
          objState.DestinationStream = New FileStream(strSavedFileName, FileMode.Create, FileAccess.Write)
          lngDownloadedContentLength = 0
        End If
        ' The first read fills the shared buffer; ReadGetResponseDataCallBack continues the chain,
        ' so this callback leaves hdlDownloadDone unset on success.
        objState.ResponseStream = objState.Response.GetResponseStream()

        '/ Ask the server for an asynchronous read
        asyncRes = objState.ResponseStream.BeginRead(objState.DataBuffer, 0, RequestState.DataBufferSize, AddressOf ReadGetResponseDataCallBack, objState)
      End If
    Catch ex As Threading.ThreadAbortException
      blStopping = True
      blStartRead = False
      evtArgs = New CvEventArgs
      evtArgs.Exception = ex
      RaiseEvent DownloadAborted(Me, evtArgs)
      Exit Sub
    Catch ex As WebException
      blStopping = True
      blStartRead = False
      evtArgs = New CvEventArgs
      evtArgs.Exception = ex
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while getting response from the remote server. File: " & strSavedFileName, "{63D50AE1-E824-4fc5-80C5-171AEA9A48EA}")
      RaiseEvent DownloadAborted(Me, evtArgs)
      Exit Sub
    Catch ex As Exception
      blStopping = True
      blStartRead = False
      evtArgs = New CvEventArgs
      evtArgs.Exception = ex
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while getting response from the remote server. File: " & strSavedFileName, "{72724855-E680-4454-B22D-DD01C8B2D836}")
      RaiseEvent DownloadAborted(Me, evtArgs)
      Exit Sub
    Finally
      ' When stopping, the pending read is ended; asyncRes is Nothing if BeginRead never ran, and
      ' the resulting exception is ignored.
      If blStopping AndAlso objState IsNot Nothing AndAlso objState.ResponseStream IsNot Nothing Then
        '/ Abort the synchronous activity
        Try
          objState.ResponseStream.EndRead(asyncRes)
        Catch ex As Exception
          '/ Nothing
        End Try
      End If

      If blStartRead = False Then
        hdlDownloadDone.Set()
      End If
    End Try
  End Sub

  ''' <summary>Read data callback.</summary>
  ''' <param name="lpAsyncResult"></param>
  ''' <remarks>
  ''' Based on Microsoft - "Asynchronously Read Binary Data from a Response"
  ''' </remarks>
  Private Sub ReadGetResponseDataCallBack(ByVal lpAsyncResult As IAsyncResult)
    ' True while another read is pending; the Finally block sets hdlDownloadDone only when it ends
    ' up False.
    Dim blAsyncIsActive As Boolean = True
    Dim objState As RequestState = Nothing
    Dim asyncRes As IAsyncResult = Nothing
    Dim evtArgs As CvEventArgs = Nothing

    Try
      If lpAsyncResult.AsyncState Is Nothing Then
        '/ Download initialization failure
        blAsyncIsActive = False
        evtArgs = New CvEventArgs
        evtArgs.Exception = New DownloadException("Cannot get the response state. The state is empty. File: " & strSavedFileName)
        Log.LoggerManager(Of CvLogger).RecordMessage(evtArgs.Exception, Nothing, "{1B66B47B-1E62-438e-814A-5EB240F47E67}")
        RaiseEvent DownloadAborted(Me, evtArgs)
        Exit Sub
      ElseIf TypeOf lpAsyncResult.AsyncState IsNot RequestState Then
        '/ Download initialization failure
        blAsyncIsActive = False
        evtArgs = New CvEventArgs
        evtArgs.Exception = New DownloadException("Cannot get the response state. Cannot identify the state. File: " & strSavedFileName)
        Log.LoggerManager(Of CvLogger).RecordMessage(evtArgs.Exception, Nothing, "{1B7B704B-49A9-475b-997C-D01F9999A2BF}")
        RaiseEvent DownloadAborted(Me, evtArgs)
        Exit Sub
      Else
        '/ Retrieve the state object
        objState = CType(lpAsyncResult.AsyncState, RequestState)
        '/ Read the data
        objState.ByteRead = objState.ResponseStream.EndRead(lpAsyncResult)

        ' A 300000-byte body arrives in several callbacks of at most 131072 bytes each, then one
        ' with 0 bytes, which ends the chain.
        If objState.ByteRead > 0 Then
          '/ Read the data, write out to the destination file
          blAsyncIsActive = True
          objState.DestinationStream.Write(objState.DataBuffer, 0, objState.ByteRead)
          ' The next read starts only after this write, so at most one read is outstanding and the
          ' single shared buffer is never overwritten while being written out.
          lngDownloadedContentLength += objState.ByteRead

          '/ Ask for another read
          asyncRes = objState.ResponseStream.BeginRead(objState.DataBuffer, 0, RequestState.DataBufferSize, AddressOf ReadGetResponseDataCallBack, objState)
        Else
          '/ Finish downloading
          blAsyncIsActive = False

          '/ Clean resource
          If objState.DestinationStream IsNot Nothing Then
            objState.DestinationStream.Close()
          End If
        End If
      End If
    Catch ex As Threading.ThreadAbortException
      blStopping = True
      blAsyncIsActive = False
      evtArgs = New CvEventArgs
      evtArgs.Exception = ex
      RaiseEvent DownloadAborted(Me, evtArgs)
      Exit Sub
    Catch ex As WebException
      blStopping = True
      blAsyncIsActive = False
      evtArgs = New CvEventArgs
      evtArgs.Exception = ex
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while reading response data. File: " & strSavedFileName, "{650EC7F6-BE62-4171-B48F-64210DE3F5C3}")
      RaiseEvent DownloadAborted(Me, evtArgs)
      Exit Sub
    Catch ex As Exception
      blStopping = True
      blAsyncIsActive = False
      evtArgs = New CvEventArgs
      evtArgs.Exception = ex
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while reading response data. File: " & strSavedFileName, "{FAC189F9-4D60-439b-A7B1-B3E1C92B0520}")
      RaiseEvent DownloadAborted(Me, evtArgs)
      Exit Sub
    Finally
      ' When a read fails or the run is stopping, the pending read is ended; exceptions are
      ' ignored because the stream may already be aborted.
      If blStopping AndAlso objState IsNot Nothing AndAlso objState.ResponseStream IsNot Nothing Then
        '/ Abort the synchronous activity
        Try
          objState.ResponseStream.EndRead(asyncRes)
        Catch ex As Exception
          '/ Nothing
        End Try
      End If

      ' Reached at end of stream or after an error, releasing the worker blocked in
      ' StartDownloadProcessAsync.
      If blAsyncIsActive = False Then
        hdlDownloadDone.Set()
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Builds the request used by GetConnectionStatus. Unlike the other request builders, it leaves
  ''' the default proxy in place when none is set. Errors are logged and rethrown to the caller.
  ''' </summary>
  Private Function GetHttpRequest(ByVal lpStrDesUrl As String) As HttpWebRequest
    Dim idtWindowsIdentity As WindowsIdentity = Nothing
    Dim cdsCrd As CredentialCache = Nothing
    Dim hdlHttpReq As HttpWebRequest = Nothing

    Try
      hdlHttpReq = CType(WebRequest.Create(lpStrDesUrl), HttpWebRequest)

      '/ Set proxy
      If hdlProxy IsNot Nothing Then
        hdlHttpReq.Proxy = hdlProxy
      End If

      '/ Set credential
      If blDefaultCredentialEnabled Then
        ' The default credentials are stored in a CredentialCache keyed by the URL and the
        ' identity's authentication type, for example "Negotiate", so they are offered only for
        ' that scheme.
        idtWindowsIdentity = WindowsIdentity.GetCurrent
        cdsCrd = New CredentialCache
        cdsCrd.Add(New Uri(lpStrDesUrl), idtWindowsIdentity.AuthenticationType, CType(CredentialCache.DefaultCredentials, NetworkCredential))

        hdlHttpReq.Credentials = cdsCrd
      ElseIf hdlProxy IsNot Nothing Then
        ' Without default credentials, the proxy's credentials are used for the server as well.
        hdlHttpReq.Credentials = hdlProxy.Credentials
      End If

      '/ Set connection type to keep-alive
      hdlHttpReq.KeepAlive = blWebReqKeptAlive
      ' Expect100Continue is set on the ServicePoint, which is shared by requests to the same
      ' host, not only this one.
      hdlHttpReq.ServicePoint.Expect100Continue = False

      '/ Change protocol from HTTP/1.0 to HTTP/1.1
      hdlHttpReq.ProtocolVersion = System.Net.HttpVersion.Version11

      Return hdlHttpReq
    Catch ex As Threading.ThreadAbortException
      Throw
    Catch ex As Exception
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{1A9EAFF9-0DBB-416c-9C10-02132A8189C6}")
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Returns True when the current identity's authentication type matches an entry in
  ''' lstAcceptDefaultAuthenticationTypes in any letter case ("negotiate" matches "Negotiate"); any
  ''' failure gives False.
  ''' </summary>
  Private Function IsDefaultCredentialEnabled() As Boolean
    Dim blIsDefaultCrdEnabled As Boolean = False
    Dim idtWindowsIdentity As WindowsIdentity = Nothing

    Try
      idtWindowsIdentity = WindowsIdentity.GetCurrent

      For Each strType As String In lstAcceptDefaultAuthenticationTypes
        If String.Compare(strType, idtWindowsIdentity.AuthenticationType, True) = 0 Then
          blIsDefaultCrdEnabled = True
          Exit For
        End If
      Next

      Return blIsDefaultCrdEnabled
    Catch ex As Threading.ThreadAbortException
      Throw
    Catch ex As Exception
      Log.LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{4ECA0E37-C624-465a-BE97-71D8414288CD}")
      Return False
    End Try
  End Function
End Class

' Converts a WTV recording into an SRT subtitle file. It builds a conversion graph from the input
' path, the output folder, the splice points and the chapter flags, then blocks the calling thread
' until the graph reports completion or failure. Start attaches OnConversionFailure and
' OnConversionComplete to the graph, and both release the same ManualResetEvent through
' ExitProcess. A failure is kept in _conversionFailure and rethrown by Start, wrapped, once the
' wait ends. BlockAndWait closes and clears that event after its first wait, so an instance is not
' set up for a second Start.
Imports System.IO
Imports System.Threading
Imports CaptureAndConvert
Imports CaptureAndConvert.Graphs
Imports CaptureAndConvert.Utilities
Imports CaptureAndConvert.WST
Imports OBLETRA.Base.Utilities
Imports CalbeVex


Public Class DVBWTV2SRT

#Region "Variables/fields"

    ''' <summary>
    ''' Built in Start; its callbacks are the only shown path that ends the wait in BlockAndWait.
    ''' </summary>
    Private _convertGraph As ConvertGraph
     
    '// for DV Bridge 
    Private _InputWTVFileFullPath As String
    Private _OutputSRTFileFullPath As String
''' <summary>
''' Passed unchanged to CreateConvertGraph and formatted for the log in Init; it must be set before
''' Init, since formatting a Nothing array throws.
''' </summary>
Private _SplicePoints As Long()
''' <summary>
''' Same treatment as SplicePoints: passed to the graph as is and must not be Nothing when Init
''' runs.
''' </summary>
Private _DesiredChapters As Boolean()
    Private _IsAlertService As Boolean = False
''' <summary>
''' Closed and detached from tracing at the end of BlockAndWait, then set to Nothing.
''' </summary>
Private _CVLogger As Diagnostics.TextWriterTraceListener
''' <summary>
''' Written only by the failure callback and read by Start after the wait; nothing in this class
''' resets it.
''' </summary>
Private _conversionFailure As System.Exception
#End Region

Public Property InputWTVFileFullPath() As String
Get
Return _InputWTVFileFullPath
End Get
Set(ByVal Value As String)
_InputWTVFileFullPath = Value
End Set
End Property

    Public Property OutputSRTFileFullPath() As String
        Get
            Return _OutputSRTFileFullPath
        End Get
        Set(ByVal Value As String)
            _OutputSRTFileFullPath = Value
        End Set
    End Property


    '/// SHOULD HOLD ONLY THREE SPLICE POINTS. IT SHOULD FOLLOW THIS PATTERN
    '/// |----------------------------------------------------T------T------------------------------------------------------|
    '/// |                                                    |      |                                                    | <---- total video duration in miliseconds
    '/// 0            Chapter #1 @ 00:15:05          Chapter #1 @ 00:15:10                               Total video stream duration
    '/// 0                                 Chapter #1 @ 00:00:05                                                     Total video stream duration
    '/// 0                                                                               Chapter #1 @ 00:0:05         total video stream duration
    '/// 0                                 Chapter #1 @ 00:00:05     Chapter #2 @ 00:00:10                           Total video stream duration
    '/// SplicePoints array should hold 4 splice points whose values are: 0, 15000 (15 seconds), 20000 (20 seconds), and total duration 
Public Property SplicePoints() As Long()
Get
Return _SplicePoints
End Get
Set(ByVal Value As Long())
_SplicePoints = Value
End Set
End Property

Public Property DesiredChapters() As Boolean()
Get
Return _DesiredChapters
End Get
Set(ByVal Value As Boolean())
_DesiredChapters = Value
End Set
End Property

    Public Property IsAlertService() As Boolean
        Get
            Return _IsAlertService
        End Get
        Set(ByVal Value As Boolean)
            _IsAlertService = Value
        End Set
    End Property

Public Property CVLogger() As Diagnostics.TextWriterTraceListener
Get
Return _CVLogger
End Get
Set(ByVal Value As Diagnostics.TextWriterTraceListener)
_CVLogger = Value
End Set
End Property

Public Sub Init()

LnLog("Init...")
' Both formatting helpers loop over their array, so SplicePoints and DesiredChapters must be
' assigned before this call.
Log("Source WTV file: " & InputWTVFileFullPath & vbNewLine & _
"Output SRT file: " & OutputSRTFileFullPath & vbNewLine & _
"Splice points: " & GetSplicePointsString(SplicePoints) & vbNewLine & _
"Desired chapters: " & GetDesiredChaptersString(DesiredChapters))

LogLn("Init done.")
End Sub

Public Sub Start()

Try
LnLog("Start...")

' GetDirectoryName drops the file name and the trailing "\" is added back, so "C:\out\a.srt"
' yields "C:\out\"; CreateDirectory also creates any missing parent folders.
Dim outputFolderFullPath As String = IO.Path.GetDirectoryName(OutputSRTFileFullPath) & "\"
If (Not Directory.Exists(outputFolderFullPath)) Then _
   Directory.CreateDirectory(outputFolderFullPath)

' Only the output folder reaches the graph; OutputSRTFileFullPath itself is used here just for its
' folder and for logging.
_convertGraph = GraphCreator.CreateConvertGraph(ApplicationSource.ElvaRiaDVBWTV2SRT, VideoContainerType.wsx, SplicePoints, False, DesiredChapters, InputWTVFileFullPath, outputFolderFullPath)

_convertGraph.Build()

'now set the optional events
_convertGraph.FailureCallback = AddressOf OnConversionFailure
' The callbacks are assigned before the graph starts, so completion or failure raised while it
' runs reaches ExitProcess; without them nothing would set exitEvent.
_convertGraph.EventCallback = AddressOf OnConversionEvent
_convertGraph.CompleteCallback = AddressOf OnConversionComplete

_convertGraph.Start()

' Blocks until ExitProcess sets exitEvent; on return the log listener has already been closed.
BlockAndWait()

' Stays Nothing on success, so Start finishes normally.
If _conversionFailure IsNot Nothing Then
Throw New Exception("The conversion failed.", _conversionFailure)
End If

LogLn("Start done.")
Catch ex As Exception
LnLog("Encountered an excpetion in Start." & vbNewLine & ex.ToString)
' Rethrows with the original stack, after logging both the wrapped graph failure and any error
' raised in the steps above.
Throw
End Try

End Sub

Private Sub OnConversionFailure(ByVal ex As System.Exception)
' Errors in this handler are logged and dropped so they do not propagate into the graph; a
' ThreadAbortException is caught without logging, and the runtime raises it again at the end of
' the catch.
Try
LnLog("OnConversionFailure...")

' Failure and completion release the wait the same way. The failure is logged and
' kept, so Start throws it once the wait ends.
Log(ex.ToString())
' This must be stored before ExitProcess, because Start reads it as soon as the wait is released.
_conversionFailure = ex
ExitProcess()

LogLn("OnConversionFailure DONE.")
Catch threadAbort As ThreadAbortException
Catch e As Exception
Log(e.ToString())
End Try
End Sub

Private Sub OnConversionEvent(ByVal code As Integer, ByVal param1 As Integer, ByVal param2 As Integer)
End Sub

Private Sub OnConversionComplete()
Try
LnLog("OnConversionComplete...")

ExitProcess()

LogLn("OnConversionComplete DONE.")
Catch e As Exception
Log(e.ToString)
End Try
End Sub

    Public Sub BlockAndWait()

        LnLog("BlockAndWait...")


        ' A ManualResetEvent stays signaled, so if ExitProcess ran before this point WaitOne
        ' returns at once.
        exitEvent.WaitOne()

        ' This takes the same lock as ExitProcess, so a late callback either sets the event before
        ' it is closed or finds it Nothing and skips Set.
        SyncLock Me
            exitEvent.Close()
            exitEvent = Nothing
        End SyncLock

        LogLn("BlockAndWait DONE.")
' remove 247 capture log file
Logger.Remove247CaptureLogFile() 

' Cleanup runs after the wait whether the conversion failed or completed.
CalbeVex.Instance().Dispose()

' close and remove log file
CalbeVex.CloseLogFileAndRemoveFromTraceListener(CVLogger)
CVLogger = Nothing

    End Sub

    ''' <summary>
    ''' Created unsignaled with the instance; only ExitProcess sets it.
    ''' </summary>
    Protected exitEvent As New ManualResetEvent(False)

''' <summary>
''' Set wakes BlockAndWait, which then closes and clears the event, so a later call from the
''' other callback does nothing.
''' </summary>
Public Overridable Sub ExitProcess()

SyncLock Me
If Not IsNothing(exitEvent) Then
exitEvent.Set()

End If
End SyncLock

End Sub

''' <summary>
''' Joins values with ":", e.g. {0, 15000, 20000} gives "0:15000:20000"; an empty array gives an
''' empty string, and the Substring removes only the trailing colon.
''' </summary>
Public Function GetSplicePointsString(ByVal spList As Long()) As String
Dim spString As String = String.Empty

For Each splice As Long In spList
spString &= splice & ":"
Next

If Not String.IsNullOrEmpty(spString) Then
spString = spString.Substring(0, spString.Length - 1)
End If
Return spString

End Function

''' <summary>
''' Booleans concatenated with &amp; become text, so {True, False} gives "True:False".
''' </summary>
Public Function GetDesiredChaptersString(ByVal dcList As Boolean()) As String
Dim dcString As String = String.Empty

For Each chap As Boolean In dcList
dcString &= chap & ":"
Next
If Not String.IsNullOrEmpty(dcString) Then
dcString = dcString.Substring(0, dcString.Length - 1)
End If
Return dcString
End Function

#Region "Logging"

Public Sub Log(ByVal msg As String)
DVRUtility.Log(msg)
End Sub

Public Sub LnLog(ByVal msg As String)
DVRUtility.LnLog(msg)
End Sub

Public Sub LogLn(ByVal msg As String)
DVRUtility.LogLn(msg)
End Sub

Private Function NowTimeString() As String
Return "[" & Now().ToLongTimeString & ", " & Now().ToShortDateString & "] "
End Function

#End Region

End Class

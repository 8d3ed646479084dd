Imports System.IO
Imports System.Xml.Serialization
Imports System.Threading
Imports OBLETRA.TunerConfig
Imports OBLETRA.ComponentConstant
Imports System.Runtime.InteropServices


''' <summary>
''' Watches one tuner's DVR action XML file in the watch directory and, on each LastWrite change,
''' reads that tuner's action list and syncs it into the tuner's ActionQueue.
''' </summary>
Public Class DVRActionFileWatcher
	Inherits FileSystemWatcher
	Implements IService

	''' <summary>
	''' Keyed by file name, ignoring case, and holds the write time of the last change that was
	''' synced successfully; AddToQueue compares against it to drop repeated Changed events for the
	''' same write.
	''' </summary>
	Protected _lastwriteTime As Hashtable = New Hashtable(CaseInsensitiveHashCodeProvider.Default, CaseInsensitiveComparer.Default)
	Protected _conversionType As OBLETRA.ConversionType
    ''' <summary>
    ''' After Instance it is always between 1 and 6, and Dispose uses it minus one as the slot index
    ''' in _instance.
    ''' </summary>
    Protected Property TunerFriendlyID As Byte
	''' <summary>
	''' Shared by all watchers, so change handling and OnStart's file check run one at a time across
	''' every tuner.
	''' </summary>
	Private Shared _syncLockObj As Object = New Object
    ''' <summary>
    ''' Six slots, one per tuner, where slot index equals tuner ID minus one; Dispose sets a slot
    ''' back to Nothing so the next Instance call builds a new watcher.
    ''' </summary>
    Private Shared _instance As IList(Of DVRActionFileWatcher)
    ''' <summary>
    ''' The state events should return to; OnChanged restores EnableRaisingEvents from it, so a
    ''' pause or end during handling stays in effect.
    ''' </summary>
    Private _running As Boolean = False


#Region "Constructors"
    ''' <summary>
    ''' Protected so that callers get watchers through Instance, one per tuner.
    ''' </summary>
    Protected Sub New(ByVal _tunerFriendlyID As Byte)

        TunerFriendlyID = _tunerFriendlyID

    End Sub

    ''' <summary>
    ''' Out-of-range IDs are clamped rather than rejected: 9 becomes 6 (slot 5) and 0 becomes 1
    ''' (slot 0).
    ''' </summary>
    Public Shared Function Instance(ByVal tunerFriendlyID As Byte) As DVRActionFileWatcher
        If tunerFriendlyID > 6 Then
            tunerFriendlyID = 6
        End If

        If tunerFriendlyID < 1 Then
            tunerFriendlyID = 1
        End If

        If IsNothing(_instance) Then
            _instance = New List(Of DVRActionFileWatcher)(6)

            ' A List created with capacity 6 still has Count 0, so placeholders are added to make
            ' index 0 to 5 valid.
            For i As Integer = 0 To 5

                _instance.Add(Nothing)
            Next

        End If

        If IsNothing(_instance(tunerFriendlyID - 1)) Then

            _instance(tunerFriendlyID - 1) = New DVRActionFileWatcher(tunerFriendlyID)

        End If

        Return _instance(tunerFriendlyID - 1)
    End Function
#End Region

    ''' <summary>
    ''' Recurses up to the first existing ancestor, then creates directories from there down to dir.
    ''' </summary>
    Protected Sub CreateDirectory(ByVal dir As DirectoryInfo)
        If dir.Parent IsNot Nothing AndAlso (Not dir.Parent.Exists) Then
            CreateDirectory(dir.Parent)
        End If
        dir.Create()
    End Sub

#Region "IService methods"
    ''' <summary>
    ''' Must run before OnStart, which builds the watch file path from the Filter set here.
    ''' </summary>
    Public Overridable Sub Initialize() Implements IService.Initialize
        LnLog("FileWatcher::Initialize...")
        Dim watchPath As DirectoryInfo = CalbeVex.CalbeVex.Instance().GetALROTIAFileWatchDirectory
        Log("WatchPath: " & watchPath.FullName)
        If (Not watchPath.Exists) Then
            CreateDirectory(watchPath)
        End If
        Me.Path = watchPath.FullName
        Me.NotifyFilter = NotifyFilters.LastWrite
        ' Only the file name is used as the filter, so only that tuner's queue file inside Path
        ' raises events.
        Me.Filter = System.IO.Path.GetFileName(CalbeVex.CalbeVex.Instance().GetWatchXMLQueueDVRAction(watchPath.FullName, TunerFriendlyID).FullName)
        Log("File to watch: " & System.IO.Path.Combine(Me.Path, Me.Filter))
        LogLn("FileWatcher::Initialize DONE.")

    End Sub


    ''' <summary>
    ''' 1. Read the tuner's DVR action list
    ''' 2. Sync the tuner's action queue with it
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddToQueue(ByVal filename As String)
        Dim fullpath As String = System.IO.Path.Combine(CalbeVex.CalbeVex.Instance().GetALROTIAFileWatchDirectory().FullName, filename)

        Dim newTime As DateTime = File.GetLastWriteTime(fullpath)
        Dim oldTime As DateTime = _
            If(_lastwriteTime.Contains(filename), _
               CDate(_lastwriteTime(filename)), _
               DateTime.MinValue)
        ' A first event gives a huge gap from DateTime.MinValue and is processed; a stored
        ' 10:00:00.000 against a new 10:00:00.050 gives 50 ms and is skipped, as is any new time
        ' earlier than the stored one.
        If (newTime.Subtract(oldTime).TotalMilliseconds < 100) Then
            LnLog("Redundant event.")
            Log("newTime: " & newTime.ToLongTimeString & ", " & newTime.ToLongDateString & ", ticks: " & newTime.Ticks.ToString)
            Log("oldTime: " & oldTime.ToLongTimeString & ", " & oldTime.ToLongDateString & ", ticks: " & oldTime.Ticks.ToString)
            Log("Time diff: " & newTime.Subtract(oldTime).TotalMilliseconds.ToString & " milli-seconds")
            Return
        End If
        Try
            ' A Nothing result is treated as the watch being disabled, and no time is stored, so
            ' the next write is handled again.
            Dim queue As OBLETRA.XmlDVRTunerAction = CalbeVex.CalbeVex.Instance().ReadXmlDVRTunerAction(Me.TunerFriendlyID, OBLETRA.DVR_STAKEHOLDER.rec)
            If IsNothing(queue) Then
                Log("FileWatch is disabled. Return")
                Return
            End If

            Log("FileWatch is enabled. Continue...")
            Log("XmlDVRTunerAction is deserialized.")
            LnLog("Found " & queue.ItemQueue.Count & " valid tuner nodes.")

            SyncQueue(queue.TunerFriendlyID, queue.ItemQueue)
            ' Stored only after SyncQueue returns without an exception, so a failed sync leaves
            ' the old time and a later write is tried again.
            _lastwriteTime(filename) = newTime

        Catch ex As Exception
            LogException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Events are switched off while the lock is held and the culture is set on this thread, so
    ''' AddToQueue runs once at a time under the configured culture.
    ''' </summary>
    Protected Sub OnChanged(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles MyBase.Changed
        Try
            LnLog("FileChange: " & e.Name)
            Me.EnableRaisingEvents = False
            SyncLock _syncLockObj

                Thread.CurrentThread.CurrentCulture = CalbeVex.CalbeVex.Instance().CVCultureInfo.DotNetCultureInfo
                AddToQueue(e.Name)

            End SyncLock
        Catch ex As Exception
            LogException(ex)
        Finally
            Me.EnableRaisingEvents = _running
        End Try
    End Sub

    Public Overridable Sub OnStart() Implements IService.OnStart
        Try
            LnLog("FileWatch::OnStart...")
            ' validate file.
            SyncLock _syncLockObj
                ' Returning inside the SyncLock releases the lock and leaves _running False, so a
                ' missing file means events stay off.
                Dim watchFile As FileInfo = _
                    New System.IO.FileInfo(System.IO.Path.Combine(CalbeVex.CalbeVex.Instance().GetALROTIAFileWatchDirectory().FullName, Me.Filter))
                If (Not watchFile.Exists) Then
                    Log("Could not find watch file: " + watchFile.FullName)
                    Return
                End If

                watchFile.Refresh()
                Log("Found watch file: " & watchFile.Exists.ToString)

            End SyncLock
            'FileWatch can enable.
            _running = True
            EnableRaisingEvents = True

            LogLn("FileWatch::OnStart DONE.")
        Catch ex As Exception
            LogException(ex)
        End Try


    End Sub

    ''' <summary>
    ''' OnPause and OnEnd both clear _running before disabling events, so an in-progress OnChanged
    ''' will not turn them back on.
    ''' </summary>
    Public Overridable Sub OnPause() Implements IService.OnPause
        _running = False
        Me.EnableRaisingEvents = False
    End Sub

    Public Overridable Sub OnEnd() Implements IService.OnEnd
        LnLog("FileWatch::OnEnd...")
        _running = False
        Me.EnableRaisingEvents = False
        LogLn("FileWatch::OnEnd DONE.")
    End Sub

    ''' <summary>
    ''' Unlike OnStart, this turns events on without checking that the watch file exists.
    ''' </summary>
    Public Overridable Sub OnContinue() Implements IService.OnContinue
        _running = True
        Me.EnableRaisingEvents = True
    End Sub

    ''' <summary>
    ''' Syncs the given tuner items into the tuner's action queue.
    ''' </summary>
    ''' <param name="tunerFriendlyID"></param>
    ''' <param name="newCIList"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub SyncQueue(ByVal tunerFriendlyID As Byte, ByVal newCIList As ICollection(Of Tuner))
        LnLog("SyncQueue...")
        ' An empty list skips the sync call, so the tuner's existing ActionQueue is left as it is.
        If newCIList.Count > 0 Then
            Dim ciQueue As ActionQueue = ActionQueue.Instance(tunerFriendlyID)
            ciQueue.SyncAndUpdateQueueByTuner(tunerFriendlyID, newCIList)
        End If
        LogLn("SyncQueue DONE.")
    End Sub

    ''' <summary>
    ''' These overridable wrappers forward to the Logger method of the same name, letting a subclass
    ''' redirect output.
    ''' </summary>
    Protected Overridable Sub LogException(ByVal ex As Exception)
        CaptureAndConvert.Utilities.Logger.LnLog(ex.ToString)
    End Sub

    Protected Overridable Sub LnLog(ByVal msg As String)
        CaptureAndConvert.Utilities.Logger.LnLog(msg)
    End Sub

    Protected Overridable Sub Log(ByVal msg As String)
        CaptureAndConvert.Utilities.Logger.Log(msg)
    End Sub

    Protected Overridable Sub LogLn(ByVal msg As String)
        CaptureAndConvert.Utilities.Logger.LogLn(msg)
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls


    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Clears the shared slot for this tuner ID, so a later Instance call creates a
                ' fresh watcher.
                If Not IsNothing(_instance) AndAlso Not IsNothing(_instance(TunerFriendlyID - 1)) Then
                    _instance(TunerFriendlyID - 1).EnableRaisingEvents = False
                    _instance(TunerFriendlyID - 1) = Nothing
                End If
            End If
        End If
        ' Set even when disposing is False, and the base Dispose runs on every call.
        Me.disposedValue = True
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Does nothing; stopping happens in OnEnd and Dispose.
    ''' </summary>
    Public Overridable Sub Uninitialize() Implements IService.Uninitialize

    End Sub
#End Region
End Class

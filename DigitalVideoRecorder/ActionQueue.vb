' Keeps one queue of Tuner action items for each tuner, backed by an XmlDVRTunerAction object that
' is read from and written back to an XML file. Instance creates queues lazily for tuner IDs 1 to
' 6. OnStart loads and sorts the file and seeds the running item ID. Items arrive through
' OnAddTunerAction (wired to the AddTunerAction events) or through SyncAndUpdateQueueByTuner. Both
' go through CheckAndAddAItemToQueue, which either appends a new item or replaces an existing one
' and raises events by its Status. Changes are persisted through SaveFile, and the ICollection
' members act directly on ItemQueue.
Imports CaptureAndConvert
Imports CaptureAndConvert.Utilities
Imports OBLETRA
Imports OBLETRA.TunerConfig
Imports CalbeVex
Imports System.Threading

Public Class ActionQueue : Inherits AbstractService : Implements IDisposable
    Implements ICollection(Of Tuner)

    ''' <summary>
    ''' Shared, so it serializes queue work across every tuner's instance, not just one. SaveFile
    ''' takes it again while callers may already hold it; SyncLock is reentrant on the same thread,
    ''' so these nested locks do not block.
    ''' </summary>
    Private Shared _syncLockObj As New Object
    ''' <summary>
    ''' Only taken inside _syncLockObj in CheckAndAddAItemToQueue, so the two locks are always
    ''' acquired in the same order.
    ''' </summary>
    Private Shared itemAddSyncLock As New Object

    ''' <summary>
    ''' Each event is raised with a TunerScheduleItem as sender, carrying the item and this queue's
    ''' tuner ID, and with EventArgs.Empty, so handlers read everything from the sender.
    ''' </summary>
    Public Event UpdateValidSBEProfile As EventHandler
    Public Event AddedCaptureItem As EventHandler
    Public Event ScheduleItemInitialized As EventHandler
    Public Event ActionItemFailed As EventHandler
    Public Event ActionItemScanDVBTDone As EventHandler
    Public Property Cleared As Boolean = False

    ''' <summary>
    ''' Replaced wholesale in OnStart by the object read from the file. All item storage and sorting
    ''' goes through it.
    ''' </summary>
    Protected Property TunerActionQueue As XmlDVRTunerAction = New XmlDVRTunerAction
    ''' <summary>
    ''' Next ID to hand out. CheckAndAddAItemToQueue stamps it onto incoming items and advances it
    ''' only when an item is appended.
    ''' </summary>
    Protected Property ID As Integer

    ''' <summary>
    ''' Six slots indexed by tunerFriendlyID - 1. A slot is Nothing until Instance fills it, and
    ''' Dispose resets it to Nothing.
    ''' </summary>
    Private Shared _instance As IList(Of ActionQueue)
    Protected _fileName As IO.FileInfo = Nothing
    Protected _tunerDisplayName As String = String.Empty

    Default Public ReadOnly Property Item(ByVal index As Integer) As Tuner
        Get
            Return TunerActionQueue(index)
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements System.Collections.Generic.ICollection(Of OBLETRA.TunerConfig.Tuner).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Overridable Property FileName() As IO.FileInfo
        Get
            ' Resolved on first read from the watch directory and this queue's tuner ID. The
            ' constructor sets that ID first, so the path matches the tuner.
            If _fileName Is Nothing Then _fileName = Utility.CalbeVex.Instance().GetWatchXMLQueueDVRAction(Utility.CalbeVex.Instance().GetALROTIAFileWatchDirectory().FullName, TunerActionQueue.TunerFriendlyID)
            Return _fileName
        End Get
        Set(ByVal value As IO.FileInfo)
            _fileName = value
        End Set
    End Property

    Public ReadOnly Property TunerFriendlyID As Byte
        Get
            ' After OnStart swaps in the deserialized queue, this value comes from the file's
            ' contents.
            Return TunerActionQueue.TunerFriendlyID
        End Get
    End Property

    Public ReadOnly Property TunerDisplayName As String
        Get
            Return TunerActionQueue.TunerDisplayName
        End Get
    End Property

    ''' <summary>
    ''' Protected, so queues are created only through Instance.
    ''' </summary>
    Protected Sub New(ByVal _tunerFriendlyID As Byte)
        TunerActionQueue.TunerFriendlyID = _tunerFriendlyID
    End Sub

    ''' <summary>
    ''' Out-of-range IDs are clamped rather than rejected: 9 becomes 6 and 0 becomes 1, so the
    ''' result always maps to one of the six slots. Creating a new queue also asks CDVRRecordControl
    ''' to wire its action-queue events for that tuner.
    ''' </summary>
    Public Shared Function Instance(ByVal tunerFriendlyID As Byte) As ActionQueue
        If tunerFriendlyID > 6 Then
            tunerFriendlyID = 6
        ElseIf tunerFriendlyID < 1 Then
            tunerFriendlyID = 1
        End If

        If IsNothing(_instance) Then
            _instance = New List(Of ActionQueue)(6)
            For i As Integer = 0 To 5
                _instance.Add(Nothing)
            Next
        End If

        If IsNothing(_instance(tunerFriendlyID - 1)) Then
            _instance(tunerFriendlyID - 1) = New ActionQueue(tunerFriendlyID)
            CDVRRecordControl.Instance(tunerFriendlyID).SetActionQueueEvents(tunerFriendlyID, True)
        End If
        Return _instance(tunerFriendlyID - 1)
    End Function

    Public Overrides Sub Initialize()

    End Sub

    ''' <summary>
    ''' Must run before items are added, because it may replace the whole queue object and reset the
    ''' ID base.
    ''' </summary>
    Public Overrides Sub OnStart()
        LnLog("ActionQueue:OnStart...")
        If FileName.Exists Then
            Log("Found xml file: " & FileName.FullName)
            Try
                TunerActionQueue = Utility.CalbeVex.Instance().ReadXmlDVRTunerAction(FileName)
                ' Sorted by start time so the query methods below, which take the first or last
                ' match, see items in start-time order.
                TunerActionQueue.Sort(New DVRTunerScheduleStartTimeComparer())

                If TunerActionQueue.ItemQueue.Count > 0 Then
                    ' The base is taken from the last item in start-time order, plus one. For
                    ' example, a last item with ID 41 makes the next ID 42. With an empty file, ID
                    ' keeps its current value.
                    _ID = TunerActionQueue(TunerActionQueue.ItemQueue.Count - 1).ID
                    Interlocked.Increment(_ID)
                End If

                Log("Queue ID base is set to " & ID.ToString())
            Catch ex As Exception
                Log("Failed to de-serialize: " & FileName.FullName)
                ' A file that cannot be read leaves the queue empty instead of failing startup.
                ' The file itself is left as it is until the next SaveFile.
                Clear()
            End Try
        Else
            ' Nothing is written here. The file first appears on the next SaveFile.
            Log("Could not found xml file: " & FileName.FullName & ". Create an empty file...")
        End If
        LogLn("ActionQueue:OnStart DONE.")
    End Sub

    ''' <summary>
    ''' Attaches (or detaches) OnAddTunerAction to the tuner control's AddTunerAction.
    ''' </summary>
    Public Sub SetDVRControllerEvents(ByVal tunerFriendlyID As Byte, ByVal attach As Boolean)
        If attach Then
            AddHandler CDVRRecordControl.Instance(tunerFriendlyID).AddTunerAction, AddressOf OnAddTunerAction
        Else
            RemoveHandler CDVRRecordControl.Instance(tunerFriendlyID).AddTunerAction, AddressOf OnAddTunerAction
        End If
    End Sub

    ''' <summary>
    ''' Attaches (or detaches) OnAddTunerAction to the schedule dialog's AddTunerAction.
    ''' </summary>
    Public Sub SetScheduleItemManagerEvents(ByVal tunerFriendlyID As Byte, ByVal attach As Boolean)
        If attach Then
            AddHandler addScheduleItemForManagedCPP.Instance(tunerFriendlyID).AddTunerAction, AddressOf OnAddTunerAction
        Else
            RemoveHandler addScheduleItemForManagedCPP.Instance(tunerFriendlyID).AddTunerAction, AddressOf OnAddTunerAction
        End If
    End Sub

    Protected Sub OnAddTunerAction(ByVal sender As Object, ByVal e As EventArgs)
        LnLog("OnAddTunerAction...")
        ' The sender must be a TunerScheduleItem, or the cast throws.
        Dim tunerScheduleItem As TunerScheduleItem = CType(sender, TunerScheduleItem)
        ' Actions addressed to another tuner are ignored, so this handler can be attached to
        ' sources for any tuner.
        If Not tunerScheduleItem.tunerFriendlyID = TunerActionQueue.TunerFriendlyID Then
            'skip that
        Else
            ' Any DVB-T scan item is dropped before a new action is handled. A live preview is
            ' dropped unless the incoming action is a capture schedule, so only schedules can sit
            ' alongside a preview.
            TunerActionQueue.ItemQueue.RemoveAll(Function(p1 As Tuner) p1.IsScanDVBT = True)
            If Not tunerScheduleItem.m_tuner.IsTunerAction_START_CAPTURE_SCHEDULE() Then
                TunerActionQueue.ItemQueue.RemoveAll(Function(p1 As Tuner) p1.Action = TunerActions.PREVIEW_LIVE_STREAM)
            End If

            ' Sorts and saves only when a genuinely new plain item was appended. Replacements and
            ' event-raising cases return False and are not saved here.
            If CheckAndAddAItemToQueue(tunerScheduleItem.m_tuner) Then
                TunerActionQueue.Sort(New DVRTunerScheduleStartTimeComparer())
                SaveFile()
            End If
        End If
        LogLn("OnAddTunerAction done.")
    End Sub

    ''' <summary>
    ''' Returns True only for a new, unexpired item that neither has a valid SBE profile nor is in
    ''' TUNER_FAILED. Such items are appended and also raise no event. A new item whose start time
    ''' has expired is dropped without using up an ID.
    ''' </summary>
    Protected Function CheckAndAddAItemToQueue(ByVal value As Tuner) As Boolean
        SyncLock _syncLockObj
        SyncLock itemAddSyncLock
            CheckAndAddAItemToQueue = False
            AssertNotNull(value, "value")
            ' The ID is stamped before the Contains check, so a replaced existing item also
            ' carries the current counter value.
            value.ID = ID
            If Not Contains(value) Then
                If value.IsScheduleStartTimeExpired Then
                    'do nothing!
                Else
                    LnLog("A new item. ID: " & value.ID.ToString & ", " & value.StartTime)
                    Add(value)
                    Interlocked.Increment(ID)

                    If value.IsValidSBEProfile() Then
                        Log("new item: " & value.ToString())
                        OnValidSBEProfileUpdated(value)
                    ElseIf value.IsTunerStatus_TUNER_FAILED Then
                        OnActionItemFailed(value)
                    Else
                        CheckAndAddAItemToQueue = True
                    End If
                End If

            Else
                LnLog("A old item. ID: " & vbNewLine & value.ToString())
                ' Swaps the stored instance for the incoming one at the same position, then acts
                ' on the new Status.
                TunerActionQueue(TunerActionQueue.ItemQueue.IndexOf(value)) = value
                ' Each status raises at most one event, and only if the item's own state checks
                ' agree. Statuses not listed here do nothing.
                Select Case value.Status
                    Case TunerWorkStates.TUNER_START_PREVIEWING
                        If value.IsValidSBEProfile AndAlso value.IsTunerAction_START_PREVIEW Then OnValidSBEProfileUpdated(value)
                    Case TunerWorkStates.TUNER_CAPTURING_IN_PROGRESS
                        If value.IsValidSBEProfile AndAlso value.IsValidOutputFile Then OnAddNewCapturedItem(value)
                    Case TunerWorkStates.TUNER_CAPTURING_INITIALISED
                        If value.IsTunerScheduleCapturingInitialised Then OnScheduleItemInitialized(value)
                    Case TunerWorkStates.TUNER_CAPTURING_STARTED
                        If value.IsValidSBEProfile AndAlso value.IsTunerScheduleCapturingStarted Then OnValidSBEProfileUpdated(value)
                    Case TunerWorkStates.TUNER_SCAN_DVBT_MIDDLE, TunerWorkStates.TUNER_SCAN_DVBT_DONE
                        If value.IsScanDVBTDone Then OnScanDVBTDone(value)
                    Case TunerWorkStates.TUNER_FAILED, TunerWorkStates.TUNER_CAPTURING_FAILED
                        OnActionItemFailed(value)
                    Case TunerWorkStates.DONE, TunerWorkStates.TUNER_DISPOSING
                        OnActionItemDisposed()
                    Case TunerWorkStates.NONE, TunerWorkStates.TUNER_CAPTURING_PAUSED, TunerWorkStates.TUNER_STARTING_STOPPING
                        Log("Do nothing")
                End Select
            End If
        End SyncLock
        End SyncLock
    End Function

    ''' <summary>
    ''' The helpers below wrap the item with this queue's tuner ID, so handlers can tell which tuner
    ''' raised the event.
    ''' </summary>
    Protected Sub OnScanDVBTDone(ByVal tunerItem As Tuner)
        Dim args As New TunerScheduleItem With {.m_tuner = tunerItem, .tunerFriendlyID = TunerActionQueue.TunerFriendlyID}
        RaiseEvent ActionItemScanDVBTDone(args, EventArgs.Empty)
    End Sub

    Protected Sub OnActionItemFailed(ByVal tunerItem As Tuner)
        ' Failures are reported only up to 500 ms after the item's stop time. With a stop at
        ' 20:00:00.000, a failure at 20:00:00.400 is raised, but one at 20:00:01 is only logged.
        If Now > tunerItem.StopTimeValue().AddMilliseconds(500) Then
            Log("passed stop time, no ActionItemFailed event was raised.")
        Else
            Dim args As New TunerScheduleItem With {.m_tuner = tunerItem, .tunerFriendlyID = TunerActionQueue.TunerFriendlyID}
            RaiseEvent ActionItemFailed(args, EventArgs.Empty)
        End If
    End Sub

    Protected Overridable Sub OnValidSBEProfileUpdated(ByVal tunerItem As Tuner)
        Dim args As New TunerScheduleItem With {.m_tuner = tunerItem, .tunerFriendlyID = TunerActionQueue.TunerFriendlyID}
        RaiseEvent UpdateValidSBEProfile(args, EventArgs.Empty)
    End Sub

    Protected Overridable Sub OnAddNewCapturedItem(ByVal tunerItem As Tuner)
        Log("OutputFile updated!" & tunerItem.ToString())
        Dim args As New TunerScheduleItem With {.m_tuner = tunerItem, .tunerFriendlyID = TunerActionQueue.TunerFriendlyID}
        RaiseEvent AddedCaptureItem(args, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Deletes the recordings of items flagged as deleted from this tuner's capture directory,
    ''' except for external items, then drops those items and saves with owner NONE. If any deletion
    ''' throws, the exception is logged and RemoveAll is skipped, so the flagged items stay queued.
    ''' </summary>
    Protected Sub OnActionItemDisposed()
        Try
            LnLog("OnActionItemDisposed...")
            Dim itemsToDelete As List(Of Tuner) = TunerActionQueue.ItemQueue.FindAll(Function(p1 As Tuner) p1.IsTunerRecordingDeleted)
            For Each tuner As Tuner In itemsToDelete
                If Not tuner.IsExternalItem() Then
                    Dim file As New IO.FileInfo(IO.Path.Combine(DirectShowUtils.Instance().GetTunerCaptureDiretory(Me.TunerFriendlyID).FullName, tuner.OutputFile))
                    file.Delete()
                End If
            Next
            Dim removedItemCount As Integer = TunerActionQueue.ItemQueue.RemoveAll(Function(p1 As Tuner) p1.IsTunerRecordingDeleted)
            If removedItemCount > 0 Then
                SaveFile(DVR_STAKEHOLDER.NONE)
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Protected Sub OnScheduleItemInitialized(ByVal tunerItem As Tuner)
        ' The initialized event is raised only before the item's stop time.
        If Now < tunerItem.StopTimeValue Then
            Dim args As New TunerScheduleItem With {.m_tuner = tunerItem, .tunerFriendlyID = TunerActionQueue.TunerFriendlyID}
            RaiseEvent ScheduleItemInitialized(args, EventArgs.Empty)
        Else
            Log("passed stop, no ActionItemFailed event.")
        End If
    End Sub

    ''' <summary>
    ''' Replaces the stored instance if it is found, and saves in either case.
    ''' </summary>
    Public Sub MarkItemFinished(ByVal value As Tuner, ByVal success As Boolean)
        SyncLock _syncLockObj
            Dim index As Integer = TunerActionQueue.IndexOf(value)
            If index > -1 Then
                'already there
                TunerActionQueue(index) = value
            End If
            SaveFile()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Reconciles the local queue with an incoming list. It drops local items that are missing from
    ''' that list and blanks the SBEProfile of local items reporting a valid one. It then hands at
    ''' most one changed item to CheckAndAddAItemToQueue. Other status differences are picked up by
    ''' later calls.
    ''' </summary>
    Public Sub SyncAndUpdateQueueByTuner(ByVal tunerFriendlyID As Byte, ByVal newCIList As ICollection(Of Tuner))
        SyncLock _syncLockObj
            Dim updatedItemToProcess As List(Of Tuner) = newCIList.ToList
            updatedItemToProcess.Sort(New DVRTunerScheduleStartTimeComparer())
            AssertNotNull(updatedItemToProcess, "values")

            ' Afterwards every local item has an equal entry in updatedItemToProcess. Contains and
            ' IndexOf use the same equality, so the lookup below always finds it.
            Dim numDeleted As Int32 = TunerActionQueue.ItemQueue.RemoveAll(Function(p1 As Tuner) Not updatedItemToProcess.Contains(p1))
            Dim localItemToProcess As IList(Of Tuner) = TunerActionQueue.ItemQueue.FindAll(Function(p1 As Tuner) p1.IsValidSBEProfile())
            If Not IsNothing(localItemToProcess) Then
                For Each localItem As Tuner In localItemToProcess
                    localItem.SBEProfile = String.Empty
                Next
            End If

            Dim itemToProcess As Tuner = Nothing
            localItemToProcess = TunerActionQueue.ItemQueue.FindAll(Function(p1 As Tuner) Not p1.IsTunerCapturingDone2)
            If Not IsNothing(localItemToProcess) Then
                For Each localItem As Tuner In localItemToProcess
                    ' Takes the incoming copy of the first unfinished local item whose status
                    ' differs. For example, local A in TUNER_CAPTURING_INITIALISED and remote A in
                    ' TUNER_CAPTURING_STARTED selects remote A and stops the search.
                    Dim remoteItem As Tuner = updatedItemToProcess(updatedItemToProcess.IndexOf(localItem))
                    If Not remoteItem.Status = localItem.Status Then
                        itemToProcess = remoteItem
                        Exit For
                    End If
                Next
            Else
                Log("All local items are done.")
            End If

            If Not IsNothing(itemToProcess) Then
                ' The incoming copy is what gets stored, so any of its other field changes replace
                ' the local ones too.
                If CheckAndAddAItemToQueue(itemToProcess) Then
                    TunerActionQueue.Sort(New DVRTunerScheduleStartTimeComparer())
                    SaveFile()
                End If
            Else
                Log("Foud no itemToProcess!")
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Writes the whole queue for this tuner. The default owner is TUNER_WATCH_FOLDER, and only
    ''' OnActionItemDisposed passes NONE.
    ''' </summary>
    Protected Overridable Sub SaveFile(Optional ByVal owner As DVR_STAKEHOLDER = DVR_STAKEHOLDER.TUNER_WATCH_FOLDER)
        SyncLock _syncLockObj
            CalbeVex.Instance().WriteXmlDVRTunerAction(TunerActionQueue, owner, TunerFriendlyID)
        End SyncLock
    End Sub

    Protected Sub AssertNotNull(ByVal obj As Object, ByVal name As String)
        If obj Is Nothing Then Throw New ArgumentNullException(name)
    End Sub

    Protected Overridable Sub LogException(ByVal ex As Exception)
        ' The logging helpers prefix every message with the tuner, for example "[T3] ". The LnLog
        ' and LogLn variants bracket the start and end of an operation.
        Logger.Log("[T" & TunerFriendlyID.ToString() & "] " & ex.ToString())
    End Sub

    Protected Overridable Sub LnLog(ByVal msg As String)
        Logger.LnLog("[T" & TunerFriendlyID.ToString() & "] " & msg)
    End Sub

    Protected Overridable Sub Log(ByVal msg As String)
        Logger.Log("[T" & TunerFriendlyID.ToString() & "] " & msg)
    End Sub

    Protected Overridable Sub LogLn(ByVal msg As String)
        Logger.LogLn("[T" & TunerFriendlyID.ToString() & "] " & msg)
    End Sub

    ''' <summary>
    ''' The collection members here and in the region below work on ItemQueue without taking either
    ''' lock.
    ''' </summary>
    Public Sub CopyTo(array() As OBLETRA.TunerConfig.Tuner, arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of OBLETRA.TunerConfig.Tuner).CopyTo
        TunerActionQueue.ItemQueue.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property Count As Integer Implements System.Collections.Generic.ICollection(Of OBLETRA.TunerConfig.Tuner).Count
        Get
            Return TunerActionQueue.ItemQueue.Count
        End Get
    End Property

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return TunerActionQueue.ItemQueue.GetEnumerator()
    End Function

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of OBLETRA.TunerConfig.Tuner) Implements System.Collections.Generic.IEnumerable(Of OBLETRA.TunerConfig.Tuner).GetEnumerator
        Return TunerActionQueue.ItemQueue.GetEnumerator()
    End Function

    Public Function IsScheduleItemMostRecent(ByVal scheduledItem As Tuner, ByVal tunerFriendlyID As Byte) As Boolean
        ' Span is start minus now, so it is negative for items that have already started.
        Dim span As TimeSpan = New TimeSpan(scheduledItem.StartTimeValue.Ticks - Now.Ticks)
        Select Case span.TotalSeconds
            ' Anything starting within 10 seconds, or already started, counts as most recent.
            Case Is <= 10
                Return True
            Case Else
                ' In the sorted queue, this is the earliest item starting more than 5 seconds from
                ' now.
                Dim nextItemToRecord As Tuner = TunerActionQueue.Find(Function(p1 As Tuner) p1.StartTimeValue > Now.AddSeconds(5))
                ' Returns False only if such an item exists, the given tuner ID matches this
                ' queue, and it is a different object (reference check with Is). For example, with
                ' the scheduled item due in 60 s and another item due in 30 s, the result is
                ' False.
                If Not IsNothing(nextItemToRecord) AndAlso Me.TunerFriendlyID = tunerFriendlyID AndAlso Not nextItemToRecord Is scheduledItem Then
                    'get next item
                    Log("Found a more recent item: " & nextItemToRecord.ToString & " on T" & tunerFriendlyID.ToString)
                    Return False
                Else
                    'no next item, do nothing and let it record to the end.
                    Log("No next item!")
                    Return True
                End If
        End Select
    End Function

    Public Function GetActionItem(ByVal outputFileName As String) As Tuner
        ' Exact, case-sensitive match on OutputFile. Returns Nothing when there is no match.
        Return TunerActionQueue.Find(Function(p1 As Tuner) p1.OutputFile.Equals(outputFileName))
    End Function

    Public Function GetLastScheduledActionItem() As Tuner
        Dim itemToReturn As Tuner = Nothing
        ' Excludes previews and stop actions. Because the queue is sorted, Last is the
        ' latest-starting remaining item.
        Dim items As List(Of Tuner) = TunerActionQueue.ItemQueue.FindAll(Function(p1 As Tuner) Not (p1.Action = TunerActions.PREVIEW_LIVE_STREAM OrElse p1.Action = TunerActions.STOP_CAPTURE_SCHEDULE))
        If Not IsNothing(items) AndAlso items.Count > 0 Then itemToReturn = items.Last()
        Return itemToReturn
    End Function

    Public Function GetCapturedItems() As IList(Of Tuner)
        ' Keeps the non-preview items that have a valid output file.
        Return TunerActionQueue.ItemQueue.FindAll(Function(p1 As Tuner) Not (p1.Action = TunerActions.PREVIEW_LIVE_STREAM OrElse Not p1.IsValidOutputFile))
    End Function

    Public Function GetScheduleItemsAlpha() As Tuner
        Dim itemToReturn As Tuner = Nothing
        ' First schedule item that is about to start or has just started. Returns Nothing if there
        ' is none.
        Dim items As List(Of Tuner) = TunerActionQueue.ItemQueue.FindAll(Function(p1 As Tuner) p1.IsTunerAction_START_CAPTURE_SCHEDULE AndAlso (p1.IsTunerScheduleCapturingStartSoon OrElse p1.IsTunerScheduleCapturingJustStarted))
        If Not IsNothing(items) AndAlso items.Count > 0 Then itemToReturn = items.First()
        Return itemToReturn
    End Function

    Public Function GetScheduleItems_ComingSoon() As Tuner
        Dim itemToReturn As Tuner = Nothing
        Dim items As List(Of Tuner) = TunerActionQueue.ItemQueue.FindAll(Function(p1 As Tuner) p1.IsTunerAction_START_CAPTURE_SCHEDULE AndAlso p1.IsTunerScheduleCapturingStartSoon())
        If Not IsNothing(items) AndAlso items.Count > 0 Then itemToReturn = items.First()
        Return itemToReturn
    End Function

    Public Function GetNextScheduleItem() As Tuner
        Dim itemToReturn As Tuner = Nothing
        ' In start-time order, this is the earliest schedule that has not begun.
        Dim items As List(Of Tuner) = TunerActionQueue.ItemQueue.FindAll(Function(p1 As Tuner) p1.IsTunerAction_START_CAPTURE_SCHEDULE AndAlso Now < p1.StartTimeValue())
        If Not IsNothing(items) AndAlso items.Count > 0 Then itemToReturn = items.First()
        Return itemToReturn
    End Function

    Public Function GetScheduledItems() As IList(Of Tuner)
        ' Includes schedules whose start has not expired, plus any item whose scheduled capture
        ' has started, whatever its action.
        Return TunerActionQueue.ItemQueue.FindAll(Function(p1 As Tuner) (p1.IsTunerAction_START_CAPTURE_SCHEDULE AndAlso Not p1.IsScheduleStartTimeExpired) OrElse p1.IsTunerScheduleCapturingStarted())
    End Function

    Public Function GetItemWithValidSBEProfile() As Tuner
        Dim itemToReturn As Tuner = TunerActionQueue.ItemQueue.Find(Function(p1 As Tuner) p1.IsValidSBEProfile())
        If IsNothing(itemToReturn) Then Log("Found no items with valid SBE profile!")
        Return itemToReturn
    End Function

    Public Function GetManualCapturingItem() As Tuner
        Return TunerActionQueue.ItemQueue.Find(Function(p1 As Tuner) p1.IsTunerManualCapturingStarted())
    End Function

    Public Function GetScheduleCapturingItem() As Tuner
        Return TunerActionQueue.ItemQueue.Find(Function(p1 As Tuner) (p1.IsTunerScheduleCapturingInitialised OrElse p1.IsTunerScheduleCapturingStarted()))
    End Function

    Public Function GetDVBTScanItem() As Tuner
        Return TunerActionQueue.ItemQueue.Find(Function(p1 As Tuner) p1.IsScanDVBTInTheMiddle())
    End Function

    Public Function GetUpdatedTunerActionItem(ByVal lviTunerItem As Tuner) As Tuner
        ' The argument must be in the queue. Otherwise IndexOf returns -1 and the indexer throws
        ' ArgumentOutOfRangeException.
        Return TunerActionQueue.ItemQueue(TunerActionQueue.ItemQueue.IndexOf(lviTunerItem))
    End Function

    Public Function RemoveActionItem(ByVal itemToRemove As Tuner) As Boolean
        LnLog("RemoveActionItem...")
        ' Returns False for Nothing. The file is rewritten only when something was actually
        ' removed.
        RemoveActionItem = False
        If IsNothing(itemToRemove) Then Return False

        Dim actionItemRemoved As Boolean = Remove(itemToRemove)

        If actionItemRemoved Then
            Me.SaveFile()
        End If

        Return actionItemRemoved
    End Function

    Public Function UpdateActionItem(ByVal itemToUpdate As Tuner, ByVal newStatus As TunerWorkStates) As Boolean
        Try
            LnLog("UpdateActionItem...")
            UpdateActionItem = False
            If IsNothing(itemToUpdate) Then Return False

            ' Changes the stored instance, not the argument. If the item is missing, the -1 index
            ' throws, which is logged and returns False.
            TunerActionQueue.ItemQueue(TunerActionQueue.ItemQueue.IndexOf(itemToUpdate)).Status = newStatus
            Me.SaveFile()
            Return True
        Catch ex As Exception
            LogException(ex)
            Return False
        End Try
    End Function

    Public Function RemoveActionItems(ByVal itemsToRemove As IList(Of Tuner)) As Boolean
        LnLog("RemoveActionItems...")
        RemoveActionItems = False
        If IsNothing(itemsToRemove) Then Return False

        Dim actionItemsRemoved As Boolean = False
        For Each item As Tuner In itemsToRemove
            ' Or, not OrElse, so Remove runs for every item even after an earlier success. The
            ' file is saved once at the end.
            actionItemsRemoved = actionItemsRemoved Or Remove(item)
        Next
        If actionItemsRemoved Then
            Me.SaveFile()
        End If

        Return actionItemsRemoved
    End Function

    Public Sub UpdateVideoTitle(ByVal outputFileName As String, ByVal newTitle As String)
        ' Does nothing if no item has that output file name.
        Dim item As Tuner = TunerActionQueue.Find(Function(p1 As Tuner) p1.OutputFile.Equals(outputFileName))
        If IsNothing(item) Then
        Else
            item.Title = newTitle
            Me.SaveFile()
        End If
    End Sub

    Public Function IsTunerSupportExternalInput() As Boolean
        Return DirectShowUtils.Instance.TunerSupportExternalInput(Me.GetTunerName())
    End Function

    Public Function GetTunerDisplayName() As String
        ' TunerDisplayName must be the name of a CV_TUNER member, or Enum.Parse throws.
        Return DirectShowUtils.Instance.GetTunerDisplayName(CType([Enum].Parse(GetType(CV_TUNER), TunerDisplayName), CaptureAndConvert.CV_TUNER))
    End Function

    Public Function GetTunerName() As CV_TUNER
        Return (CType(System.Enum.Parse(GetType(CV_TUNER), Me.TunerDisplayName), CaptureAndConvert.CV_TUNER))
    End Function

    ''' <summary>
    ''' Detaches the record-control events and empties this tuner's singleton slot, so the next
    ''' Instance call builds a fresh queue. The queue is not saved here.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        LnLog("ActionQueue.Disposing... " & Me.disposedValue.ToString())
        If Not Me.disposedValue Then
            If disposing Then
                CDVRRecordControl.Instance(TunerFriendlyID).SetActionQueueEvents(TunerFriendlyID, False)
                If Not IsNothing(_instance) AndAlso Not IsNothing(_instance(TunerFriendlyID - 1)) Then
                    _instance(TunerFriendlyID - 1) = Nothing
                    LnLog(String.Format("ActionQueue.Instance[{0}] is removed. ", TunerFriendlyID.ToString()))
                End If
            End If
        End If
        ' Set even on a repeated call, so later calls skip the cleanup and only log.
        Me.disposedValue = True
    End Sub
#Region " IDisposable Support "
    Private disposedValue As Boolean ' To detect redundant calls

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "ICollection(Of T) Interface"
    Public Sub Add(ByVal item As Tuner) Implements System.Collections.Generic.ICollection(Of OBLETRA.TunerConfig.Tuner).Add
        ' Appends without sorting, assigning an ID or saving. Callers such as
        ' CheckAndAddAItemToQueue do those steps themselves.
        TunerActionQueue.ItemQueue.Add(item)
    End Sub

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of OBLETRA.TunerConfig.Tuner).Clear
        ' Empties memory only. The file keeps its contents until the next SaveFile.
        TunerActionQueue.ItemQueue.Clear()
    End Sub

    Public Function Contains(ByVal item As Tuner) As Boolean Implements System.Collections.Generic.ICollection(Of OBLETRA.TunerConfig.Tuner).Contains
        Return TunerActionQueue.ItemQueue.Contains(item)
    End Function

    Public Overloads Function Remove(ByVal item As Tuner) As Boolean Implements System.Collections.Generic.ICollection(Of OBLETRA.TunerConfig.Tuner).Remove
        Return TunerActionQueue.ItemQueue.Remove(item)
    End Function
#End Region
End Class

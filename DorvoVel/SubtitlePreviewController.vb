' Drives a subtitle preview by polling a player on a thread-pool timer and publishing the subtitle
' text that covers the current play position. StartMonitoring registers a repeating wait, and each
' timeout runs WaitForMonitorCallbackOrTimeout. That callback walks the subtitle rows from the
' last matched index toward the play position, writes the row's Content (or an empty string in a
' gap) into State.Message, and sets hdlSignal. A mutex serializes that walk with replacement of
' the player or the subtitle data, and StopMonitoring and Dispose remove the registration.
Option Explicit On
Option Strict On
Imports FenviNor
Imports DorvoVel.PlayerControl

Friend Class SubtitlePreviewController : Inherits CvController : Implements ICvPlayerController


#Region "Constants"

    ''' <summary>
    ''' Timeout in milliseconds for the repeating thread-pool wait, and also the longest time a tick
    ''' waits for the mutex before skipping.
    ''' </summary>
    Private Const DEFAULT_SUBTITLE_UPDATE_INTERVAL As Long = 61

#End Region

#Region "Private Variables"

    ''' <summary>
    ''' Row found on the previous tick and the start of the next search, so a steadily playing
    ''' position usually needs only a step or two; -1 means there is no row to look at.
    ''' </summary>
    Private intCntDrIndex As Integer = -1
    Private cntDsSubtitle As CvSubtitleSet = Nothing
    ''' <summary>
    ''' Passed as the callback state; the callback never reads it.
    ''' </summary>
    Private cntProgState As New Object
    Private cntPlayer As CvPlayer = Nothing
    Private cntProgRegWaitHandle As Threading.RegisteredWaitHandle = Nothing
    ''' <summary>
    ''' The thread pool waits on this event; a signal runs the callback with blIsTimeout False,
    ''' which returns at once, so only timeouts do work.
    ''' </summary>
    Private cntProgSignalHandle As New Threading.AutoResetEvent(False)
    ''' <summary>
    ''' Message carries the subtitle text currently due, exposed through State.
    ''' </summary>
    Private cntState As New CvEventArgs
    ''' <summary>
    ''' Named after the runtime type name, so it is a named system mutex shared by every object that
    ''' opens that name.
    ''' </summary>
    Private mutProcess As New Threading.Mutex(False, Me.GetType.Name)

#End Region

#Region "Constructor"

    Friend Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "IDisposable Support"

    Public Overrides Sub Dispose()
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The registration is removed before the event it waits on is closed, and any
        ' callback still running is waited for before the mutex and event go away.
        If cntProgRegWaitHandle IsNot Nothing Then
            Using hdlUnregistered As New Threading.ManualResetEvent(False)
                If cntProgRegWaitHandle.Unregister(hdlUnregistered) Then hdlUnregistered.WaitOne()
            End Using
        End If
        ' Closed only after the registration is gone, so the pool no longer waits on it.
        If cntProgSignalHandle IsNot Nothing Then cntProgSignalHandle.Close()
        cntDsSubtitle = Nothing
        DisconnectFromPlayer()
        If mutProcess IsNot Nothing Then mutProcess.Close()
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "Internal properties"

    Friend ReadOnly Property State() As CvEventArgs
        Get
            Return cntState
        End Get
    End Property

    Friend Property MainPlayer() As CvPlayer Implements ICvPlayerController.MainPlayer
        Get
            Return cntPlayer
        End Get
        Set(ByVal value As CvPlayer)
            ConnectToPlayer(value)
        End Set
    End Property

    Friend Property Data() As CvSubtitleSet
        Get
            Return cntDsSubtitle
        End Get
        Set(ByVal value As CvSubtitleSet)
            ' Taken so the subtitle set cannot be swapped while a tick is walking its rows.
            mutProcess.WaitOne()
            cntDsSubtitle = value
            mutProcess.ReleaseMutex()
        End Set
    End Property

#End Region

#Region "Internal functions"

    Friend Sub StartMonitoring()
        Try
            ' Removing any earlier registration first keeps repeated starts from leaving two
            ' periodic callbacks running.
            UnregisterMonitorWait()
            RegisterMonitorWait()
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while starting monitoring.", "{9DC8C171-378C-4f81-9FC9-72AF7FD2E717}")
        End Try
    End Sub

    Friend Sub StopMonitoring()
        Try
            UnregisterMonitorWait()
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while stopping monitoring.", "{CD365723-2BBF-4e31-81AA-D4220A96AAFE}")
        End Try
    End Sub

#End Region

#Region "ICvPlayerController Implementation"

    Private Sub ConnectToPlayer(ByVal lpCntPlayer As CvPlayer) Implements ICvPlayerController.ConnectToPlayer
        mutProcess.WaitOne()
        cntPlayer = lpCntPlayer
        mutProcess.ReleaseMutex()
    End Sub

    Private Sub DisconnectFromPlayer() Implements ICvPlayerController.DisconnectFromPlayer
        cntPlayer = Nothing
    End Sub

#End Region

#Region "Private functions"

    Private Sub RegisterMonitorWait()
        Try
            ' With executeOnlyOnce False, the callback fires again after every timeout until
            ' Unregister is called.
            cntProgRegWaitHandle = Threading.ThreadPool.RegisterWaitForSingleObject(cntProgSignalHandle, _
                                                                                    New Threading.WaitOrTimerCallback(AddressOf WaitForMonitorCallbackOrTimeout), _
                                                                                    cntProgState, _
                                                                                    DEFAULT_SUBTITLE_UPDATE_INTERVAL, _
                                                                                    False)
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while registering monitor wait.", "{A090E9EC-8ED0-4d60-96EB-BE288A605F05}")
        End Try
    End Sub

    Private Sub UnregisterMonitorWait()
        Try
            If cntProgRegWaitHandle IsNot Nothing Then
                cntProgRegWaitHandle.Unregister(Nothing)
            End If
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while unregistering monitor wait.", "{BC1714B7-5812-458a-ABE0-A5880ED6A929}")
        End Try
    End Sub

    ''' <summary>
    ''' Clamps the search index into 0..Count-1, or sets it to -1 when there is no data or no rows;
    ''' for example, an index of 5 with 3 rows becomes 2.
    ''' </summary>
    Private Sub ValidateCurrentRowIndex()
        Try
            If cntDsSubtitle Is Nothing Then intCntDrIndex = -1 : Exit Sub
            If cntDsSubtitle.CvSubtitleItem.Rows.Count = 0 Then intCntDrIndex = -1 : Exit Sub
            If intCntDrIndex < 0 Then intCntDrIndex = 0 : Exit Sub
            If cntDsSubtitle.CvSubtitleItem.Rows.Count <= intCntDrIndex Then intCntDrIndex = cntDsSubtitle.CvSubtitleItem.Rows.Count - 1 : Exit Sub
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating current row index.", "{E4A7CDA6-A652-44c5-A69C-00C928A2BF80}")
        End Try
    End Sub

#End Region

#Region "Event handlers"

    Private Sub WaitForMonitorCallbackOrTimeout(ByVal lpState As Object, ByVal blIsTimeout As Boolean)
        Dim lngPlayPos As Long = -1

        Try
            If cntPlayer Is Nothing Or cntDsSubtitle Is Nothing Then Exit Sub
            ' A signal on the event, rather than a timeout, does no work here.
            If Not blIsTimeout Then Exit Sub    'SRC callback
            ' No lookup happens while the player is rewinding or fast-forwarding, so the last
            ' message stays as it was.
            If cntPlayer.State = CvPlayer.PlayerState.Rewinding Or cntPlayer.State = CvPlayer.PlayerState.FastForwarding Then Exit Sub

            'Processing started by player timeout
            If mutProcess.WaitOne(DEFAULT_SUBTITLE_UPDATE_INTERVAL, False) Then
                ' Reached only when the mutex was acquired within one interval; otherwise this
                ' tick is skipped and the next timeout tries again.
                Dim blIsDone As Boolean = False
                Dim blPlayPosPassed As Boolean = False
                Dim blPlayPosAdvanced As Boolean = False
                Try
                    ValidateCurrentRowIndex()
                    ' Compared directly with each row's StartTime and EndTime, so those are read
                    ' in the same 100-nanosecond units.
                    lngPlayPos = cntPlayer.CurrentPositionIn100NanoSec
                    ' Walks one row at a time toward the position. With rows [0,10] and [20,30],
                    ' starting at 0 with position 25: row 0 ends before 25, so it moves to 1, and
                    ' row 1 covers 25, so its Content is shown.
                    While (intCntDrIndex >= 0) And (intCntDrIndex < cntDsSubtitle.CvSubtitleItem.Rows.Count)
                        Dim drCntSubtitleItem As CvSubtitleSet.CvSubtitleItemRow = Nothing
                        Try
                            'Evaluate current play pos location using subtitle time
                            drCntSubtitleItem = CType(cntDsSubtitle.CvSubtitleItem.Rows.Item(intCntDrIndex), CvSubtitleSet.CvSubtitleItemRow)
                            ' A deleted row is stepped over in the direction the search is already
                            ' moving: backward once it has gone back, otherwise forward.
                            If drCntSubtitleItem.RowState = DataRowState.Deleted Then
                                'Skipping deleted rows
                                If blPlayPosPassed Then       'Moved back a row
                                    intCntDrIndex -= 1
                                ElseIf blPlayPosAdvanced Then '  Moved on to the next row
                                    intCntDrIndex += 1
                                Else
                                    intCntDrIndex += 1
                                End If
                            ElseIf drCntSubtitleItem.StartTime <= lngPlayPos And drCntSubtitleItem.EndTime >= lngPlayPos Then
                                '                Pos                In Show
                                cntState.Message = drCntSubtitleItem.Content
                                hdlSignal.Set()
                                blIsDone = True
                            ElseIf drCntSubtitleItem.StartTime > lngPlayPos Then
                                '                                  Pos Before Show
                                blPlayPosPassed = True
                                ' Position lies before this row, so the search moves back; at row
                                ' 0 the index becomes -1 and the loop ends.
                                intCntDrIndex -= 1
                            ElseIf drCntSubtitleItem.EndTime < lngPlayPos Then
                                '                                                 Pos After show
                                blPlayPosAdvanced = True
                                intCntDrIndex += 1
                            End If

                            '... Blank out subtitle for interval between subtitle rows
                            If blPlayPosAdvanced And blPlayPosPassed Then
                                cntState.Message = String.Empty
                                hdlSignal.Set()
                                blIsDone = True
                            End If
                            If blIsDone Then Exit While
                        Catch ex As Threading.ThreadAbortException
                            Throw ex
                        Catch ex As System.Data.DeletedRowInaccessibleException
                            ' AcceptChanges drops the rows marked Deleted, and because the index
                            ' is unchanged the same position is read again on the next pass.
                            cntDsSubtitle.CvSubtitleItem.AcceptChanges()
                        Catch ex As Exception
                            Throw ex
                        End Try
                    End While

                    ' The index ran off either end (position before the first row or after the
                    ' last) without a match, so the preview is cleared.
                    If Not blIsDone Then
                        cntState.Message = String.Empty
                        hdlSignal.Set()
                    End If
                Catch ex As Threading.ThreadAbortException
                    Throw ex
                Catch ex As Exception
                    CvLog.RecordMessage(ex, "Error occurred while handling monitor timeout event.", "{5C4467DD-5DD6-4694-A35E-F8CC2241878C}")
                Finally
                    ' Released in Finally on the same pool thread that acquired it, since a mutex
                    ' must be released by its owning thread, even when the walk throws.
                    mutProcess.ReleaseMutex()
                End Try
            End If
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling monitor callback or time out event.", "{33B6C663-C1CE-487b-93CA-2D22DA10B34A}")
        End Try
    End Sub

#End Region

End Class

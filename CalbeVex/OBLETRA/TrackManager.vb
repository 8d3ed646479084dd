Imports System.Threading

Namespace OBLETRA

    ''' <summary>
    ''' A remotely hosted registry of tracks keyed by ID; CreateProvider registers tracks, listeners
    ''' are read back by ID or all at once, and TrackAdded subscribers are told on pool threads.
    ''' </summary>
    Public Class TrackManager
        Inherits System.MarshalByRefObject

        ''' <summary>
        ''' The signature of TrackAdded: the manager as sender and the new track's ID.
        ''' </summary>
        Delegate Sub TrackDelegate(ByVal sender As Object, ByVal id As Guid)

        ''' <summary>
        ''' Maps Guid to Track; every access is under SyncLock Me.
        ''' </summary>
        Private _tracks As New Hashtable

        Public Overloads Function CreateProvider(ByVal name As String, ByVal kind As String, Optional ByVal minValue As Integer = 0, _
            Optional ByVal maxValue As Integer = 100, _
            Optional ByVal value As Integer = 0, _
            Optional ByVal status As String = "", _
            Optional ByVal uri As String = "") As ITrackProvider
            Dim task As New Track(name, kind, minValue, maxValue, value)
            ' No StatusChanged subscribers exist yet, so setting a status here notifies no one.
            task.Status = status
            task.Uri = uri

            ' Subscribing to Disposed and registering happen under one lock; a fresh Guid keeps
            ' Hashtable.Add from meeting a duplicate key.
            SyncLock Me
                AddHandler task.Disposed, AddressOf ProviderDisposed
                _tracks.Add(task.ID, task)
            End SyncLock

            ' Raised outside the lock and after registration, so a handler that calls
            ' GetListenerByID finds the track.
            Me.OnTrackAdded(task.ID)

            Return task
        End Function

        ''' <summary>
        ''' Runs on a pool thread when a track is disposed; removing an ID that is already gone does
        ''' nothing.
        ''' </summary>
        Private Sub ProviderDisposed(ByVal sender As Object, ByVal e As EventArgs)
            SyncLock Me
                _tracks.Remove(CType(sender, Track).ID)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Returns a fixed string and touches no state.
        ''' </summary>
        Public Overloads Function Echo() As String
            Return "echo"
        End Function


        Private Structure TrackAddedEventInfo
            Public Invocation As TrackDelegate
            Public ID As Guid
        End Structure

        ''' <summary>
        ''' The handler list is read under _delegateSyncRoot, then each subscriber is queued
        ''' separately with the new ID.
        ''' </summary>
        Private Sub OnTrackAdded(ByVal id As Guid)
            Dim handlers As TrackDelegate
            SyncLock _delegateSyncRoot
                handlers = TrackAddedEvent
            End SyncLock
            If Not handlers Is Nothing Then

                Dim invocations() As System.Delegate
                invocations = handlers.GetInvocationList()

                For Each trackAddedDelegate As System.Delegate In invocations
                    Dim info As New TrackAddedEventInfo
                    info.ID = id
                    info.Invocation = CType(trackAddedDelegate, TrackDelegate)
                    ThreadPool.QueueUserWorkItem(AddressOf Me.InvokeTrackAddedEvent, info)
                Next trackAddedDelegate
            End If
        End Sub

        ''' <summary>
        ''' A subscriber that throws is removed from TrackAdded, so it gets no further notices.
        ''' </summary>
        Private Sub InvokeTrackAddedEvent(ByVal data As Object)
            Dim info As TrackAddedEventInfo = CType(data, TrackAddedEventInfo)

            Try
                info.Invocation.Invoke(Me, info.ID)
            Catch
                SyncLock _delegateSyncRoot
                    TrackAddedEvent = CType(System.Delegate.Remove(TrackAddedEvent, info.Invocation), TrackDelegate)
                End SyncLock
            End Try
        End Sub

        Private _delegateSyncRoot As New Object

        ''' <summary>
        ''' Returns an array snapshot taken under the lock; the order follows the Hashtable and is
        ''' not defined.
        ''' </summary>
        Public Function GetListeners() As ITrackListener()
            SyncLock Me
                Dim trackList As New ArrayList(_tracks.Count)
                For Each de In _tracks.Values
                    Dim track As Track = CType(de, Track)
                    trackList.Add(track)
                Next de

                Return CType(trackList.ToArray(GetType(ITrackListener)), ITrackListener())
            End SyncLock
        End Function
        ''' <summary>
        ''' An ID that is not registered, including one already disposed, yields Nothing.
        ''' </summary>
        Public Function GetListenerByID(ByVal id As Guid) As ITrackListener
            SyncLock Me
                Return CType(_tracks(id), ITrackListener)
            End SyncLock
        End Function
        Public Event TrackAdded As TrackDelegate

        ' prevent the remoting lifetime service disposing our objects
        Public Overrides Function InitializeLifetimeService() As Object

            Dim lease As System.Runtime.Remoting.Lifetime.ILease _
               = CType(MyBase.InitializeLifetimeService(), System.Runtime.Remoting.Lifetime.ILease)
            If lease.CurrentState = System.Runtime.Remoting.Lifetime.LeaseState.Initial Then
                ' A zero initial lease time means the lease never expires, so the manager stays
                ' alive for as long as its host does.
                lease.InitialLeaseTime = TimeSpan.Zero
            End If
            Return lease
        End Function

    End Class

    Public Class TrackManagerAccessor
        Private Shared _manager As TrackManager

        ''' <summary>
        ''' Every read calls Activator.GetObject and returns a new proxy; an empty or Nothing url
        ''' falls back to the trackManagerUri app setting.
        ''' </summary>
        Public Shared ReadOnly Property Manager(Optional ByVal url As String = "") As TrackManager
            Get
                If url Is Nothing OrElse url Is String.Empty Then
                    url = System.Configuration.ConfigurationSettings.AppSettings("trackManagerUri")
                End If
                Return CType(Activator.GetObject(GetType(TrackManager), url), TrackManager)
            End Get
        End Property
    End Class

End Namespace

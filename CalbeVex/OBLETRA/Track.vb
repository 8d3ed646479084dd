Imports System.Threading
Imports System.Runtime.Remoting.Lifetime

Namespace OBLETRA

    ''' <summary>
    ''' A tracked item that remote clients reach through a proxy; setters update state, and
    ''' notifications go to subscribers on thread-pool threads.
    ''' </summary>
    Friend Class Track
        Inherits System.MarshalByRefObject
        Implements ITrackProvider
        Implements ITrackListener
        Implements System.IDisposable

        ''' <summary>
        ''' The values are stored as given, with no check that min is at most max or that value lies
        ''' between them; ID and start time come from the field initializers.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal category As String, ByVal minValue As Integer, ByVal maxValue As Integer, ByVal value As Integer)
            _name = name
            _category = category
            _minValue = minValue
            _maxValue = maxValue
            _value = value
        End Sub

        ' prevent the remoting lifetime service disposing our objects
        Public Overrides Function InitializeLifetimeService() As Object
            ' Lease times can only be set while the lease is still Initial, so later calls return
            ' the existing lease unchanged.
            Dim lease As ILease = CType(MyBase.InitializeLifetimeService(), ILease)
            If lease.CurrentState = LeaseState.Initial Then
                ' The object lives two days after activation, and each remote call extends its
                ' lease to at least one day.
                lease.InitialLeaseTime = TimeSpan.FromDays(2)
                lease.RenewOnCallTime = TimeSpan.FromDays(1)
            End If
            Return lease
        End Function


        ''' <summary>
        ''' A new Guid per instance; TrackManager and TrackView both key on it.
        ''' </summary>
        Private _id As Guid = Guid.NewGuid()
        Public ReadOnly Property ID() As Guid Implements ITrackListener.ID
            Get
                Return _id
            End Get
        End Property
        Private _name As String
        Public ReadOnly Property Name() As String Implements ITrackListener.Name
            Get
                Return _name
            End Get
        End Property

        Private _category As String
        ''' <summary>
        ''' Exposed to listeners as Category.
        ''' </summary>
        Public ReadOnly Property Kind() As String Implements ITrackListener.Category
            Get
                Return _category
            End Get
        End Property

        Private _minValue As Integer
        Public ReadOnly Property MinValue() As Integer Implements ITrackListener.MinValue
            Get
                Return _minValue
            End Get
        End Property

        Private _maxValue As Integer
        Public ReadOnly Property MaxValue() As Integer Implements ITrackListener.MaxValue
            Get
                Return _maxValue
            End Get
        End Property

        Private _value As Integer
        ''' <summary>
        ''' Writable for the owner, while listeners read it through the private ValueAsInt; Changed
        ''' is queued only when the new value differs, so writing the same number raises nothing.
        ''' </summary>
        Public Overloads Property Value() As Integer
            Get
                Return _value
            End Get
            Set(ByVal Value As Integer)
                If Not Object.Equals(_value, Value) Then
                    _value = Value
                    Me.OnChanged()
                End If
            End Set
        End Property
        Private Overloads ReadOnly Property ValueAsInt() As Integer Implements ITrackListener.Value
            Get
                Return _value
            End Get
        End Property

        ''' <summary>
        ''' Defaults to construction time; neither this setter nor the Duration setter raises an
        ''' event, so views pick up changes only on the next Changed or StatusChanged.
        ''' </summary>
        Private _startTime As Date = Date.Now

        Public Overloads Property StartTime() As Date
            Get
                Return _startTime
            End Get
            Set(ByVal Value As Date)
                If Not Object.Equals(_startTime, Value) Then
                    _startTime = Value
                End If
            End Set
        End Property
        Private Overloads ReadOnly Property StartTimeAsDate() As Date Implements ITrackListener.StartTime
            Get
                Return _startTime
            End Get
        End Property

        Private _duration As TimeSpan
        Public Overloads Property Duration() As TimeSpan
            Get
                Return _duration
            End Get
            Set(ByVal Value As TimeSpan)
                If Not Object.Equals(_duration, Value) Then
                    _duration = Value
                End If
            End Set
        End Property

        Private Overloads ReadOnly Property DurationAsDate() As TimeSpan Implements ITrackListener.Duration
            Get
                Return _duration
            End Get
        End Property

        Private _status As String
        Public Overloads Property Status() As String
            Get
                Return _status
            End Get
            Set(ByVal Value As String)
                ' String contents are compared, but Nothing and an empty string count as
                ' different, so switching between them raises StatusChanged.
                If Not Object.Equals(_status, Value) Then
                    _status = Value
                    Me.OnStatusChanged()
                End If
            End Set

        End Property
        Private Overloads ReadOnly Property StatusAsStr() As String Implements ITrackListener.Status
            Get
                Return _status
            End Get
        End Property


        Private _uri As String
        Public Overloads Property Uri() As String
            Get
                Return _uri
            End Get
            Set(ByVal Value As String)
                If Not Object.Equals(_uri, Value) Then
                    _uri = Value
                End If
            End Set
        End Property
        Private Overloads ReadOnly Property UriAsStr() As String Implements ITrackListener.Uri
            Get
                Return _uri
            End Get
        End Property

        ''' <summary>
        ''' VB backs this event with the ChangedEvent field, which the code below reads and edits
        ''' directly.
        ''' </summary>
        Public Event Changed(ByVal sender As Object, ByVal e As EventArgs) Implements ITrackListener.Changed

        ''' <summary>
        ''' Pairs one subscriber with its event's name, so a failure can be removed from the right
        ''' list.
        ''' </summary>
        Private Structure InvocationInfo
            Public invocation As EventHandler
            Public EventName As String
        End Structure

        ''' <summary>
        ''' The invocation list is copied under the lock, and each subscriber is queued as its own
        ''' work item, so the setter returns at once and a slow or unreachable handler does not hold
        ''' up the others; delivery order is not fixed and handlers may run concurrently.
        ''' </summary>
        Private Sub RaiseEventInThreadPool(ByVal handler As EventHandler, ByVal eventName As String)
            If Not handler Is Nothing Then
                Dim invocations() As System.Delegate
                SyncLock _eventSyncRoot
                    invocations = handler.GetInvocationList()
                End SyncLock

                For Each d As EventHandler In invocations
                    Dim info As New InvocationInfo
                    info.invocation = d
                    info.EventName = eventName
                    ThreadPool.QueueUserWorkItem(AddressOf Me.InvokeEvent, info)
                Next d
            End If
        End Sub

        ''' <summary>
        ''' Any exception from a handler unsubscribes it. For example, a Changed subscriber that
        ''' throws is removed from ChangedEvent and is not called again; an unknown name removes
        ''' nothing.
        ''' </summary>
        Private Sub InvokeEvent(ByVal data As Object)
            Dim info As InvocationInfo = CType(data, InvocationInfo)

            Try
                info.invocation.Invoke(Me, EventArgs.Empty)
            Catch
                SyncLock _eventSyncRoot
                    Select Case info.EventName
                        Case "Changed"
                            ChangedEvent = CType(System.Delegate.Remove(ChangedEvent, info.invocation), EventHandler)
                        Case "Disposed"
                            DisposedEvent = CType(System.Delegate.Remove(DisposedEvent, info.invocation), EventHandler)
                        Case "StatusChanged"
                            StatusChangedEvent = CType(System.Delegate.Remove(StatusChangedEvent, info.invocation), EventHandler)
                    End Select

                End SyncLock
            End Try
        End Sub

        ''' <summary>
        ''' Guards both the copying of invocation lists and the removal of failed subscribers.
        ''' </summary>
        Private _eventSyncRoot As New Object
        Protected Overridable Sub OnChanged()
            RaiseEventInThreadPool(ChangedEvent, "Changed")
        End Sub


        Public Event Disposed(ByVal sender As Object, ByVal e As EventArgs) Implements ITrackListener.Disposed

        Protected Overridable Sub OnDisposed()
            RaiseEventInThreadPool(DisposedEvent, "Disposed")
        End Sub

        Public Event StatusChanged(ByVal sender As Object, ByVal e As EventArgs) Implements ITrackListener.StatusChanged

        Protected Overridable Sub OnStatusChanged()
            RaiseEventInThreadPool(StatusChangedEvent, "StatusChanged")
        End Sub

        ''' <summary>
        ''' Only queues Disposed and clears no state, so each call raises the event again;
        ''' TrackManager drops the track when it handles it.
        ''' </summary>
        Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
            OnDisposed()
        End Sub

    End Class

End Namespace

' Keeps a table of live progress objects. Because both classes derive from MarshalByRefObject,
' they can be used across application domain or remoting boundaries. CreateProvider builds a
' Progress with a fresh Guid, subscribes to its Disposed event and stores it by ID. Disposing the
' Progress raises that event, which removes the entry. Progress exposes one value through a
' writable provider interface and a read-only listener interface, and both interfaces share the
' same Changed and Disposed events.
Namespace OBLETRA
Public Class ProgressManager
	Inherits MarshalByRefObject
	''' <summary>
	''' Keyed by provider ID. Each access to it is made while holding a lock on the manager
	''' instance.
	''' </summary>
	Private _progresses As Hashtable = New Hashtable()

	Public Function CreateProvider(ByVal name As String, ByVal kind As String, Optional ByVal minValue As Integer = 0, Optional ByVal maxValue As Integer = 100, Optional ByVal value As Integer = 0) As IProgressProvider
		Dim provider As Progress = New Progress(name, kind, minValue, maxValue, value)
		SyncLock Me
			AddHandler provider.Disposed, AddressOf ProviderDisposed
			_progresses.Add(provider.ID, provider)
		End SyncLock

		Return provider
	End Function

	Private Sub ProviderDisposed(ByVal sender As Object, ByVal e As EventArgs)
		SyncLock Me
			' Relies on sender being the disposed Progress. Hashtable.Remove does nothing when the
			' key is already gone.
			_progresses.Remove(CType(sender, IProgressProvider).ID)
		End SyncLock

	End Sub

	Public Function GetListeners(ByVal filter As String) As ITrackListener
		SyncLock Me
			Return Nothing
		End SyncLock
	End Function

	Public Function GetListenerByID(ByVal id As Guid) As ITrackListener
		SyncLock Me
			Return Nothing
		End SyncLock
	End Function
End Class

Friend Class Progress
	Inherits MarshalByRefObject
	Implements IProgressProvider, IProgressListener, System.IDisposable

	Public Sub New(ByVal name As String, ByVal kind As String, ByVal minValue As Integer, ByVal maxValue As Integer, ByVal value As Integer)
		_id = Guid.NewGuid
		_name = name
		_kind = kind
		_minValue = minValue
		_maxValue = maxValue
		_value = value
	End Sub

	Private _id As Guid
	Public ReadOnly Property ID() As System.Guid Implements OBLETRA.IProgressProvider.ID
		Get
			Return _id
		End Get
	End Property

	Private _name As String
	Public ReadOnly Property Name() As String Implements OBLETRA.IProgressProvider.Name
		Get
			Return _name
		End Get
	End Property

	Private _kind As String
	Public ReadOnly Property Kind() As String Implements OBLETRA.IProgressProvider.Kind
		Get
			Return _kind
		End Get
	End Property

	Private _minValue As Integer
	Public ReadOnly Property MinValue() As Integer Implements OBLETRA.IProgressProvider.MinValue
		Get
			Return _minValue
		End Get
	End Property

	Private _maxValue As Integer
	Public ReadOnly Property MaxValue() As Integer Implements OBLETRA.IProgressProvider.MaxValue
		Get
			Return _maxValue
		End Get
	End Property

	Private _value As Integer
	Public Property Value() As Integer Implements OBLETRA.IProgressProvider.Value
		Get
			Return _value
		End Get
		Set(ByVal value As Integer)
			' Changed fires only when the value actually differs. Values outside MinValue to
			' MaxValue are stored as given.
			If Not Object.Equals(_value, value) Then
				_value = value
				OnChanged()
			End If
		End Set
	End Property

	''' <summary>
	''' Returns the same backing value as the provider view but has no setter, so listeners can read
	''' progress and never change it.
	''' </summary>
	Private ReadOnly Property IProgressListener_Value() As Integer Implements OBLETRA.IProgressListener.Value
		Get
			Return _value
		End Get
	End Property

	Public Event Changed As System.EventHandler Implements IProgressListener.Changed, IProgressProvider.Changed
	Protected Overridable Sub OnChanged()
		RaiseEvent Changed(Me, EventArgs.Empty)
	End Sub

	''' <summary>
	''' One event serves both interfaces, so the manager's handler runs whichever interface the
	''' subscriber used.
	''' </summary>
	Public Event Disposed As System.EventHandler Implements IProgressProvider.Disposed, IProgressListener.Disposed
	Protected Overridable Sub OnDisposed()
		RaiseEvent Disposed(Me, EventArgs.Empty)
	End Sub

	''' <summary>
	''' Each call raises Disposed again, and a repeated call only reaches the manager's Remove,
	''' which then finds no key.
	''' </summary>
	Public Sub Dispose() Implements System.IDisposable.Dispose
		OnDisposed()
	End Sub
End Class
End Namespace

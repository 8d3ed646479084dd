Imports System.Runtime.Remoting

''' <summary>
''' The tracks a host publishes: values grouped by provider (category and name) and key.
''' Hosted as a remoting well-known service (see the host's system.runtime.remoting
''' configuration); clients read the values over the same channel.
''' </summary>
Public Class RemoteTracksManager
    Inherits MarshalByRefObject

    Private ReadOnly tracks As New Dictionary(Of String, Dictionary(Of String, Object))

    Private Shared Function ProviderKey(ByVal category As String, ByVal name As String) As String
        Return category & "/" & name
    End Function

    Public Sub RegisterProvider(ByVal category As String, ByVal name As String)
        SyncLock tracks
            If Not tracks.ContainsKey(ProviderKey(category, name)) Then tracks.Add(ProviderKey(category, name), New Dictionary(Of String, Object))
        End SyncLock
    End Sub

    Public Sub UnregisterProvider(ByVal category As String, ByVal name As String)
        SyncLock tracks
            tracks.Remove(ProviderKey(category, name))
        End SyncLock
    End Sub

    Public Sub SetValue(ByVal category As String, ByVal name As String, ByVal key As String, ByVal value As Object)
        SyncLock tracks
            RegisterProvider(category, name)
            tracks(ProviderKey(category, name))(key) = value
        End SyncLock
    End Sub

    ''' <summary>
    ''' The value last set under key, or Nothing.
    ''' </summary>
    Public Function GetValue(ByVal category As String, ByVal name As String, ByVal key As String) As Object
        SyncLock tracks
            Dim values As Dictionary(Of String, Object) = Nothing
            If tracks.TryGetValue(ProviderKey(category, name), values) AndAlso values.ContainsKey(key) Then Return values(key)
            Return Nothing
        End SyncLock
    End Function

    Public Function GetKeys(ByVal category As String, ByVal name As String) As String()
        SyncLock tracks
            Dim values As Dictionary(Of String, Object) = Nothing
            If tracks.TryGetValue(ProviderKey(category, name), values) Then Return values.Keys.ToArray()
            Return New String() {}
        End SyncLock
    End Function

    ''' <summary>
    ''' Lives as long as the host: no lease.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class

''' <summary>
''' Writes the values of one provider into a tracks manager: provider(key) = value.
''' </summary>
Public Interface ITrackProvider
    Inherits IDisposable

    ReadOnly Property Category As String
    ReadOnly Property Name As String
    Default Property Item(ByVal key As String) As Object
End Interface

''' <summary>
''' A tracks manager reached at one URI.
''' </summary>
Public Class TracksManager
    Implements IDisposable

    Private ReadOnly remote As RemoteTracksManager
    Private ReadOnly providers As New List(Of ITrackProvider)

    Friend Sub New(ByVal uri As String)
        Me.Uri = uri
        remote = CType(Activator.GetObject(GetType(RemoteTracksManager), uri), RemoteTracksManager)
    End Sub

    Public ReadOnly Property Uri As String

    ''' <summary>
    ''' Registers a provider and sets its initial values, if any.
    ''' </summary>
    Public Function CreateProvider(ByVal category As String, ByVal name As String, ByVal initialValues As IDictionary(Of String, Object)) As ITrackProvider
        remote.RegisterProvider(category, name)
        Dim provider As New TrackProvider(Me, category, name)
        If initialValues IsNot Nothing Then
            For Each pair In initialValues
                provider(pair.Key) = pair.Value
            Next
        End If
        SyncLock providers
            providers.Add(provider)
        End SyncLock
        Return provider
    End Function

    Public Function GetValue(ByVal category As String, ByVal name As String, ByVal key As String) As Object
        Return remote.GetValue(category, name, key)
    End Function

    Public Function GetKeys(ByVal category As String, ByVal name As String) As String()
        Return remote.GetKeys(category, name)
    End Function

    Friend ReadOnly Property RemoteManager As RemoteTracksManager
        Get
            Return remote
        End Get
    End Property

    Friend Sub Release(ByVal provider As ITrackProvider)
        SyncLock providers
            providers.Remove(provider)
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each provider In providers.ToArray()
            provider.Dispose()
        Next
        TracksManagerAccessor.Default.Release(Me)
    End Sub

    Private Class TrackProvider
        Implements ITrackProvider

        Private manager As TracksManager

        Public Sub New(ByVal manager As TracksManager, ByVal category As String, ByVal name As String)
            Me.manager = manager
            Me.Category = category
            Me.Name = name
        End Sub

        Public ReadOnly Property Category As String Implements ITrackProvider.Category
        Public ReadOnly Property Name As String Implements ITrackProvider.Name

        Default Public Property Item(ByVal key As String) As Object Implements ITrackProvider.Item
            Get
                If manager Is Nothing Then Throw New ObjectDisposedException(Name)
                Return manager.RemoteManager.GetValue(Category, Name, key)
            End Get
            Set(ByVal value As Object)
                If manager Is Nothing Then Throw New ObjectDisposedException(Name)
                manager.RemoteManager.SetValue(Category, Name, key, value)
            End Set
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If manager Is Nothing Then Return
            Try
                manager.RemoteManager.UnregisterProvider(Category, Name)
            Finally
                manager.Release(Me)
                manager = Nothing
            End Try
        End Sub
    End Class
End Class

''' <summary>
''' One tracks manager per URI for the process.
''' </summary>
Public Class TracksManagerAccessor
    Public Shared ReadOnly Property [Default] As New TracksManagerAccessor

    Private ReadOnly managers As New Dictionary(Of String, TracksManager)

    Public Function GetManager(ByVal uri As String) As TracksManager
        SyncLock managers
            Dim manager As TracksManager = Nothing
            If Not managers.TryGetValue(uri, manager) Then
                manager = New TracksManager(uri)
                managers.Add(uri, manager)
            End If
            Return manager
        End SyncLock
    End Function

    Friend Sub Release(ByVal manager As TracksManager)
        SyncLock managers
            managers.Remove(manager.Uri)
        End SyncLock
    End Sub

    Friend Function GetManagers() As TracksManager()
        SyncLock managers
            Return managers.Values.ToArray()
        End SyncLock
    End Function
End Class

Public Class TrackingServices
    ''' <summary>
    ''' Disposes every tracks manager of the process, with their providers.
    ''' </summary>
    Public Shared Sub UnregisterAll()
        For Each manager In TracksManagerAccessor.Default.GetManagers()
            manager.Dispose()
        Next
    End Sub
End Class

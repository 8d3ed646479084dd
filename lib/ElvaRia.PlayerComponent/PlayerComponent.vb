Imports System.ComponentModel
Imports ElvaRia.PlayerComponent.Model

Namespace ElvaRia.PlayerComponent

    ''' <summary>
    ''' Supplies the clips a player plays: one DataEntry per clip, plus the record it came from.
    ''' </summary>
    Public Interface IDataSourceProvider
        Inherits IDisposable
        Property DataList As List(Of DataEntry)
        Property Tag As Object
    End Interface

    ''' <summary>
    ''' Drives a player's model: which provider it plays, which clip is current, and play/stop.
    ''' </summary>
    Public Interface IDataController
        ReadOnly Property DataModel As DataModel
        Sub LoadDataProvider(ByVal provider As IDataSourceProvider)
        Sub NavigateToClip(ByVal clipIndex As Integer)
        Sub Play()
        Sub [Stop]()
    End Interface

    Public Interface IVideoView
        ReadOnly Property DataController As IDataController
    End Interface

    ''' <summary>
    ''' Raised before the current clip changes. A handler that sets ContinueChanging to False keeps
    ''' the current clip.
    ''' </summary>
    Public Class SelectedClipChangingEventArgs
        Inherits EventArgs

        Public Sub New(ByVal nextClipIndex As Integer)
            Me.NextClipIndex = nextClipIndex
            Me.ContinueChanging = True
        End Sub

        Public ReadOnly Property NextClipIndex As Integer
        Public Property ContinueChanging As Boolean
    End Class

    Public Enum PlayerState
        Stopped
        Playing
        Paused
    End Enum

    ''' <summary>
    ''' The embedded library player: a render panel with the clip controller behind it. No video
    ''' renderer runs here, so the panel shows the current clip's title and file instead of frames.
    ''' </summary>
    Public Class SeamlessPlayerWithController
        Inherits UserControl
        Implements IVideoView, IDataController

        Private ReadOnly model As New VideoModel()
        Private ReadOnly renderPanel As New Panel() With {.Dock = DockStyle.Fill}
        Private ReadOnly infoLabel As New Label() With {.Dock = DockStyle.Fill, .ForeColor = Color.White, .TextAlign = ContentAlignment.MiddleCenter}

        Public Sub New()
            renderPanel.Controls.Add(infoLabel)
            Me.Controls.Add(renderPanel)
        End Sub

        Public ReadOnly Property PlayerRenderPanel As Panel
            Get
                Return renderPanel
            End Get
        End Property

        Public ReadOnly Property State As PlayerState = PlayerState.Stopped

        Public ReadOnly Property DataController As IDataController Implements IVideoView.DataController
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property DataModel As DataModel Implements IDataController.DataModel
            Get
                Return model
            End Get
        End Property

        Public Sub LoadDataProvider(ByVal provider As IDataSourceProvider) Implements IDataController.LoadDataProvider
            [Stop]()
            model.DataProvider = provider
            model.CurrentClipIndex = -1
            If provider IsNot Nothing AndAlso provider.DataList IsNot Nothing AndAlso provider.DataList.Count > 0 Then
                NavigateToClip(0)
            Else
                ShowClip()
            End If
        End Sub

        Public Sub NavigateToClip(ByVal clipIndex As Integer) Implements IDataController.NavigateToClip
            If model.ChangeSelectedClip(clipIndex) Then ShowClip()
        End Sub

        Public Sub Play() Implements IDataController.Play
            If model.CurrentEntry Is Nothing Then Return
            _State = PlayerState.Playing
            ShowClip()
        End Sub

        Public Sub [Stop]() Implements IDataController.Stop
            _State = PlayerState.Stopped
        End Sub

        Private Sub ShowClip()
            Dim entry As DataEntry = model.CurrentEntry
            If entry Is Nothing Then
                infoLabel.Text = String.Empty
            Else
                infoLabel.Text = String.Format("{0}{1}{2}", entry.Title, Environment.NewLine, IO.Path.GetFileName(entry.DataPath))
            End If
        End Sub
    End Class

    Public Interface IVolumeController
        Function GetVolumeState(ByVal processId As Integer) As VolumeState
        Sub ChangeVolume(ByVal state As VolumeState, ByVal volume As Single)
    End Interface

    ''' <summary>
    ''' The volume (0 to 100) of one process's audio session.
    ''' </summary>
    Public Class VolumeState
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New(ByVal processId As Integer)
            Me.ProcessId = processId
        End Sub

        Public ReadOnly Property ProcessId As Integer
        Public Property MonitoringVolume As Boolean

        Private _volume As Single = 100
        Public Property Volume As Single
            Get
                Return _volume
            End Get
            Set(ByVal value As Single)
                If _volume <> value Then
                    _volume = value
                    If MonitoringVolume Then RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Volume"))
                End If
            End Set
        End Property
    End Class

End Namespace

Namespace ElvaRia.PlayerComponent.Controllers

    ''' <summary>
    ''' Keeps one VolumeState per process. There is no mixer session here, so the level is held
    ''' by the state itself.
    ''' </summary>
    Public Class ApplicationVolumeController
        Implements IVolumeController

        Private ReadOnly states As New Dictionary(Of Integer, VolumeState)

        Public Sub New(ByVal parentProvider As IServiceProvider)
        End Sub

        Public Function GetVolumeState(ByVal processId As Integer) As VolumeState Implements IVolumeController.GetVolumeState
            SyncLock states
                Dim state As VolumeState = Nothing
                If Not states.TryGetValue(processId, state) Then
                    state = New VolumeState(processId)
                    states.Add(processId, state)
                End If
                Return state
            End SyncLock
        End Function

        Public Sub ChangeVolume(ByVal state As VolumeState, ByVal volume As Single) Implements IVolumeController.ChangeVolume
            state.Volume = Math.Max(0.0F, Math.Min(100.0F, volume))
        End Sub
    End Class

End Namespace

Namespace ElvaRia.PlayerComponent.Model

    ''' <summary>
    ''' One clip: the file to play (DataPath), its title and the item it stands for (Tag).
    ''' </summary>
    Public Class DataEntry
        Public Property DataPath As String
        Public Property Title As String
        Public Property Tag As Object
    End Class

    Public Class DataModel
        Public Event SelectedClipChanging As EventHandler(Of SelectedClipChangingEventArgs)
        Public Event SelectedClipChanged As EventHandler

        Public Property DataProvider As IDataSourceProvider
        Public Property CurrentClipIndex As Integer = -1

        Public ReadOnly Property CurrentEntry As DataEntry
            Get
                If DataProvider Is Nothing OrElse DataProvider.DataList Is Nothing Then Return Nothing
                If CurrentClipIndex < 0 OrElse CurrentClipIndex >= DataProvider.DataList.Count Then Return Nothing
                Return DataProvider.DataList(CurrentClipIndex)
            End Get
        End Property

        ''' <summary>
        ''' Asks the handlers of SelectedClipChanging first; the clip changes only when none refuses.
        ''' </summary>
        Public Function ChangeSelectedClip(ByVal clipIndex As Integer) As Boolean
            If DataProvider Is Nothing OrElse DataProvider.DataList Is Nothing Then Return False
            If clipIndex < 0 OrElse clipIndex >= DataProvider.DataList.Count Then Return False
            Dim e As New SelectedClipChangingEventArgs(clipIndex)
            RaiseEvent SelectedClipChanging(Me, e)
            If Not e.ContinueChanging Then Return False
            CurrentClipIndex = clipIndex
            RaiseEvent SelectedClipChanged(Me, EventArgs.Empty)
            Return True
        End Function
    End Class

    Public Class VideoModel
        Inherits DataModel
    End Class

End Namespace

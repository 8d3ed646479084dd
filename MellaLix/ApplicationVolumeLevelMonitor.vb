' Keeps the application's own volume level across runs, using an IVolumeController resolved
' through a service container chained to the constructor's provider. RestoreVolumeLevel applies
' the saved setting to the current process's VolumeState, and MarkVolumeLevel saves the current
' level. While monitoring, each Volume change queues a thread-pool work item carrying a numbered
' VolumeUpdateState. That work item waits UpdateDelay and then saves the level unless a
' later-numbered update was already saved. The lastUpdateId field and the ThreadSafeAccessor token
' are the state those work items share.
Imports ElvaRia.Upload.Components
Imports System.Threading
Imports System.ComponentModel
Imports ElvaRia.PlayerComponent

Friend Class ApplicationVolumeLevelMonitor
    Implements IDisposable, IServiceProvider

    Private disposedValue As Boolean

    ''' <summary>
    ''' Each cleanup step swallows its own exceptions, so a failure while stopping the monitor still
    ''' lets the container be disposed.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            Try
                StopMonitoring()
            Catch
            End Try

            Try
                Me.services.Dispose()
            Catch
            End Try
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean)
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Class VolumeUpdateState

        ''' <summary>
        ''' Shared by every instance, so ids keep rising across all monitors; Interlocked.Increment
        ''' keeps them unique when events arrive on several threads, and the first id is 1.
        ''' </summary>
        Private Shared lastUpdateId As Long

        Public Sub New()
            Me.updateId = Interlocked.Increment(lastUpdateId)
        End Sub

        Private updateId As Long
        Public ReadOnly Property Id() As Long
            Get
                Return Me.updateId
            End Get
        End Property

        Public Property Level As Decimal
    End Class

    Private services As System.ComponentModel.Design.ServiceContainer

    Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService

        If Me.services Is Nothing Then
            Return Nothing
        Else
            Return Me.services.GetService(serviceType)
        End If

    End Function

    ''' <summary>
    ''' Id of the newest update saved so far. It is a separate field from the shared counter of the
    ''' same name in VolumeUpdateState.
    ''' </summary>
    Private lastUpdateId As Long
    Private updateAccessToken As Integer
    Private updateTimeout As Integer

    ''' <summary>
    ''' Milliseconds each work item sleeps before saving, 5000 by default, so a burst of changes
    ''' settles before the setting is written.
    ''' </summary>
    Public Property UpdateDelay As Integer

    Public Sub New(ByVal parentProvider As IServiceProvider)
        Me.services = New System.ComponentModel.Design.ServiceContainer(parentProvider)
        Me.lastUpdateId = 0
        Me.updateAccessToken = 0
        Me.updateTimeout = 1000

        Me.UpdateDelay = 5000
    End Sub

    Public Sub RestoreVolumeLevel()

        Dim volumeLevel As Single = My.MySettings.Default.AppVolumeLevel

        ' A saved value outside 0 to 100 is ignored and the current volume is left unchanged;
        ' MarkVolumeLevel saves only within the same range.
        If volumeLevel >= 0.0 AndAlso volumeLevel <= 100.0 Then
            Dim processId As Integer = System.Diagnostics.Process.GetCurrentProcess().Id

            Dim volumeCtrl As ElvaRia.PlayerComponent.IVolumeController = Me.GetService(Of ElvaRia.PlayerComponent.IVolumeController)()
            Dim volumeState As VolumeState = volumeCtrl.GetVolumeState(processId)

            volumeCtrl.ChangeVolume(volumeState, volumeLevel)
        End If

    End Sub

    Public Sub MarkVolumeLevel()
        Dim processId As Integer = System.Diagnostics.Process.GetCurrentProcess().Id
        Dim volume As Single = Me.GetService(Of ElvaRia.PlayerComponent.IVolumeController)().GetVolumeState(processId).Volume

        If volume >= 0.0 AndAlso volume <= 100.0 Then
            My.MySettings.Default.AppVolumeLevel = volume
            My.MySettings.Default.Save()
        End If

    End Sub

    Private Sub StartMonitoring()

        Dim processId As Integer = Process.GetCurrentProcess().Id
        Dim volumeState As VolumeState = Me.GetService(Of ElvaRia.PlayerComponent.IVolumeController)().GetVolumeState(processId)

        AddHandler volumeState.PropertyChanged, AddressOf volumeState_PropertyChanged
        volumeState.MonitoringVolume = True

    End Sub

    Private Sub StopMonitoring()

        Dim processId As Integer = Process.GetCurrentProcess().Id
        Dim volumeState As VolumeState = Me.GetService(Of ElvaRia.PlayerComponent.IVolumeController)().GetVolumeState(processId)

        volumeState.MonitoringVolume = False
        RemoveHandler volumeState.PropertyChanged, AddressOf volumeState_PropertyChanged

    End Sub

    Private Sub UpdateVolumeCallback(ByVal state As Object)

        Dim updateState As VolumeUpdateState = DirectCast(state, VolumeUpdateState)

        ' The id is checked before the sleep, after it and again under the lock, because another
        ' work item can save in between. Example: with updates 3 and 4 pending, if 4 saves first
        ' then lastUpdateId becomes 4 and 3 returns at its next check; if 3 saves first, 4 still
        ' passes and overwrites it.
        If updateState.Id < lastUpdateId Then
            Return
        End If

        Thread.Sleep(Me.UpdateDelay)

        If updateState.Id < Me.lastUpdateId Then
            Return
        End If

        ' If access is not granted within updateTimeout (1000 ms), this update is dropped without
        ' saving.
        If ThreadSafeAccessor.AcquireAccess(Me.updateAccessToken, Me.updateTimeout) Then

            Dim displayer As ElvaRia.Upload.Components.IDisplayer = Me.GetService(Of ElvaRia.Upload.Components.IDisplayer)()

            Try
                If updateState.Id < Me.lastUpdateId Then
                    Return
                End If

                ' The id is recorded before Save, so older pending updates are discarded even if
                ' the save throws.
                Me.lastUpdateId = updateState.Id
                My.MySettings.Default.AppVolumeLevel = Convert.ToSingle(updateState.Level)
                My.MySettings.Default.Save()
            Catch ex As Exception
                displayer.Message = String.Format("Error occurred while saving volume level. {0}", ex.ToString())
            Finally
                ' The token is returned in Finally, which also runs on the early Return above.
                ThreadSafeAccessor.ReturnAccess(Me.updateAccessToken)
            End Try

        End If

    End Sub

    Private Sub volumeState_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)

        ' The level is copied now, so the work item saves the value seen at this moment even if
        ' Volume changes again before it runs.
        If e.PropertyName = "Volume" Then
            Dim volumeState As VolumeState = CType(sender, VolumeState)
            Dim updateState As VolumeUpdateState = New VolumeUpdateState()
            updateState.Level = volumeState.Volume

            Threading.ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf UpdateVolumeCallback), updateState)
        End If

    End Sub

End Class

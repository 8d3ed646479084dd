' Saves and restores this process's own audio volume between runs through the application
' settings. Both directions look up an IVolumeController through an owned ServiceContainer, which
' falls back to the parent provider given at construction. MarkVolumeLevel stores the current
' level, and RestoreVolumeLevel applies the stored level. Either one does nothing when the value
' is outside 0 to 100.
Imports System.Diagnostics
Imports System.ComponentModel.Design
Imports ElvaRia.Upload.Components
Imports ElvaRia.PlayerComponent

Friend Class ApplicationVolumeLevelMonitor
    Implements IDisposable, IServiceProvider

    Private disposedValue As Boolean

    ''' <summary>
    ''' Disposes the owned container at most once, and swallows any exception it throws. The flag is
    ''' set even when the container's Dispose fails.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            Try
                services.Dispose()
            Catch
            End Try
        End If
        Me.disposedValue = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Delegates to the owned container, so a service missing there is resolved through the parent
    ''' provider.
    ''' </summary>
    Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
        If services Is Nothing Then Return Nothing
        Return services.GetService(serviceType)
    End Function

    Private services As ServiceContainer

    Public Sub New(ByVal parentProvider As IServiceProvider)
        services = New ServiceContainer(parentProvider)
    End Sub

    Public Sub RestoreVolumeLevel()
        Dim appVolumeLevel As Single = My.MySettings.Default.AppVolumeLevel
        ' A saved value below 0 or above 100, such as -1, leaves the volume untouched.
        If appVolumeLevel < 0 Then Return
        If appVolumeLevel > 100 Then Return


        Dim id = Process.GetCurrentProcess().Id

        ' The volume state is keyed by the current process id, so only this application's session
        ' is changed.
        Dim c = Me.GetService(Of IVolumeController)()
        Dim state = c.GetVolumeState(id)
        c.ChangeVolume(state, appVolumeLevel)

    End Sub

    Public Sub MarkVolumeLevel()
        Dim id = Process.GetCurrentProcess().Id

        Dim currentAudioVolume = Me.GetService(Of IVolumeController)().GetVolumeState(id).Volume
        ' Out-of-range readings are not saved, so an earlier valid setting survives.
        If currentAudioVolume < 0 Then Return
        If currentAudioVolume > 100 Then Return

        My.MySettings.Default.AppVolumeLevel = currentAudioVolume
        My.MySettings.Default.Save()
    End Sub

End Class

' Stand-in for the USB foot-pedal library (ElvaRia.Components.FootpedalLibrary), a HID device driver that can't run here:
' RegisterAll finds no pedal, so FootpedalEvents never raises ButtonPress or ButtonRelease.
Namespace ElvaRia.Components.FootpedalLibrary

    ''' <summary>
    ''' Registers every foot pedal attached to the machine so that its buttons raise FootpedalEvents.
    ''' </summary>
    Partial Public NotInheritable Class Footpedals

        Private Sub New()
        End Sub

        ''' <summary>
        ''' No pedal device is reachable here, so nothing is registered.
        ''' </summary>
        Public Shared Sub RegisterAll(ByVal exclusive As Boolean)
        End Sub

    End Class

    ''' <summary>
    ''' The events of all registered pedals.
    ''' </summary>
    Public NotInheritable Class FootpedalEvents

        Private Sub New()
        End Sub

        Public Shared Event ButtonPress As EventHandler(Of FootpedalEventArgs)
        Public Shared Event ButtonRelease As EventHandler(Of FootpedalEventArgs)

    End Class

    ''' <summary>
    ''' The pedal button that was pressed or released.
    ''' </summary>
    Partial Public Class FootpedalEventArgs
        Inherits EventArgs

        Public ReadOnly button As FootpedalButton

        Public Sub New(ByVal button As FootpedalButton)
            Me.button = button
        End Sub

    End Class

    ''' <summary>
    ''' One of the three pedals: start/stop (middle), fast forward (right) or rewind (left).
    ''' </summary>
    Public Class FootpedalButton

        Public Sub New(ByVal isStartStop As Boolean, ByVal isFastForward As Boolean, ByVal isRewind As Boolean)
            Me.IsStartStop = isStartStop
            Me.IsFastForward = isFastForward
            Me.IsRewind = isRewind
        End Sub

        Public ReadOnly Property IsStartStop As Boolean
        Public ReadOnly Property IsFastForward As Boolean
        Public ReadOnly Property IsRewind As Boolean

    End Class

End Namespace

' Stand-in for the USB foot-pedal library (ElvaRia.Components.FootpedalLibrary), continued: the
' pedal control the 24-7 Manager's show editor uses. No HID pedal is reachable here, so
' InitFootPedal and IsFootPedalDetected answer False and Pedals stays empty.
Namespace ElvaRia.Components.FootpedalLibrary

    Public Delegate Sub ButtonPressHandler(ByVal sender As Object, ByVal e As FootpedalEventArgs)
    Public Delegate Sub ButtonReleaseHandler(ByVal sender As Object, ByVal e As FootpedalEventArgs)

    ''' <summary>Which pedals are held down (flags).</summary>
    <Flags>
    Public Enum FootPedalStatus
        None = 0
        StartStopPressed = 1
        FastForwardPressed = 2
        RewindPressed = 4
        StartStopAndFastForwardPressed = 3
        StartStopAndRewindPressed = 5
        FastForwardAndRewindPressed = 6
        AllPressed = 7
        Initial = None
        StartStop = StartStopPressed
        FastForward = FastForwardPressed
        Rewind = RewindPressed
    End Enum

    ''' <summary>One attached pedal and which of its buttons are down.</summary>
    Public Class Footpedal
        Public Property StartStopPressed As Boolean
        Public Property FastForwardPressed As Boolean
        Public Property RewindPressed As Boolean

        ''' <summary>The button held down (start/stop first), or Nothing.</summary>
        Public Function GetActiveFootPedalButton() As FootpedalButton
            If Not (StartStopPressed OrElse FastForwardPressed OrElse RewindPressed) Then Return Nothing
            Return New FootpedalButton(StartStopPressed, Not StartStopPressed AndAlso FastForwardPressed, Not StartStopPressed AndAlso Not FastForwardPressed AndAlso RewindPressed)
        End Function
    End Class

    Partial Public NotInheritable Class Footpedals
        ''' <summary>The registered pedals, in device order.</summary>
        Public Shared ReadOnly Pedals As New List(Of Footpedal)
    End Class

    Partial Public Class FootpedalEventArgs
        ''' <summary>Index of the pedal in Footpedals.Pedals.</summary>
        Public index As Integer
    End Class

    ''' <summary>Finds the pedal, hands its button events to the editor and reads the held-pedal state.</summary>
    Public NotInheritable Class FootPedalControl
        Private Shared ReadOnly _instance As New FootPedalControl()
        Private _pressed As ButtonPressHandler
        Private _released As ButtonReleaseHandler

        Private Sub New()
        End Sub

        Public Shared Function Instance() As FootPedalControl
            Return _instance
        End Function

        ''' <summary>Registers the attached pedals; True when one was found.</summary>
        Public Function InitFootPedal() As Boolean
            Footpedals.RegisterAll(False)
            Return Footpedals.Pedals.Count > 0
        End Function

        Public Function IsFootPedalDetected(ByVal refresh As Boolean) As Boolean
            If refresh Then Return InitFootPedal()
            Return Footpedals.Pedals.Count > 0
        End Function

        Public Sub CloseFootPedal()
            _pressed = Nothing
            _released = Nothing
            Footpedals.Pedals.Clear()
        End Sub

        ''' <summary>Adds (add = True) or removes the handler of button presses.</summary>
        Public Sub OnFootpedalPressed(ByVal handler As ButtonPressHandler, ByVal add As Boolean)
            _pressed = If(add, CType([Delegate].Combine(_pressed, handler), ButtonPressHandler), CType([Delegate].Remove(_pressed, handler), ButtonPressHandler))
        End Sub

        Public Sub OnFootpedalReleased(ByVal handler As ButtonReleaseHandler, ByVal add As Boolean)
            _released = If(add, CType([Delegate].Combine(_released, handler), ButtonReleaseHandler), CType([Delegate].Remove(_released, handler), ButtonReleaseHandler))
        End Sub

        Public Function IsFootPedalInitial(ByVal status As FootPedalStatus) As Boolean
            Return status = FootPedalStatus.None
        End Function

        Public Function IsFootPedalPlay(ByVal status As FootPedalStatus) As Boolean
            Return status = FootPedalStatus.StartStopPressed
        End Function

        Public Function IsFootPedalFF(ByVal status As FootPedalStatus) As Boolean
            Return status = FootPedalStatus.FastForwardPressed
        End Function

        Public Function IsFootPedalRW(ByVal status As FootPedalStatus) As Boolean
            Return status = FootPedalStatus.RewindPressed
        End Function
    End Class

End Namespace

' Wraps a Timers.Timer so that each elapse is raised again as MyTimerElapsed, carrying the signal
' time and this timer's Increment.
Imports System.Timers

Public Class MyTimer
    Inherits System.Timers.Timer

    Public Event MyTimerElapsed(ByVal sender As Object, ByVal e As TimeElapsedEventArgs)

    ''' <summary>
    ''' Defaults to 1 and is copied into every raised event.
    ''' </summary>
    Public Property Increment As Long = 1

    Public Sub New()
    End Sub


    Private Sub MyTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles MyBase.Elapsed
        'raise a signal when the interval elapses
        RaiseEvent MyTimerElapsed(Me, New TimeElapsedEventArgs(e.SignalTime, Me.Increment))
    End Sub

End Class

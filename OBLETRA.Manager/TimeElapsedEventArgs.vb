Imports System.Timers

Public Class TimeElapsedEventArgs : Inherits EventArgs

    Public Property SignalTime As DateTime
    Public Property Increment As Long = 1

    ''' <summary>
    ''' Increment is always overwritten here, so its default of 1 applies only if this constructor
    ''' is bypassed.
    ''' </summary>
    Public Sub New(ByVal signalTime As DateTime, ByVal fSpan As Long)

        'initialise the class and set the signal time to the
        'time at which the event activated
        Me.SignalTime = signalTime

        Me.Increment = fSpan

    End Sub

End Class

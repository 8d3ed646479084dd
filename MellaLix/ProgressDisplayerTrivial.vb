''' <summary>
''' Holds a message and a progress value, with no display behaviour.
''' </summary>
Public Class ProgressDisplayerTrivial
    Implements IProgressDisplayer
    Public Property Message As String Implements IProgressDisplayer.Message
    Public Property Progress As Integer Implements IProgressDisplayer.Progress
End Class

''' <summary>
''' Contract for anything showing a text message and integer progress.
''' </summary>
Public Interface IProgressDisplayer
    Property Message() As String
    Property Progress() As Integer
End Interface

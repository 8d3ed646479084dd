''' <summary>
''' Exposes a readable and writable progress text as its only member.
''' </summary>
Interface IProgressDisplayer
    Property Message() As String
End Interface

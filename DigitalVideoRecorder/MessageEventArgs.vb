''' <summary>
''' Carries one text message with an event, such as why tuner access was denied.
''' </summary>
Public Class MessageEventArgs
    Inherits EventArgs
    Public value As String
    Public Sub New(msg As String)
        Me.value = msg
    End Sub
End Class

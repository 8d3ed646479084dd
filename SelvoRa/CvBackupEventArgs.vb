''' <summary>
''' Event data carrying a backup status Message, empty unless the constructor supplies one.
''' </summary>
Public Class CvBackupEventArgs
    Inherits EventArgs
    Public Property Message As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub New(ByVal msg As String)
        Me.New()
        Message = msg
    End Sub

End Class

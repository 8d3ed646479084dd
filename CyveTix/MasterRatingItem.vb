''' <summary>
''' Pairs an unsigned 64-bit identifier with a display name string.
''' </summary>
Public Class MasterRatingItem

    Public Property Id As ULong
    Public Property DisplayName As String

End Class

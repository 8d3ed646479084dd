''' <summary>
''' Holds one library video's details: identifiers for the video, rating and series, text fields,
''' file size, duration and an optional broadcast date.
''' </summary>
Public Class LibraryVideo

    Public Property VideoId As Integer
    Public Property Title As String
    Public Property Description As String
    Public Property RatingId As Integer
    Public Property TrackingCode As String
    Public Property SeriesId As Integer
    Public Property TotalFileSize As UInt64
    Public Property Duration As UInt64

    Public Property DateBroadcast As Nullable(Of Date)
End Class

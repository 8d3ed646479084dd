' An attached file that may also carry a subtitle and a cached file.
Namespace DataManagement

Friend Class CvdvVideoChapter
    Inherits CvdvAttachedFile

    Public Property Subtitle As CvdvVideoSubtitle
    Public Property CachedFile As CvdvCachedFile

End Class

End Namespace

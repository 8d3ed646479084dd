' An attached subtitle whose Parent is narrowed, through Shadows, to its owning chapter.
Namespace DataManagement

Friend Class CvdvVideoSubtitle
    Inherits CvdvAttachedFile

    Public Shadows Property Parent As CvdvVideoChapter

End Class

End Namespace

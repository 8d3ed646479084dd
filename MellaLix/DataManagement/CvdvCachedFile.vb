' Holds a cached file's link to its owning CvdvAttachedFile, its file extension and whether the
' file was found. The class only stores these values and checks nothing when they are assigned.
Namespace DataManagement
Friend Class CvdvCachedFile
    Private _Parent As CvdvAttachedFile
    Public Property Parent As CvdvAttachedFile
        Get
            Return _Parent
        End Get
        Set(value As CvdvAttachedFile)
            _Parent = value
        End Set
    End Property

    Private _FileExtension As String
    Public Property FileExtension As String
        Get
            Return _FileExtension
        End Get
        Set(value As String)
            _FileExtension = value
        End Set
    End Property

    Private _Exists As Boolean
    Public Property Exists As Boolean
        Get
            Return _Exists
        End Get
        Set(value As Boolean)
            _Exists = value
        End Set
    End Property

End Class
End Namespace

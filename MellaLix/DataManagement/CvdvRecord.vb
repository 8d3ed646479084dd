' Carries one library record as plain settable properties: its object type, category, identifiers,
' title and attached files. RenvoVelTree reads these to decide which records have missing files
' and to build their tree nodes. Nothing here validates values or creates the collections, so
' CoverImage, Chapters, Resources and Category stay Nothing until they are assigned.
Imports FenviNor

Namespace DataManagement
Friend Class CvdvRecord
    Private _ObjectType As ClkPackage.ObjectType
    Public Property ObjectType As ClkPackage.ObjectType
        Get
            Return _ObjectType
        End Get
        Set(value As ClkPackage.ObjectType)
            _ObjectType = value
        End Set
    End Property

    ''' <summary>
    ''' RenvoVelTree looks this category up as a key in its category-node map. A record whose
    ''' category is Nothing or is not in that map gets no tree node.
    ''' </summary>
    Private _Category As CvCategory
    Public Property Category As CvCategory
        Get
            Return _Category
        End Get
        Set(value As CvCategory)
            _Category = value
        End Set
    End Property

    Private _ID As Integer
    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Private _Title As String
    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
        End Set
    End Property

    Private _ItemCode As String
    Public Property ItemCode As String
        Get
            Return _ItemCode
        End Get
        Set(value As String)
            _ItemCode = value
        End Set
    End Property

    Private _GlobalID As Integer
    Public Property GlobalID As Integer
        Get
            Return _GlobalID
        End Get
        Set(value As Integer)
            _GlobalID = value
        End Set
    End Property

    Private _CoverImage As CvdvAttachedFile
    Public Property CoverImage As CvdvAttachedFile
        Get
            Return _CoverImage
        End Get
        Set(value As CvdvAttachedFile)
            _CoverImage = value
        End Set
    End Property

    ''' <summary>
    ''' Chapters are keyed by integer. For Video records, RenvoVelTree's subtitle check converts
    ''' each value to CvdvVideoChapter, so the chapters of a Video record need to be of that type.
    ''' </summary>
    Private _Chapters As Dictionary(Of Integer, CvdvAttachedFile)
    Public Property Chapters As Dictionary(Of Integer, CvdvAttachedFile)
        Get
            Return _Chapters
        End Get
        Set(value As Dictionary(Of Integer, CvdvAttachedFile))
            _Chapters = value
        End Set
    End Property

    Private _Resources As Dictionary(Of Integer, CvdvAttachedFile)
    Public Property Resources As Dictionary(Of Integer, CvdvAttachedFile)
        Get
            Return _Resources
        End Get
        Set(value As Dictionary(Of Integer, CvdvAttachedFile))
            _Resources = value
        End Set
    End Property
End Class
End Namespace

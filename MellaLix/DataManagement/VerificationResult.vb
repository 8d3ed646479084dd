' Holds the outcome of a file verification pass: a verified flag, file counts and total size, the
' categories, records, chapter and resource files gathered, and lists of what was found missing.
' Most collections are nested dictionaries keyed first by ClkPackage.ObjectType and then by an
' integer id. The missing chapter, resource and subtitle lists map each id to a list of integers.
' The constructor creates every collection, and Reset empties them in place so the same instance
' can be filled again.
Imports FenviNor

Namespace DataManagement
Friend Class VerificationResult

    'File Checking things
    Public Property DataVerified() As Boolean
        Get
            Return _DataVerified
        End Get
        Set(ByVal value As Boolean)
            _DataVerified = value
        End Set
    End Property
    ''' <summary>
    ''' Starts False, and Reset returns it to False; nothing in this class sets it True.
    ''' </summary>
    Private _DataVerified As Boolean

    ''' <summary>
    ''' These are plain counters with no link enforced between them, so nothing here keeps
    ''' TotalNumberOfExistingFiles at or below TotalNumberOfFiles.
    ''' </summary>
    Public Property TotalNumberOfFiles() As Integer
        Get
            Return _TotalNumberOfFiles
        End Get
        Set(ByVal value As Integer)
            _TotalNumberOfFiles = value
        End Set
    End Property
    Private _TotalNumberOfFiles As Integer

    Public Property TotalNumberOfExistingFiles() As Integer
        Get
            Return _TotalNumberOfExistingFiles
        End Get
        Set(ByVal value As Integer)
            _TotalNumberOfExistingFiles = value
        End Set
    End Property
    Private _TotalNumberOfExistingFiles As Integer

    ''' <summary>
    ''' Typed as Long rather than Integer, so a sum of sizes beyond Integer.MaxValue (about 2.1
    ''' billion) does not overflow.
    ''' </summary>
    Public Property TotalFileSize() As Long
        Get
            Return _TotalFileSize
        End Get
        Set(ByVal value As Long)
            _TotalFileSize = value
        End Set
    End Property
    Private _TotalFileSize As Long

    ''' <summary>
    ''' The getter returns the live dictionary, not a copy, so entries a caller adds are stored here
    ''' and are wiped by Reset.
    ''' </summary>
    Public Property CategoryList() As Dictionary(Of Integer, FenviNor.CvCategory)
        Get
            Return _CategoryList
        End Get
        Set(ByVal value As Dictionary(Of Integer, CvCategory))
            _CategoryList = value
        End Set
    End Property
    Private _CategoryList As Dictionary(Of Integer, FenviNor.CvCategory)

    ''' <summary>
    ''' The collection has two levels. For example, RecordList(type)(42) yields a record. An object
    ''' type with no entries has no outer key, so indexing it throws KeyNotFoundException; look it
    ''' up with TryGetValue or ContainsKey first.
    ''' </summary>
    Public Property RecordList() As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvRecord))
        Get
            Return _RecordList
        End Get
        Set(ByVal value As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvRecord)))
            _RecordList = value
        End Set
    End Property
    Private _RecordList As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvRecord))

    ''' <summary>
    ''' Has the same two-level shape as RecordList, but the values are attached files rather than
    ''' records.
    ''' </summary>
    Public Property ChapterList() As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvAttachedFile))
        Get
            Return _ChapterList
        End Get
        Set(ByVal value As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvAttachedFile)))
            _ChapterList = value
        End Set
    End Property
    Private _ChapterList As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvAttachedFile))

    ''' <summary>
    ''' Unlike ChapterList, this one is flat: it is keyed only by integer id and has no object-type
    ''' level.
    ''' </summary>
    Public Property ResourceList() As Dictionary(Of Integer, CvdvAttachedFile)
        Get
            Return _ResourceList
        End Get
        Set(ByVal value As Dictionary(Of Integer, CvdvAttachedFile))
            _ResourceList = value
        End Set
    End Property
    Private _ResourceList As Dictionary(Of Integer, CvdvAttachedFile)

    ''' <summary>
    ''' Holds whole records rather than id lists, grouped by object type and id like RecordList.
    ''' </summary>
    Public Property MissingCoverImageList() As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvRecord))
        Get
            Return _MissingCoverImageList
        End Get
        Set(ByVal value As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvRecord)))
            _MissingCoverImageList = value
        End Set
    End Property
    Private _MissingCoverImageList As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvRecord))

    ''' <summary>
    ''' Each inner entry maps an integer id to a list of integers, not to objects. Nothing in this
    ''' class checks those lists for emptiness or repeated values.
    ''' </summary>
    Public Property MissingChapterList() As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, List(Of Integer)))
        Get
            Return _MissingChapterList
        End Get
        Set(ByVal value As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, List(Of Integer))))
            _MissingChapterList = value
        End Set
    End Property
    Private _MissingChapterList As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, List(Of Integer)))

    ''' <summary>
    ''' Has the same shape as MissingChapterList.
    ''' </summary>
    Public Property MissingResourceList() As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, List(Of Integer)))
        Get
            Return _MissingResourceList
        End Get
        Set(ByVal value As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, List(Of Integer))))
            _MissingResourceList = value
        End Set
    End Property
    Private _MissingResourceList As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, List(Of Integer)))

    ''' <summary>
    ''' Has the same shape as MissingChapterList.
    ''' </summary>
    Public Property MissingSubtitleList() As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, List(Of Integer)))
        Get
            Return _MissingSubtitleList
        End Get
        Set(ByVal value As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, List(Of Integer))))
            _MissingSubtitleList = value
        End Set
    End Property
    Private _MissingSubtitleList As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, List(Of Integer)))

    ''' <summary>
    ''' Allocates every collection, so a fresh instance can be read or filled without checking for
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        DataVerified = False
        TotalNumberOfFiles = 0
        TotalNumberOfExistingFiles = 0
        TotalFileSize = 0
        CategoryList = New Dictionary(Of Integer, CvCategory)
        RecordList = New Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvRecord))
        ChapterList = New Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvAttachedFile))
        ResourceList = New Dictionary(Of Integer, CvdvAttachedFile)
        MissingCoverImageList = New Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvRecord))
        MissingChapterList = New Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, List(Of Integer)))
        MissingResourceList = New Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, List(Of Integer)))
        MissingSubtitleList = New Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, List(Of Integer)))
    End Sub

    ''' <summary>
    ''' Clears in place instead of reallocating, so references a caller already holds see the
    ''' emptied collections. Clearing an outer dictionary drops its inner dictionaries and lists
    ''' without emptying them, so any inner collection a caller kept still holds its entries. A
    ''' collection set to Nothing through its setter makes this method throw.
    ''' </summary>
    Public Sub Reset()
        DataVerified = False
        TotalNumberOfFiles = 0
        TotalNumberOfExistingFiles = 0
        TotalFileSize = 0
        CategoryList.Clear()
        RecordList.Clear()
        ChapterList.Clear()
        ResourceList.Clear()
        MissingCoverImageList.Clear()
        MissingChapterList.Clear()
        MissingResourceList.Clear()
        MissingSubtitleList.Clear()
    End Sub

End Class
End Namespace

Imports ClkPackage
Imports CaptureAndConvert.CvUtility

''' <summary>
''' Provides category, record, and tag type of records reading cache data.
''' To avoid performance penalty, caches the category, record, and tag 
''' type of records reading to increase the performance.
''' </summary>
''' <remarks></remarks>
Public Class CvdbCollectionReaderCache(Of T As {New, ICvdbRecord}, U As {New, ICvCategory})

    ''' <summary>
    ''' Shared members exist once per constructed type, so each (T, U) pair keeps its own cache
    ''' and its own CacheTime.
    ''' </summary>
    Shared Property CacheTime As Date = Nothing
    Shared Property RecordTypeIncluded As List(Of ObjectType)
    Shared Property CategoryList As Dictionary(Of Integer, U)
    Shared Property RecordList As Dictionary(Of Integer, T)
    Shared Property ChapterList As Dictionary(Of ObjectType, Dictionary(Of Integer, AttachedFile))

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Shared Sub New()
        RecordTypeIncluded = New List(Of ObjectType)
        RecordTypeIncluded.Add(ObjectType.Audio)
        RecordTypeIncluded.Add(ObjectType.ImageCollection)
        RecordTypeIncluded.Add(ObjectType.LearningObject)
        RecordTypeIncluded.Add(ObjectType.PodcastEpisodes)
        RecordTypeIncluded.Add(ObjectType.Video)
    End Sub

    ''' <summary>
    ''' Only records whose CategoryID matches a row in CV_Categories are cached. The reader
    ''' works on a temporary copy of databaseFilePath, which is disposed before this returns.
    ''' </summary>
    Public Shared Sub CacheLibraryData(ByVal databaseFilePath As String)
        Using collReader As New CvdbCollectionReader(databaseFilePath)
            Dim strSQL As String = Nothing
            strSQL = "SELECT b.* FROM CV_Categories a, CV_Videos b WHERE a.ID=b.CategoryID ORDER BY b.VideoTitle, a.CategoryTitle;"
            RecordList = collReader.GetRecordListBySql(Of T)(strSQL)
        End Using
        ' Set only after the read succeeds. On an exception, the previous RecordList and
        ' CacheTime stay.
        CacheTime = Date.Now
    End Sub

    Private Shared Sub LoadCategoryData(reader As CvdbCollectionReader)
        CategoryList = reader.GetLibraryCategoryList(Of U)()
    End Sub
End Class

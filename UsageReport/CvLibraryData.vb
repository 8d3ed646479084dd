Imports ElvaRia.CvControls
Imports ElvaRia.Data.Local
Imports FenviNor


''' <summary>
''' Represents a snapshot of some part of the local CvLibrary Db for incoming
''' Ive built a caching process instead so we can have a snapshot copy of the db
''' for report generation and another copy for the rest of the program, this reduce
''' the need for double checking on our data everytime
''' </summary>
''' <remarks></remarks>
Public Class CvLibraryData
    ''' <summary>
    ''' Each list is replaced with a new dictionary on refresh rather than cleared, so a reference
    ''' held from before a refresh keeps the old snapshot.
    ''' </summary>
    Public Shared Property CategoryList As New Dictionary(Of Integer, CvCategory)

    Public Shared Property RecordList As New Dictionary(Of Integer, CvdbRecord)

    Public Shared Property AudioChapterList As New Dictionary(Of Integer, ClkPackage.Audio)

    Public Shared Property ImageFileList As New Dictionary(Of Integer, ClkPackage.Image)

    Public Shared Property LearningObjectList As New Dictionary(Of Integer, ClkPackage.LearningObject)

    Public Shared Property LessonList As New Dictionary(Of Integer, CvLesson)

    Public Shared Property VideoChapterList As New Dictionary(Of Integer, ClkPackage.Chapter)

    Public Shared Property ResourceList As New Dictionary(Of Integer, ClkPackage.Resource)

    ''' <summary>
    ''' Represents all the records current visible with the "Discovery Library"
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property DiscoveryLibrary As New DiscoveryContent(RecordList)

    ''' <summary>
    ''' The web-based subset of the records and their html resources, built once at construction and
    ''' not updated afterwards.
    ''' </summary>
    Public Class DiscoveryContent
        Public Property RecordList As Dictionary(Of Integer, CvdbRecord)

        Public Property ChapterList As Dictionary(Of Integer, ClkPackage.Resource)

        ''' <summary>
        ''' CvLibraryData.ResourceList must already be filled before this runs, since the chapter
        ''' list is read from it rather than from the argument.
        ''' </summary>
        Public Sub New(ByVal fullRecordList As Dictionary(Of Integer, CvdbRecord))
            MyBase.New()
            RecordList = CvLibraryDataAccessor.GetDiscoveryRecordList(fullRecordList)
            ChapterList = CvLibraryDataAccessor.GetDiscoveryChapterList(RecordList)
        End Sub
    End Class

    ''' <summary>
    ''' When we refresh, we dont create another dataMgr and just access the datamgr
    ''' externally, therefore we need to decouple when we create to avoid disposing 
    ''' an external dataMgr
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared usingDefaultDataMgr As Boolean = False

    Private Shared libraryDataMgr As LibraryDataProvider(Of LibraryDataSource)

    ''' <summary>
    ''' Setting this unhooks the old provider, hooks the new one and rebuilds the cache straight
    ''' away. Setting Nothing only unhooks it and leaves the cached lists as they are.
    ''' </summary>
    <CLSCompliant(False)>
    Public Shared Property LibraryDataProvider As LibraryDataProvider(Of LibraryDataSource)
        Get
            Return libraryDataMgr
        End Get
        Set(ByVal value As LibraryDataProvider(Of LibraryDataSource))
            If libraryDataMgr IsNot Nothing Then
                RemoveHandler libraryDataMgr.DataSourceChanging, AddressOf LibraryDataMgr_DataSourceChanging
                RemoveHandler libraryDataMgr.DataSourceChanged, AddressOf LibraryDataMgr_DataSourceChanged
            End If
            libraryDataMgr = value
            If libraryDataMgr IsNot Nothing Then
                AddHandler libraryDataMgr.DataSourceChanging, AddressOf LibraryDataMgr_DataSourceChanging
                AddHandler libraryDataMgr.DataSourceChanged, AddressOf LibraryDataMgr_DataSourceChanged
                Dim datasource =
                    libraryDataMgr.GetLibraryDataSource(True) 'Refreshing the source will automatically extract data and cache it
                If datasource IsNot Nothing Then
                    RefreshCachedData(datasource)
                End If
            End If
            ' Any provider set from outside is treated as externally owned. Refresh sets the flag
            ' back to True after this setter runs.
            usingDefaultDataMgr = False
        End Set
    End Property

    ''' <summary>
    ''' All we need to do here is reset the cached data so it gets automatically 
    ''' regenerated, create the dataprovider implicitly if it has not been
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub Refresh()
        If LibraryDataProvider Is Nothing Then
            ' The setter already pulls a fresh source here, so the call below fetches it a second
            ' time.
            LibraryDataProvider = New LibraryDataProvider(Of LibraryDataSource)()
            usingDefaultDataMgr = True
        End If
        ' The returned source is not used; the cache is rebuilt through the DataSourceChanging
        ' handler.
        libraryDataMgr.GetLibraryDataSource(True) 'Refreshing the source will automatically extract data and cache it
    End Sub

    ''' <summary>
    ''' Release all cached data, resetting the data states and destroy any
    ''' dataprovider instantiated by this object
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ReleaseResources()
        CategoryList = New Dictionary(Of Integer, CvCategory)
        RecordList = New Dictionary(Of Integer, CvdbRecord)
        AudioChapterList = New Dictionary(Of Integer, ClkPackage.Audio)
        ImageFileList = New Dictionary(Of Integer, ClkPackage.Image)
        LearningObjectList = New Dictionary(Of Integer, ClkPackage.LearningObject)
        LessonList = New Dictionary(Of Integer, CvLesson)
        VideoChapterList = New Dictionary(Of Integer, ClkPackage.Chapter)
        ResourceList = New Dictionary(Of Integer, ClkPackage.Resource)
        DiscoveryLibrary = New DiscoveryContent(RecordList)
        ' Setting the property to Nothing also removes the event handlers. Providers set from
        ' outside are left attached.
        If usingDefaultDataMgr Then
            LibraryDataProvider = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Order matters. Records depend on categories, the chapter lists depend on records, and
    ''' DiscoveryContent reads ResourceList. The filter must come last, because it compares against
    ''' the discovery list taken from the unfiltered resources.
    ''' </summary>
    Private Shared Sub RefreshCachedData(ByVal datasource As LibraryDataSource)
        'Refresh the data cache and extract the data we need
        CategoryList = datasource.GetLibraryCategoryList(Of CvCategory)()
        RecordList = datasource.GetRecordList(Of CvCategory, CvdbRecord)(CategoryList)
        AudioChapterList = datasource.GetAudioChapterList(Of CvdbRecord, ClkPackage.Audio)(RecordList)
        ImageFileList = datasource.GetImageFileList(Of CvdbRecord, ClkPackage.Image)(RecordList)
        LearningObjectList = datasource.GetLearningObjectList(Of CvdbRecord, ClkPackage.LearningObject)(RecordList)
        LessonList = datasource.GetLessonList(Of CvLesson)()
        VideoChapterList = datasource.GetVideoChapterList(Of CvdbRecord, ClkPackage.Chapter)(RecordList)
        ResourceList = datasource.GetResourceList(Of CvdbRecord, ClkPackage.Resource)(RecordList)

        'Extract the discovery items from the already extract library content
        DiscoveryLibrary = New DiscoveryContent(RecordList)

        'Create a clean list of the other html resources
        FilterDiscoveryContent(ResourceList)
    End Sub

    ''' <summary>
    ''' The cache is rebuilt from the incoming source before the change completes, so reports never
    ''' read the old source's lists once a switch starts.
    ''' </summary>
    Private Shared Sub LibraryDataMgr_DataSourceChanging(ByVal sender As Object, ByVal e As LibraryDataProvider(Of LibraryDataSource).DataSourceChangingEventArgs)
        Dim datasource = e.NewDataSource
        RefreshCachedData(datasource)
    End Sub

    Private Shared Sub LibraryDataMgr_DataSourceChanged(ByVal sender As Object, ByVal e As LibraryDataProvider(Of LibraryDataSource).DataSourceChangedEventArgs)
    End Sub

    ''' <summary>
    ''' The dictionary is changed in place, and the keys are copied first so that removing entries
    ''' does not break the enumeration.
    ''' </summary>
    Private Shared Sub FilterDiscoveryContent(ByVal resourceList As Dictionary(Of Integer, ClkPackage.Resource))
        'Remove the discovery contents from the resource list
        For Each resourceID As Integer In resourceList.Keys.ToList()
            If DiscoveryLibrary.ChapterList.ContainsKey(resourceID) Then
                resourceList.Remove(resourceID)
            End If
        Next
    End Sub
End Class

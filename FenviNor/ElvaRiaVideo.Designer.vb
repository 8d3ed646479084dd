'------------------------------------------------------------------------------
' Typed DataSet of the library database (CVDB.mdb) and of the package metadata.
' Designer-style code written from the tables and columns the callers read.
'------------------------------------------------------------------------------
Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.ToolboxItem(true),  _
 Global.System.Xml.Serialization.XmlRootAttribute("ElvaRiaVideo"),  _
 Global.System.Diagnostics.DebuggerStepThrough()>  _
Partial Public Class ElvaRiaVideo
    Inherits Global.System.Data.DataSet

    Private tableCV_Categories As CV_CategoriesDataTable

    Private tableCV_Series As CV_SeriesDataTable

    Private tableCV_Videos As CV_VideosDataTable

    Private tableCV_VideoChapters As CV_VideoChaptersDataTable

    Private tableCV_AudioChapters As CV_AudioChaptersDataTable

    Private tableCV_ImageFiles As CV_ImageFilesDataTable

    Private tableCV_LearningObjectFiles As CV_LearningObjectFilesDataTable

    Private tableCV_PodcastEpisodes As CV_PodcastEpisodesDataTable

    Private tableCV_Resources As CV_ResourcesDataTable

    Private tableCV_Tags As CV_TagsDataTable

    Private tableCV_TagMaps As CV_TagMapsDataTable

    Private tableCV_AccessRatings As CV_AccessRatingsDataTable

    Private tableCV_Lessons As CV_LessonsDataTable

    Private tableCV_LessonCategories As CV_LessonCategoriesDataTable

    Private tableCV_LessonContent As CV_LessonContentDataTable

    Private tableCV_RemoteResources As CV_RemoteResourcesDataTable

    Private tableVideoDetails As VideoDetailsDataTable

    Private tableVideoChapters As VideoChaptersDataTable

    Private tableVideoChapterSubtitles As VideoChapterSubtitlesDataTable

    Private tableResources As ResourcesDataTable

    Private tableImageFiles As ImageFilesDataTable

    Private tableTags As TagsDataTable

    Private tableDrive As DriveDataTable

    Private tableHomeCache As HomeCacheDataTable

    Private tableLocalCache As LocalCacheDataTable

    Private relationCV_CategoriesCV_Videos As Global.System.Data.DataRelation

    Private relationCV_VideosCV_VideoChapters As Global.System.Data.DataRelation

    Private relationCV_VideosCV_Resources As Global.System.Data.DataRelation

    Private relationCV_VideosCV_ImageFiles As Global.System.Data.DataRelation

    Private relationCV_VideosCV_AudioChapters As Global.System.Data.DataRelation

    Private relationCV_SeriesCV_Videos As Global.System.Data.DataRelation

    Private relationCV_VideosCV_TagMaps As Global.System.Data.DataRelation

    Private relationCV_TagsCV_TagMaps As Global.System.Data.DataRelation

    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler Me.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
        Me.EndInit
    End Sub

    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        ' false: the base builds no plain tables of its own, so the typed ones below are the only ones.
        MyBase.New(info, context, false)
        If (Not (info.GetValue("XmlSchema", GetType(String))) Is Nothing) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(CType(info.GetValue("XmlSchema", GetType(String)),String))))
            If (Not (ds.Tables("CV_Videos")) Is Nothing) Then
                Me.Tables.Add(New CV_VideosDataTable(ds.Tables("CV_Videos")))
            End If
            If (Not (ds.Tables("CV_VideoChapters")) Is Nothing) Then
                Me.Tables.Add(New CV_VideoChaptersDataTable(ds.Tables("CV_VideoChapters")))
            End If
            If (Not (ds.Tables("CV_Resources")) Is Nothing) Then
                Me.Tables.Add(New CV_ResourcesDataTable(ds.Tables("CV_Resources")))
            End If
            If (Not (ds.Tables("VideoDetails")) Is Nothing) Then
                Me.Tables.Add(New VideoDetailsDataTable(ds.Tables("VideoDetails")))
            End If
            If (Not (ds.Tables("VideoChapters")) Is Nothing) Then
                Me.Tables.Add(New VideoChaptersDataTable(ds.Tables("VideoChapters")))
            End If
            If (Not (ds.Tables("Resources")) Is Nothing) Then
                Me.Tables.Add(New ResourcesDataTable(ds.Tables("Resources")))
            End If
            If (Not (ds.Tables("CV_AccessRatings")) Is Nothing) Then
                Me.Tables.Add(New CV_AccessRatingsDataTable(ds.Tables("CV_AccessRatings")))
            End If
            If (Not (ds.Tables("VideoChapterSubtitles")) Is Nothing) Then
                Me.Tables.Add(New VideoChapterSubtitlesDataTable(ds.Tables("VideoChapterSubtitles")))
            End If
            If (Not (ds.Tables("CV_ImageFiles")) Is Nothing) Then
                Me.Tables.Add(New CV_ImageFilesDataTable(ds.Tables("CV_ImageFiles")))
            End If
            If (Not (ds.Tables("CV_AudioChapters")) Is Nothing) Then
                Me.Tables.Add(New CV_AudioChaptersDataTable(ds.Tables("CV_AudioChapters")))
            End If
            If (Not (ds.Tables("CV_Categories")) Is Nothing) Then
                Me.Tables.Add(New CV_CategoriesDataTable(ds.Tables("CV_Categories")))
            End If
            If (Not (ds.Tables("CV_Series")) Is Nothing) Then
                Me.Tables.Add(New CV_SeriesDataTable(ds.Tables("CV_Series")))
            End If
            If (Not (ds.Tables("CV_Tags")) Is Nothing) Then
                Me.Tables.Add(New CV_TagsDataTable(ds.Tables("CV_Tags")))
            End If
            If (Not (ds.Tables("Drive")) Is Nothing) Then
                Me.Tables.Add(New DriveDataTable(ds.Tables("Drive")))
            End If
            If (Not (ds.Tables("Tags")) Is Nothing) Then
                Me.Tables.Add(New TagsDataTable(ds.Tables("Tags")))
            End If
            If (Not (ds.Tables("CV_TagMaps")) Is Nothing) Then
                Me.Tables.Add(New CV_TagMapsDataTable(ds.Tables("CV_TagMaps")))
            End If
            If (Not (ds.Tables("CV_LearningObjectFiles")) Is Nothing) Then
                Me.Tables.Add(New CV_LearningObjectFilesDataTable(ds.Tables("CV_LearningObjectFiles")))
            End If
            If (Not (ds.Tables("CV_PodcastEpisodes")) Is Nothing) Then
                Me.Tables.Add(New CV_PodcastEpisodesDataTable(ds.Tables("CV_PodcastEpisodes")))
            End If
            If (Not (ds.Tables("CV_Lessons")) Is Nothing) Then
                Me.Tables.Add(New CV_LessonsDataTable(ds.Tables("CV_Lessons")))
            End If
            If (Not (ds.Tables("CV_LessonCategories")) Is Nothing) Then
                Me.Tables.Add(New CV_LessonCategoriesDataTable(ds.Tables("CV_LessonCategories")))
            End If
            If (Not (ds.Tables("CV_LessonContent")) Is Nothing) Then
                Me.Tables.Add(New CV_LessonContentDataTable(ds.Tables("CV_LessonContent")))
            End If
            If (Not (ds.Tables("CV_RemoteResources")) Is Nothing) Then
                Me.Tables.Add(New CV_RemoteResourcesDataTable(ds.Tables("CV_RemoteResources")))
            End If
            If (Not (ds.Tables("ImageFiles")) Is Nothing) Then
                Me.Tables.Add(New ImageFilesDataTable(ds.Tables("ImageFiles")))
            End If
            If (Not (ds.Tables("HomeCache")) Is Nothing) Then
                Me.Tables.Add(New HomeCacheDataTable(ds.Tables("HomeCache")))
            End If
            If (Not (ds.Tables("LocalCache")) Is Nothing) Then
                Me.Tables.Add(New LocalCacheDataTable(ds.Tables("LocalCache")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.InitClass
        End If
        Me.GetSerializationData(info, context)
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler Me.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_Categories() As CV_CategoriesDataTable
        Get
            Return Me.tableCV_Categories
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_Series() As CV_SeriesDataTable
        Get
            Return Me.tableCV_Series
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_Videos() As CV_VideosDataTable
        Get
            Return Me.tableCV_Videos
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_VideoChapters() As CV_VideoChaptersDataTable
        Get
            Return Me.tableCV_VideoChapters
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_AudioChapters() As CV_AudioChaptersDataTable
        Get
            Return Me.tableCV_AudioChapters
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_ImageFiles() As CV_ImageFilesDataTable
        Get
            Return Me.tableCV_ImageFiles
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_LearningObjectFiles() As CV_LearningObjectFilesDataTable
        Get
            Return Me.tableCV_LearningObjectFiles
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_PodcastEpisodes() As CV_PodcastEpisodesDataTable
        Get
            Return Me.tableCV_PodcastEpisodes
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_Resources() As CV_ResourcesDataTable
        Get
            Return Me.tableCV_Resources
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_Tags() As CV_TagsDataTable
        Get
            Return Me.tableCV_Tags
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_TagMaps() As CV_TagMapsDataTable
        Get
            Return Me.tableCV_TagMaps
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_AccessRatings() As CV_AccessRatingsDataTable
        Get
            Return Me.tableCV_AccessRatings
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_Lessons() As CV_LessonsDataTable
        Get
            Return Me.tableCV_Lessons
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_LessonCategories() As CV_LessonCategoriesDataTable
        Get
            Return Me.tableCV_LessonCategories
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_LessonContent() As CV_LessonContentDataTable
        Get
            Return Me.tableCV_LessonContent
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CV_RemoteResources() As CV_RemoteResourcesDataTable
        Get
            Return Me.tableCV_RemoteResources
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property VideoDetails() As VideoDetailsDataTable
        Get
            Return Me.tableVideoDetails
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property VideoChapters() As VideoChaptersDataTable
        Get
            Return Me.tableVideoChapters
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property VideoChapterSubtitles() As VideoChapterSubtitlesDataTable
        Get
            Return Me.tableVideoChapterSubtitles
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property Resources() As ResourcesDataTable
        Get
            Return Me.tableResources
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property ImageFiles() As ImageFilesDataTable
        Get
            Return Me.tableImageFiles
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property Tags() As TagsDataTable
        Get
            Return Me.tableTags
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property Drive() As DriveDataTable
        Get
            Return Me.tableDrive
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property HomeCache() As HomeCacheDataTable
        Get
            Return Me.tableHomeCache
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property LocalCache() As LocalCacheDataTable
        Get
            Return Me.tableLocalCache
        End Get
    End Property

    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As ElvaRiaVideo = CType(MyBase.Clone,ElvaRiaVideo)
        cln.InitVars
        Return cln
    End Function

    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function

    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function

    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        Me.Reset
        Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet
        ds.ReadXml(reader)
        If (Not (ds.Tables("CV_Videos")) Is Nothing) Then
            Me.Tables.Add(New CV_VideosDataTable(ds.Tables("CV_Videos")))
        End If
        If (Not (ds.Tables("CV_VideoChapters")) Is Nothing) Then
            Me.Tables.Add(New CV_VideoChaptersDataTable(ds.Tables("CV_VideoChapters")))
        End If
        If (Not (ds.Tables("CV_Resources")) Is Nothing) Then
            Me.Tables.Add(New CV_ResourcesDataTable(ds.Tables("CV_Resources")))
        End If
        If (Not (ds.Tables("VideoDetails")) Is Nothing) Then
            Me.Tables.Add(New VideoDetailsDataTable(ds.Tables("VideoDetails")))
        End If
        If (Not (ds.Tables("VideoChapters")) Is Nothing) Then
            Me.Tables.Add(New VideoChaptersDataTable(ds.Tables("VideoChapters")))
        End If
        If (Not (ds.Tables("Resources")) Is Nothing) Then
            Me.Tables.Add(New ResourcesDataTable(ds.Tables("Resources")))
        End If
        If (Not (ds.Tables("CV_AccessRatings")) Is Nothing) Then
            Me.Tables.Add(New CV_AccessRatingsDataTable(ds.Tables("CV_AccessRatings")))
        End If
        If (Not (ds.Tables("VideoChapterSubtitles")) Is Nothing) Then
            Me.Tables.Add(New VideoChapterSubtitlesDataTable(ds.Tables("VideoChapterSubtitles")))
        End If
        If (Not (ds.Tables("CV_ImageFiles")) Is Nothing) Then
            Me.Tables.Add(New CV_ImageFilesDataTable(ds.Tables("CV_ImageFiles")))
        End If
        If (Not (ds.Tables("CV_AudioChapters")) Is Nothing) Then
            Me.Tables.Add(New CV_AudioChaptersDataTable(ds.Tables("CV_AudioChapters")))
        End If
        If (Not (ds.Tables("CV_Categories")) Is Nothing) Then
            Me.Tables.Add(New CV_CategoriesDataTable(ds.Tables("CV_Categories")))
        End If
        If (Not (ds.Tables("CV_Series")) Is Nothing) Then
            Me.Tables.Add(New CV_SeriesDataTable(ds.Tables("CV_Series")))
        End If
        If (Not (ds.Tables("CV_Tags")) Is Nothing) Then
            Me.Tables.Add(New CV_TagsDataTable(ds.Tables("CV_Tags")))
        End If
        If (Not (ds.Tables("Drive")) Is Nothing) Then
            Me.Tables.Add(New DriveDataTable(ds.Tables("Drive")))
        End If
        If (Not (ds.Tables("Tags")) Is Nothing) Then
            Me.Tables.Add(New TagsDataTable(ds.Tables("Tags")))
        End If
        If (Not (ds.Tables("CV_TagMaps")) Is Nothing) Then
            Me.Tables.Add(New CV_TagMapsDataTable(ds.Tables("CV_TagMaps")))
        End If
        If (Not (ds.Tables("CV_LearningObjectFiles")) Is Nothing) Then
            Me.Tables.Add(New CV_LearningObjectFilesDataTable(ds.Tables("CV_LearningObjectFiles")))
        End If
        If (Not (ds.Tables("CV_PodcastEpisodes")) Is Nothing) Then
            Me.Tables.Add(New CV_PodcastEpisodesDataTable(ds.Tables("CV_PodcastEpisodes")))
        End If
        If (Not (ds.Tables("CV_Lessons")) Is Nothing) Then
            Me.Tables.Add(New CV_LessonsDataTable(ds.Tables("CV_Lessons")))
        End If
        If (Not (ds.Tables("CV_LessonCategories")) Is Nothing) Then
            Me.Tables.Add(New CV_LessonCategoriesDataTable(ds.Tables("CV_LessonCategories")))
        End If
        If (Not (ds.Tables("CV_LessonContent")) Is Nothing) Then
            Me.Tables.Add(New CV_LessonContentDataTable(ds.Tables("CV_LessonContent")))
        End If
        If (Not (ds.Tables("CV_RemoteResources")) Is Nothing) Then
            Me.Tables.Add(New CV_RemoteResourcesDataTable(ds.Tables("CV_RemoteResources")))
        End If
        If (Not (ds.Tables("ImageFiles")) Is Nothing) Then
            Me.Tables.Add(New ImageFilesDataTable(ds.Tables("ImageFiles")))
        End If
        If (Not (ds.Tables("HomeCache")) Is Nothing) Then
            Me.Tables.Add(New HomeCacheDataTable(ds.Tables("HomeCache")))
        End If
        If (Not (ds.Tables("LocalCache")) Is Nothing) Then
            Me.Tables.Add(New LocalCacheDataTable(ds.Tables("LocalCache")))
        End If
        Me.DataSetName = ds.DataSetName
        Me.Prefix = ds.Prefix
        Me.Namespace = ds.Namespace
        Me.Locale = ds.Locale
        Me.CaseSensitive = ds.CaseSensitive
        Me.EnforceConstraints = ds.EnforceConstraints
        Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
        Me.InitVars
    End Sub

    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function

    Friend Overloads Sub InitVars()
        Me.InitVars(true)
    End Sub

    Friend Overloads Sub InitVars(ByVal initTable As Boolean)
        Me.tableCV_Categories = CType(Me.Tables("CV_Categories"),CV_CategoriesDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_Categories) Is Nothing) Then
                Me.tableCV_Categories.InitVars
            End If
        End If
        Me.tableCV_Series = CType(Me.Tables("CV_Series"),CV_SeriesDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_Series) Is Nothing) Then
                Me.tableCV_Series.InitVars
            End If
        End If
        Me.tableCV_Videos = CType(Me.Tables("CV_Videos"),CV_VideosDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_Videos) Is Nothing) Then
                Me.tableCV_Videos.InitVars
            End If
        End If
        Me.tableCV_VideoChapters = CType(Me.Tables("CV_VideoChapters"),CV_VideoChaptersDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_VideoChapters) Is Nothing) Then
                Me.tableCV_VideoChapters.InitVars
            End If
        End If
        Me.tableCV_AudioChapters = CType(Me.Tables("CV_AudioChapters"),CV_AudioChaptersDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_AudioChapters) Is Nothing) Then
                Me.tableCV_AudioChapters.InitVars
            End If
        End If
        Me.tableCV_ImageFiles = CType(Me.Tables("CV_ImageFiles"),CV_ImageFilesDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_ImageFiles) Is Nothing) Then
                Me.tableCV_ImageFiles.InitVars
            End If
        End If
        Me.tableCV_LearningObjectFiles = CType(Me.Tables("CV_LearningObjectFiles"),CV_LearningObjectFilesDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_LearningObjectFiles) Is Nothing) Then
                Me.tableCV_LearningObjectFiles.InitVars
            End If
        End If
        Me.tableCV_PodcastEpisodes = CType(Me.Tables("CV_PodcastEpisodes"),CV_PodcastEpisodesDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_PodcastEpisodes) Is Nothing) Then
                Me.tableCV_PodcastEpisodes.InitVars
            End If
        End If
        Me.tableCV_Resources = CType(Me.Tables("CV_Resources"),CV_ResourcesDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_Resources) Is Nothing) Then
                Me.tableCV_Resources.InitVars
            End If
        End If
        Me.tableCV_Tags = CType(Me.Tables("CV_Tags"),CV_TagsDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_Tags) Is Nothing) Then
                Me.tableCV_Tags.InitVars
            End If
        End If
        Me.tableCV_TagMaps = CType(Me.Tables("CV_TagMaps"),CV_TagMapsDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_TagMaps) Is Nothing) Then
                Me.tableCV_TagMaps.InitVars
            End If
        End If
        Me.tableCV_AccessRatings = CType(Me.Tables("CV_AccessRatings"),CV_AccessRatingsDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_AccessRatings) Is Nothing) Then
                Me.tableCV_AccessRatings.InitVars
            End If
        End If
        Me.tableCV_Lessons = CType(Me.Tables("CV_Lessons"),CV_LessonsDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_Lessons) Is Nothing) Then
                Me.tableCV_Lessons.InitVars
            End If
        End If
        Me.tableCV_LessonCategories = CType(Me.Tables("CV_LessonCategories"),CV_LessonCategoriesDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_LessonCategories) Is Nothing) Then
                Me.tableCV_LessonCategories.InitVars
            End If
        End If
        Me.tableCV_LessonContent = CType(Me.Tables("CV_LessonContent"),CV_LessonContentDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_LessonContent) Is Nothing) Then
                Me.tableCV_LessonContent.InitVars
            End If
        End If
        Me.tableCV_RemoteResources = CType(Me.Tables("CV_RemoteResources"),CV_RemoteResourcesDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCV_RemoteResources) Is Nothing) Then
                Me.tableCV_RemoteResources.InitVars
            End If
        End If
        Me.tableVideoDetails = CType(Me.Tables("VideoDetails"),VideoDetailsDataTable)
        If (initTable = true) Then
            If (Not (Me.tableVideoDetails) Is Nothing) Then
                Me.tableVideoDetails.InitVars
            End If
        End If
        Me.tableVideoChapters = CType(Me.Tables("VideoChapters"),VideoChaptersDataTable)
        If (initTable = true) Then
            If (Not (Me.tableVideoChapters) Is Nothing) Then
                Me.tableVideoChapters.InitVars
            End If
        End If
        Me.tableVideoChapterSubtitles = CType(Me.Tables("VideoChapterSubtitles"),VideoChapterSubtitlesDataTable)
        If (initTable = true) Then
            If (Not (Me.tableVideoChapterSubtitles) Is Nothing) Then
                Me.tableVideoChapterSubtitles.InitVars
            End If
        End If
        Me.tableResources = CType(Me.Tables("Resources"),ResourcesDataTable)
        If (initTable = true) Then
            If (Not (Me.tableResources) Is Nothing) Then
                Me.tableResources.InitVars
            End If
        End If
        Me.tableImageFiles = CType(Me.Tables("ImageFiles"),ImageFilesDataTable)
        If (initTable = true) Then
            If (Not (Me.tableImageFiles) Is Nothing) Then
                Me.tableImageFiles.InitVars
            End If
        End If
        Me.tableTags = CType(Me.Tables("Tags"),TagsDataTable)
        If (initTable = true) Then
            If (Not (Me.tableTags) Is Nothing) Then
                Me.tableTags.InitVars
            End If
        End If
        Me.tableDrive = CType(Me.Tables("Drive"),DriveDataTable)
        If (initTable = true) Then
            If (Not (Me.tableDrive) Is Nothing) Then
                Me.tableDrive.InitVars
            End If
        End If
        Me.tableHomeCache = CType(Me.Tables("HomeCache"),HomeCacheDataTable)
        If (initTable = true) Then
            If (Not (Me.tableHomeCache) Is Nothing) Then
                Me.tableHomeCache.InitVars
            End If
        End If
        Me.tableLocalCache = CType(Me.Tables("LocalCache"),LocalCacheDataTable)
        If (initTable = true) Then
            If (Not (Me.tableLocalCache) Is Nothing) Then
                Me.tableLocalCache.InitVars
            End If
        End If
        Me.relationCV_CategoriesCV_Videos = Me.Relations("CV_CategoriesCV_Videos")
        Me.relationCV_VideosCV_VideoChapters = Me.Relations("CV_VideosCV_VideoChapters")
        Me.relationCV_VideosCV_Resources = Me.Relations("CV_VideosCV_Resources")
        Me.relationCV_VideosCV_ImageFiles = Me.Relations("CV_VideosCV_ImageFiles")
        Me.relationCV_VideosCV_AudioChapters = Me.Relations("CV_VideosCV_AudioChapters")
        Me.relationCV_SeriesCV_Videos = Me.Relations("CV_SeriesCV_Videos")
        Me.relationCV_VideosCV_TagMaps = Me.Relations("CV_VideosCV_TagMaps")
        Me.relationCV_TagsCV_TagMaps = Me.Relations("CV_TagsCV_TagMaps")
    End Sub

    Private Sub InitClass()
        Me.DataSetName = "ElvaRiaVideo"
        Me.EnforceConstraints = true
        Me.tableCV_Categories = New CV_CategoriesDataTable()
        MyBase.Tables.Add(Me.tableCV_Categories)
        Me.tableCV_Series = New CV_SeriesDataTable()
        MyBase.Tables.Add(Me.tableCV_Series)
        Me.tableCV_Videos = New CV_VideosDataTable()
        MyBase.Tables.Add(Me.tableCV_Videos)
        Me.tableCV_VideoChapters = New CV_VideoChaptersDataTable()
        MyBase.Tables.Add(Me.tableCV_VideoChapters)
        Me.tableCV_AudioChapters = New CV_AudioChaptersDataTable()
        MyBase.Tables.Add(Me.tableCV_AudioChapters)
        Me.tableCV_ImageFiles = New CV_ImageFilesDataTable()
        MyBase.Tables.Add(Me.tableCV_ImageFiles)
        Me.tableCV_LearningObjectFiles = New CV_LearningObjectFilesDataTable()
        MyBase.Tables.Add(Me.tableCV_LearningObjectFiles)
        Me.tableCV_PodcastEpisodes = New CV_PodcastEpisodesDataTable()
        MyBase.Tables.Add(Me.tableCV_PodcastEpisodes)
        Me.tableCV_Resources = New CV_ResourcesDataTable()
        MyBase.Tables.Add(Me.tableCV_Resources)
        Me.tableCV_Tags = New CV_TagsDataTable()
        MyBase.Tables.Add(Me.tableCV_Tags)
        Me.tableCV_TagMaps = New CV_TagMapsDataTable()
        MyBase.Tables.Add(Me.tableCV_TagMaps)
        Me.tableCV_AccessRatings = New CV_AccessRatingsDataTable()
        MyBase.Tables.Add(Me.tableCV_AccessRatings)
        Me.tableCV_Lessons = New CV_LessonsDataTable()
        MyBase.Tables.Add(Me.tableCV_Lessons)
        Me.tableCV_LessonCategories = New CV_LessonCategoriesDataTable()
        MyBase.Tables.Add(Me.tableCV_LessonCategories)
        Me.tableCV_LessonContent = New CV_LessonContentDataTable()
        MyBase.Tables.Add(Me.tableCV_LessonContent)
        Me.tableCV_RemoteResources = New CV_RemoteResourcesDataTable()
        MyBase.Tables.Add(Me.tableCV_RemoteResources)
        Me.tableVideoDetails = New VideoDetailsDataTable()
        MyBase.Tables.Add(Me.tableVideoDetails)
        Me.tableVideoChapters = New VideoChaptersDataTable()
        MyBase.Tables.Add(Me.tableVideoChapters)
        Me.tableVideoChapterSubtitles = New VideoChapterSubtitlesDataTable()
        MyBase.Tables.Add(Me.tableVideoChapterSubtitles)
        Me.tableResources = New ResourcesDataTable()
        MyBase.Tables.Add(Me.tableResources)
        Me.tableImageFiles = New ImageFilesDataTable()
        MyBase.Tables.Add(Me.tableImageFiles)
        Me.tableTags = New TagsDataTable()
        MyBase.Tables.Add(Me.tableTags)
        Me.tableDrive = New DriveDataTable()
        MyBase.Tables.Add(Me.tableDrive)
        Me.tableHomeCache = New HomeCacheDataTable()
        MyBase.Tables.Add(Me.tableHomeCache)
        Me.tableLocalCache = New LocalCacheDataTable()
        MyBase.Tables.Add(Me.tableLocalCache)
        Me.relationCV_CategoriesCV_Videos = New Global.System.Data.DataRelation("CV_CategoriesCV_Videos", New Global.System.Data.DataColumn() {Me.tableCV_Categories.IDColumn}, New Global.System.Data.DataColumn() {Me.tableCV_Videos.CategoryIDColumn}, false)
        Me.Relations.Add(Me.relationCV_CategoriesCV_Videos)
        Me.relationCV_VideosCV_VideoChapters = New Global.System.Data.DataRelation("CV_VideosCV_VideoChapters", New Global.System.Data.DataColumn() {Me.tableCV_Videos.IDColumn}, New Global.System.Data.DataColumn() {Me.tableCV_VideoChapters.VideoIDColumn}, false)
        Me.Relations.Add(Me.relationCV_VideosCV_VideoChapters)
        Me.relationCV_VideosCV_Resources = New Global.System.Data.DataRelation("CV_VideosCV_Resources", New Global.System.Data.DataColumn() {Me.tableCV_Videos.IDColumn}, New Global.System.Data.DataColumn() {Me.tableCV_Resources.VideoIDColumn}, false)
        Me.Relations.Add(Me.relationCV_VideosCV_Resources)
        Me.relationCV_VideosCV_ImageFiles = New Global.System.Data.DataRelation("CV_VideosCV_ImageFiles", New Global.System.Data.DataColumn() {Me.tableCV_Videos.IDColumn}, New Global.System.Data.DataColumn() {Me.tableCV_ImageFiles.ImageIDColumn}, false)
        Me.Relations.Add(Me.relationCV_VideosCV_ImageFiles)
        Me.relationCV_VideosCV_AudioChapters = New Global.System.Data.DataRelation("CV_VideosCV_AudioChapters", New Global.System.Data.DataColumn() {Me.tableCV_Videos.IDColumn}, New Global.System.Data.DataColumn() {Me.tableCV_AudioChapters.AudioIDColumn}, false)
        Me.Relations.Add(Me.relationCV_VideosCV_AudioChapters)
        Me.relationCV_SeriesCV_Videos = New Global.System.Data.DataRelation("CV_SeriesCV_Videos", New Global.System.Data.DataColumn() {Me.tableCV_Series.IDColumn}, New Global.System.Data.DataColumn() {Me.tableCV_Videos.SeriesIDColumn}, false)
        Me.Relations.Add(Me.relationCV_SeriesCV_Videos)
        Me.relationCV_VideosCV_TagMaps = New Global.System.Data.DataRelation("CV_VideosCV_TagMaps", New Global.System.Data.DataColumn() {Me.tableCV_Videos.IDColumn}, New Global.System.Data.DataColumn() {Me.tableCV_TagMaps.VideoIDColumn}, false)
        Me.Relations.Add(Me.relationCV_VideosCV_TagMaps)
        Me.relationCV_TagsCV_TagMaps = New Global.System.Data.DataRelation("CV_TagsCV_TagMaps", New Global.System.Data.DataColumn() {Me.tableCV_Tags.IDColumn}, New Global.System.Data.DataColumn() {Me.tableCV_TagMaps.TagIDColumn}, false)
        Me.Relations.Add(Me.relationCV_TagsCV_TagMaps)
    End Sub

    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CollectionChangeEventArgs)
        If (e.Action = Global.System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars
        End If
    End Sub

    Public Delegate Sub CV_CategoriesRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_CategoriesRowChangeEvent)

    Public Delegate Sub CV_SeriesRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_SeriesRowChangeEvent)

    Public Delegate Sub CV_VideosRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_VideosRowChangeEvent)

    Public Delegate Sub CV_VideoChaptersRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_VideoChaptersRowChangeEvent)

    Public Delegate Sub CV_AudioChaptersRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_AudioChaptersRowChangeEvent)

    Public Delegate Sub CV_ImageFilesRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_ImageFilesRowChangeEvent)

    Public Delegate Sub CV_LearningObjectFilesRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_LearningObjectFilesRowChangeEvent)

    Public Delegate Sub CV_PodcastEpisodesRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_PodcastEpisodesRowChangeEvent)

    Public Delegate Sub CV_ResourcesRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_ResourcesRowChangeEvent)

    Public Delegate Sub CV_TagsRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_TagsRowChangeEvent)

    Public Delegate Sub CV_TagMapsRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_TagMapsRowChangeEvent)

    Public Delegate Sub CV_AccessRatingsRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_AccessRatingsRowChangeEvent)

    Public Delegate Sub CV_LessonsRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_LessonsRowChangeEvent)

    Public Delegate Sub CV_LessonCategoriesRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_LessonCategoriesRowChangeEvent)

    Public Delegate Sub CV_LessonContentRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_LessonContentRowChangeEvent)

    Public Delegate Sub CV_RemoteResourcesRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_RemoteResourcesRowChangeEvent)

    Public Delegate Sub VideoDetailsRowChangeEventHandler(ByVal sender As Object, ByVal e As VideoDetailsRowChangeEvent)

    Public Delegate Sub VideoChaptersRowChangeEventHandler(ByVal sender As Object, ByVal e As VideoChaptersRowChangeEvent)

    Public Delegate Sub VideoChapterSubtitlesRowChangeEventHandler(ByVal sender As Object, ByVal e As VideoChapterSubtitlesRowChangeEvent)

    Public Delegate Sub ResourcesRowChangeEventHandler(ByVal sender As Object, ByVal e As ResourcesRowChangeEvent)

    Public Delegate Sub ImageFilesRowChangeEventHandler(ByVal sender As Object, ByVal e As ImageFilesRowChangeEvent)

    Public Delegate Sub TagsRowChangeEventHandler(ByVal sender As Object, ByVal e As TagsRowChangeEvent)

    Public Delegate Sub DriveRowChangeEventHandler(ByVal sender As Object, ByVal e As DriveRowChangeEvent)

    Public Delegate Sub HomeCacheRowChangeEventHandler(ByVal sender As Object, ByVal e As HomeCacheRowChangeEvent)

    Public Delegate Sub LocalCacheRowChangeEventHandler(ByVal sender As Object, ByVal e As LocalCacheRowChangeEvent)

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_CategoriesDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_CategoriesRow)

        Private columnID As Global.System.Data.DataColumn

        Private columnParentID As Global.System.Data.DataColumn

        Private columnCategoryTitle As Global.System.Data.DataColumn

        Private columnPermissionValue As Global.System.Data.DataColumn

        Private columnHomeStatus As Global.System.Data.DataColumn

        Private columnObjectTypeID As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_Categories"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Public ReadOnly Property ParentIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnParentID
            End Get
        End Property

        Public ReadOnly Property CategoryTitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCategoryTitle
            End Get
        End Property

        Public ReadOnly Property PermissionValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPermissionValue
            End Get
        End Property

        Public ReadOnly Property HomeStatusColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnHomeStatus
            End Get
        End Property

        Public ReadOnly Property ObjectTypeIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnObjectTypeID
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_CategoriesRow
            Get
                Return CType(Me.Rows(index),CV_CategoriesRow)
            End Get
        End Property

        Public Event CV_CategoriesRowChanging As CV_CategoriesRowChangeEventHandler

        Public Event CV_CategoriesRowChanged As CV_CategoriesRowChangeEventHandler

        Public Event CV_CategoriesRowDeleting As CV_CategoriesRowChangeEventHandler

        Public Event CV_CategoriesRowDeleted As CV_CategoriesRowChangeEventHandler

        Public Overloads Sub AddCV_CategoriesRow(ByVal row As CV_CategoriesRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddCV_CategoriesRow(ByVal ParentID As Integer, ByVal CategoryTitle As String, ByVal PermissionValue As Integer, ByVal HomeStatus As Integer) As CV_CategoriesRow
            Dim rowCV_CategoriesRow As CV_CategoriesRow = CType(Me.NewRow,CV_CategoriesRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, ParentID, CategoryTitle, PermissionValue, HomeStatus}
            rowCV_CategoriesRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowCV_CategoriesRow)
            Return rowCV_CategoriesRow
        End Function

        Public Function FindByID(ByVal ID As Integer) As CV_CategoriesRow
            Return CType(Me.Rows.Find(New Object() {ID}),CV_CategoriesRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_CategoriesDataTable = CType(MyBase.Clone,CV_CategoriesDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_CategoriesDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnParentID = MyBase.Columns("ParentID")
            Me.columnCategoryTitle = MyBase.Columns("CategoryTitle")
            Me.columnPermissionValue = MyBase.Columns("PermissionValue")
            Me.columnHomeStatus = MyBase.Columns("HomeStatus")
            Me.columnObjectTypeID = MyBase.Columns("ObjectTypeID")
        End Sub

        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnParentID = New Global.System.Data.DataColumn("ParentID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnParentID)
            Me.columnCategoryTitle = New Global.System.Data.DataColumn("CategoryTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCategoryTitle)
            Me.columnPermissionValue = New Global.System.Data.DataColumn("PermissionValue", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPermissionValue)
            Me.columnHomeStatus = New Global.System.Data.DataColumn("HomeStatus", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHomeStatus)
            Me.columnObjectTypeID = New Global.System.Data.DataColumn("ObjectTypeID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnObjectTypeID)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_Categories_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
        End Sub

        Public Function NewCV_CategoriesRow() As CV_CategoriesRow
            Return CType(Me.NewRow,CV_CategoriesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_CategoriesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_CategoriesRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_CategoriesRowChanged(Me, New CV_CategoriesRowChangeEvent(CType(e.Row,CV_CategoriesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_CategoriesRowChanging(Me, New CV_CategoriesRowChangeEvent(CType(e.Row,CV_CategoriesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_CategoriesRowDeleted(Me, New CV_CategoriesRowChangeEvent(CType(e.Row,CV_CategoriesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_CategoriesRowDeleting(Me, New CV_CategoriesRowChangeEvent(CType(e.Row,CV_CategoriesRow), e.Action))
        End Sub

        Public Sub RemoveCV_CategoriesRow(ByVal row As CV_CategoriesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class CV_CategoriesRow
        Inherits Global.System.Data.DataRow

        Private tableCV_Categories As CV_CategoriesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_Categories = CType(Me.Table,CV_CategoriesDataTable)
        End Sub

        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableCV_Categories.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_Categories.IDColumn) = value
            End Set
        End Property

        Public Property ParentID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_Categories.ParentIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ParentID' in table 'CV_Categories' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Categories.ParentIDColumn) = value
            End Set
        End Property

        Public Property CategoryTitle() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_Categories.CategoryTitleColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'CategoryTitle' in table 'CV_Categories' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Categories.CategoryTitleColumn) = value
            End Set
        End Property

        Public Property PermissionValue() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_Categories.PermissionValueColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PermissionValue' in table 'CV_Categories' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Categories.PermissionValueColumn) = value
            End Set
        End Property

        Public Property HomeStatus() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_Categories.HomeStatusColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'HomeStatus' in table 'CV_Categories' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Categories.HomeStatusColumn) = value
            End Set
        End Property

        Public Property ObjectTypeID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_Categories.ObjectTypeIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ObjectTypeID' in table 'CV_Categories' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Categories.ObjectTypeIDColumn) = value
            End Set
        End Property

        Public Function IsObjectTypeIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Categories.ObjectTypeIDColumn)
        End Function

        Public Function IsParentIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Categories.ParentIDColumn)
        End Function

        Public Sub SetParentIDNull()
            Me(Me.tableCV_Categories.ParentIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCategoryTitleNull() As Boolean
            Return Me.IsNull(Me.tableCV_Categories.CategoryTitleColumn)
        End Function

        Public Sub SetCategoryTitleNull()
            Me(Me.tableCV_Categories.CategoryTitleColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPermissionValueNull() As Boolean
            Return Me.IsNull(Me.tableCV_Categories.PermissionValueColumn)
        End Function

        Public Sub SetPermissionValueNull()
            Me(Me.tableCV_Categories.PermissionValueColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsHomeStatusNull() As Boolean
            Return Me.IsNull(Me.tableCV_Categories.HomeStatusColumn)
        End Function

        Public Sub SetHomeStatusNull()
            Me(Me.tableCV_Categories.HomeStatusColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function GetCV_VideosRows() As CV_VideosRow()
            If (Me.Table.ChildRelations("CV_CategoriesCV_Videos") Is Nothing) Then
                Return New CV_VideosRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("CV_CategoriesCV_Videos")),CV_VideosRow())
            End If
        End Function

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class CV_CategoriesRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_CategoriesRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As CV_CategoriesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As CV_CategoriesRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_SeriesDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_SeriesRow)

        Private columnID As Global.System.Data.DataColumn

        Private columnSeriesTitle As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_Series"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Public ReadOnly Property SeriesTitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSeriesTitle
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_SeriesRow
            Get
                Return CType(Me.Rows(index),CV_SeriesRow)
            End Get
        End Property

        Public Event CV_SeriesRowChanging As CV_SeriesRowChangeEventHandler

        Public Event CV_SeriesRowChanged As CV_SeriesRowChangeEventHandler

        Public Event CV_SeriesRowDeleting As CV_SeriesRowChangeEventHandler

        Public Event CV_SeriesRowDeleted As CV_SeriesRowChangeEventHandler

        Public Overloads Sub AddCV_SeriesRow(ByVal row As CV_SeriesRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddCV_SeriesRow(ByVal SeriesTitle As String) As CV_SeriesRow
            Dim rowCV_SeriesRow As CV_SeriesRow = CType(Me.NewRow,CV_SeriesRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, SeriesTitle}
            rowCV_SeriesRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowCV_SeriesRow)
            Return rowCV_SeriesRow
        End Function

        Public Function FindByID(ByVal ID As Integer) As CV_SeriesRow
            Return CType(Me.Rows.Find(New Object() {ID}),CV_SeriesRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_SeriesDataTable = CType(MyBase.Clone,CV_SeriesDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_SeriesDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnSeriesTitle = MyBase.Columns("SeriesTitle")
        End Sub

        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnSeriesTitle = New Global.System.Data.DataColumn("SeriesTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSeriesTitle)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_Series_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
        End Sub

        Public Function NewCV_SeriesRow() As CV_SeriesRow
            Return CType(Me.NewRow,CV_SeriesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_SeriesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_SeriesRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_SeriesRowChanged(Me, New CV_SeriesRowChangeEvent(CType(e.Row,CV_SeriesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_SeriesRowChanging(Me, New CV_SeriesRowChangeEvent(CType(e.Row,CV_SeriesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_SeriesRowDeleted(Me, New CV_SeriesRowChangeEvent(CType(e.Row,CV_SeriesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_SeriesRowDeleting(Me, New CV_SeriesRowChangeEvent(CType(e.Row,CV_SeriesRow), e.Action))
        End Sub

        Public Sub RemoveCV_SeriesRow(ByVal row As CV_SeriesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class CV_SeriesRow
        Inherits Global.System.Data.DataRow

        Private tableCV_Series As CV_SeriesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_Series = CType(Me.Table,CV_SeriesDataTable)
        End Sub

        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableCV_Series.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_Series.IDColumn) = value
            End Set
        End Property

        Public Property SeriesTitle() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_Series.SeriesTitleColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SeriesTitle' in table 'CV_Series' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Series.SeriesTitleColumn) = value
            End Set
        End Property

        Public Function IsSeriesTitleNull() As Boolean
            Return Me.IsNull(Me.tableCV_Series.SeriesTitleColumn)
        End Function

        Public Sub SetSeriesTitleNull()
            Me(Me.tableCV_Series.SeriesTitleColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function GetCV_VideosRows() As CV_VideosRow()
            If (Me.Table.ChildRelations("CV_SeriesCV_Videos") Is Nothing) Then
                Return New CV_VideosRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("CV_SeriesCV_Videos")),CV_VideosRow())
            End If
        End Function

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class CV_SeriesRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_SeriesRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As CV_SeriesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As CV_SeriesRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_VideosDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_VideosRow)

        Private columnID As Global.System.Data.DataColumn

        Private columnCategoryID As Global.System.Data.DataColumn

        Private columnVideoTitle As Global.System.Data.DataColumn

        Private columnCoverImageFile As Global.System.Data.DataColumn

        Private columnDuration As Global.System.Data.DataColumn

        Private columnProdYear As Global.System.Data.DataColumn

        Private columnProducer As Global.System.Data.DataColumn

        Private columnItemCode As Global.System.Data.DataColumn

        Private columnDistributor As Global.System.Data.DataColumn

        Private columnDescription As Global.System.Data.DataColumn

        Private columnExists As Global.System.Data.DataColumn

        Private columnGradeLevel As Global.System.Data.DataColumn

        Private columnLocationRef As Global.System.Data.DataColumn

        Private columnLicenseKey As Global.System.Data.DataColumn

        Private column_Protected As Global.System.Data.DataColumn

        Private columnProtectedKey As Global.System.Data.DataColumn

        Private columnAttributes As Global.System.Data.DataColumn

        Private columnObjectTypeID As Global.System.Data.DataColumn

        Private columnPublisher As Global.System.Data.DataColumn

        Private columnSource As Global.System.Data.DataColumn

        Private columnIntendedAudienceValue As Global.System.Data.DataColumn

        Private columnAudienceRatingID As Global.System.Data.DataColumn

        Private columnPermissionValue As Global.System.Data.DataColumn

        Private columnSourceURL As Global.System.Data.DataColumn

        Private columnCopyrightNotice As Global.System.Data.DataColumn

        Private columnGlobalID As Global.System.Data.DataColumn

        Private columnExportable As Global.System.Data.DataColumn

        Private columnHomeURL As Global.System.Data.DataColumn

        Private columnHomeEmbeddedLink As Global.System.Data.DataColumn

        Private columnHomeID As Global.System.Data.DataColumn

        Private columnHomeStatus As Global.System.Data.DataColumn

        Private columnBroadcastDateTime As Global.System.Data.DataColumn

        Private columnSeriesID As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_Videos"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Public ReadOnly Property CategoryIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCategoryID
            End Get
        End Property

        Public ReadOnly Property VideoTitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVideoTitle
            End Get
        End Property

        Public ReadOnly Property CoverImageFileColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCoverImageFile
            End Get
        End Property

        Public ReadOnly Property DurationColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDuration
            End Get
        End Property

        Public ReadOnly Property ProdYearColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnProdYear
            End Get
        End Property

        Public ReadOnly Property ProducerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnProducer
            End Get
        End Property

        Public ReadOnly Property ItemCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnItemCode
            End Get
        End Property

        Public ReadOnly Property DistributorColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDistributor
            End Get
        End Property

        Public ReadOnly Property DescriptionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDescription
            End Get
        End Property

        Public ReadOnly Property ExistsColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnExists
            End Get
        End Property

        Public ReadOnly Property GradeLevelColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnGradeLevel
            End Get
        End Property

        Public ReadOnly Property LocationRefColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLocationRef
            End Get
        End Property

        Public ReadOnly Property LicenseKeyColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLicenseKey
            End Get
        End Property

        Public ReadOnly Property _ProtectedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.column_Protected
            End Get
        End Property

        Public ReadOnly Property ProtectedKeyColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnProtectedKey
            End Get
        End Property

        Public ReadOnly Property AttributesColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAttributes
            End Get
        End Property

        Public ReadOnly Property ObjectTypeIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnObjectTypeID
            End Get
        End Property

        Public ReadOnly Property PublisherColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPublisher
            End Get
        End Property

        Public ReadOnly Property SourceColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSource
            End Get
        End Property

        Public ReadOnly Property IntendedAudienceValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIntendedAudienceValue
            End Get
        End Property

        Public ReadOnly Property AudienceRatingIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAudienceRatingID
            End Get
        End Property

        Public ReadOnly Property PermissionValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPermissionValue
            End Get
        End Property

        Public ReadOnly Property SourceURLColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSourceURL
            End Get
        End Property

        Public ReadOnly Property CopyrightNoticeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCopyrightNotice
            End Get
        End Property

        Public ReadOnly Property GlobalIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnGlobalID
            End Get
        End Property

        Public ReadOnly Property ExportableColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnExportable
            End Get
        End Property

        Public ReadOnly Property HomeURLColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnHomeURL
            End Get
        End Property

        Public ReadOnly Property HomeEmbeddedLinkColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnHomeEmbeddedLink
            End Get
        End Property

        Public ReadOnly Property HomeIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnHomeID
            End Get
        End Property

        Public ReadOnly Property HomeStatusColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnHomeStatus
            End Get
        End Property

        Public ReadOnly Property BroadcastDateTimeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBroadcastDateTime
            End Get
        End Property

        Public ReadOnly Property SeriesIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSeriesID
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_VideosRow
            Get
                Return CType(Me.Rows(index),CV_VideosRow)
            End Get
        End Property

        Public Event CV_VideosRowChanging As CV_VideosRowChangeEventHandler

        Public Event CV_VideosRowChanged As CV_VideosRowChangeEventHandler

        Public Event CV_VideosRowDeleting As CV_VideosRowChangeEventHandler

        Public Event CV_VideosRowDeleted As CV_VideosRowChangeEventHandler

        Public Overloads Sub AddCV_VideosRow(ByVal row As CV_VideosRow)
            Me.Rows.Add(row)
        End Sub

        Public Function FindByID(ByVal ID As Integer) As CV_VideosRow
            Return CType(Me.Rows.Find(New Object() {ID}),CV_VideosRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_VideosDataTable = CType(MyBase.Clone,CV_VideosDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_VideosDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnCategoryID = MyBase.Columns("CategoryID")
            Me.columnVideoTitle = MyBase.Columns("VideoTitle")
            Me.columnCoverImageFile = MyBase.Columns("CoverImageFile")
            Me.columnDuration = MyBase.Columns("Duration")
            Me.columnProdYear = MyBase.Columns("ProdYear")
            Me.columnProducer = MyBase.Columns("Producer")
            Me.columnItemCode = MyBase.Columns("ItemCode")
            Me.columnDistributor = MyBase.Columns("Distributor")
            Me.columnDescription = MyBase.Columns("Description")
            Me.columnExists = MyBase.Columns("Exists")
            Me.columnGradeLevel = MyBase.Columns("GradeLevel")
            Me.columnLocationRef = MyBase.Columns("LocationRef")
            Me.columnLicenseKey = MyBase.Columns("LicenseKey")
            Me.column_Protected = MyBase.Columns("Protected")
            Me.columnProtectedKey = MyBase.Columns("ProtectedKey")
            Me.columnAttributes = MyBase.Columns("Attributes")
            Me.columnObjectTypeID = MyBase.Columns("ObjectTypeID")
            Me.columnPublisher = MyBase.Columns("Publisher")
            Me.columnSource = MyBase.Columns("Source")
            Me.columnIntendedAudienceValue = MyBase.Columns("IntendedAudienceValue")
            Me.columnAudienceRatingID = MyBase.Columns("AudienceRatingID")
            Me.columnPermissionValue = MyBase.Columns("PermissionValue")
            Me.columnSourceURL = MyBase.Columns("SourceURL")
            Me.columnCopyrightNotice = MyBase.Columns("CopyrightNotice")
            Me.columnGlobalID = MyBase.Columns("GlobalID")
            Me.columnExportable = MyBase.Columns("Exportable")
            Me.columnHomeURL = MyBase.Columns("HomeURL")
            Me.columnHomeEmbeddedLink = MyBase.Columns("HomeEmbeddedLink")
            Me.columnHomeID = MyBase.Columns("HomeID")
            Me.columnHomeStatus = MyBase.Columns("HomeStatus")
            Me.columnBroadcastDateTime = MyBase.Columns("BroadcastDateTime")
            Me.columnSeriesID = MyBase.Columns("SeriesID")
        End Sub

        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnCategoryID = New Global.System.Data.DataColumn("CategoryID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCategoryID)
            Me.columnVideoTitle = New Global.System.Data.DataColumn("VideoTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVideoTitle)
            Me.columnCoverImageFile = New Global.System.Data.DataColumn("CoverImageFile", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCoverImageFile)
            Me.columnDuration = New Global.System.Data.DataColumn("Duration", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDuration)
            Me.columnProdYear = New Global.System.Data.DataColumn("ProdYear", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnProdYear)
            Me.columnProducer = New Global.System.Data.DataColumn("Producer", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnProducer)
            Me.columnItemCode = New Global.System.Data.DataColumn("ItemCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnItemCode)
            Me.columnDistributor = New Global.System.Data.DataColumn("Distributor", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDistributor)
            Me.columnDescription = New Global.System.Data.DataColumn("Description", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDescription)
            Me.columnExists = New Global.System.Data.DataColumn("Exists", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnExists)
            Me.columnGradeLevel = New Global.System.Data.DataColumn("GradeLevel", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnGradeLevel)
            Me.columnLocationRef = New Global.System.Data.DataColumn("LocationRef", GetType(Long), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLocationRef)
            Me.columnLicenseKey = New Global.System.Data.DataColumn("LicenseKey", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLicenseKey)
            Me.column_Protected = New Global.System.Data.DataColumn("Protected", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.column_Protected)
            Me.columnProtectedKey = New Global.System.Data.DataColumn("ProtectedKey", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnProtectedKey)
            Me.columnAttributes = New Global.System.Data.DataColumn("Attributes", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAttributes)
            Me.columnObjectTypeID = New Global.System.Data.DataColumn("ObjectTypeID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnObjectTypeID)
            Me.columnPublisher = New Global.System.Data.DataColumn("Publisher", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPublisher)
            Me.columnSource = New Global.System.Data.DataColumn("Source", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSource)
            Me.columnIntendedAudienceValue = New Global.System.Data.DataColumn("IntendedAudienceValue", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIntendedAudienceValue)
            Me.columnAudienceRatingID = New Global.System.Data.DataColumn("AudienceRatingID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAudienceRatingID)
            Me.columnPermissionValue = New Global.System.Data.DataColumn("PermissionValue", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPermissionValue)
            Me.columnSourceURL = New Global.System.Data.DataColumn("SourceURL", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSourceURL)
            Me.columnCopyrightNotice = New Global.System.Data.DataColumn("CopyrightNotice", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCopyrightNotice)
            Me.columnGlobalID = New Global.System.Data.DataColumn("GlobalID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnGlobalID)
            Me.columnExportable = New Global.System.Data.DataColumn("Exportable", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnExportable)
            Me.columnHomeURL = New Global.System.Data.DataColumn("HomeURL", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHomeURL)
            Me.columnHomeEmbeddedLink = New Global.System.Data.DataColumn("HomeEmbeddedLink", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHomeEmbeddedLink)
            Me.columnHomeID = New Global.System.Data.DataColumn("HomeID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHomeID)
            Me.columnHomeStatus = New Global.System.Data.DataColumn("HomeStatus", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHomeStatus)
            Me.columnBroadcastDateTime = New Global.System.Data.DataColumn("BroadcastDateTime", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBroadcastDateTime)
            Me.columnSeriesID = New Global.System.Data.DataColumn("SeriesID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSeriesID)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_Videos_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
            Me.columnExists.DefaultValue = CType(0,Integer)
            Me.columnSeriesID.DefaultValue = CType(0,Integer)
        End Sub

        Public Function NewCV_VideosRow() As CV_VideosRow
            Return CType(Me.NewRow,CV_VideosRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_VideosRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_VideosRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_VideosRowChanged(Me, New CV_VideosRowChangeEvent(CType(e.Row,CV_VideosRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_VideosRowChanging(Me, New CV_VideosRowChangeEvent(CType(e.Row,CV_VideosRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_VideosRowDeleted(Me, New CV_VideosRowChangeEvent(CType(e.Row,CV_VideosRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_VideosRowDeleting(Me, New CV_VideosRowChangeEvent(CType(e.Row,CV_VideosRow), e.Action))
        End Sub

        Public Sub RemoveCV_VideosRow(ByVal row As CV_VideosRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <Global.System.Diagnostics.DebuggerStepThrough()>  _
    Partial Public Class CV_VideosRow
        Inherits Global.System.Data.DataRow

        Private tableCV_Videos As CV_VideosDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_Videos = CType(Me.Table,CV_VideosDataTable)
        End Sub

        Public Property ID As Integer
            Get
                Return CType(Me(Me.tableCV_Videos.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_Videos.IDColumn) = value
            End Set
        End Property

        Public Property CategoryID As Integer
            Get
                If Me.IsCategoryIDNull Then
                    Return -1
                Else
                    Return CType(Me(Me.tableCV_Videos.CategoryIDColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.CategoryIDColumn) = value
            End Set
        End Property

        Public Property VideoTitle As String
            Get
                If Me.IsVideoTitleNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.VideoTitleColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.VideoTitleColumn) = value
            End Set
        End Property

        Public Property CoverImageFile As String
            Get
                If Me.IsCoverImageFileNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.CoverImageFileColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.CoverImageFileColumn) = value
            End Set
        End Property

        Public Property Duration As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_Videos.DurationColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Videos.DurationColumn) = value
            End Set
        End Property

        Public Property ProdYear As String
            Get
                If Me.IsProdYearNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.ProdYearColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.ProdYearColumn) = value
            End Set
        End Property

        Public Property Producer As String
            Get
                If Me.IsProducerNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.ProducerColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.ProducerColumn) = value
            End Set
        End Property

        Public Property ItemCode As String
            Get
                If Me.IsItemCodeNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.ItemCodeColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.ItemCodeColumn) = value
            End Set
        End Property

        Public Property Distributor As String
            Get
                If Me.IsDistributorNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.DistributorColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.DistributorColumn) = value
            End Set
        End Property

        Public Property Description As String
            Get
                If Me.IsDescriptionNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.DescriptionColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.DescriptionColumn) = value
            End Set
        End Property

        Public Property Exists As Integer
            Get
                If Me.IsExistsNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.ExistsColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.ExistsColumn) = value
            End Set
        End Property

        Public Property GradeLevel As String
            Get
                If Me.IsGradeLevelNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.GradeLevelColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.GradeLevelColumn) = value
            End Set
        End Property

        Public Property LocationRef As Long
            Get
                If Me.IsLocationRefNull Then
                    Return -1
                Else
                    Return CType(Me(Me.tableCV_Videos.LocationRefColumn),Long)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.LocationRefColumn) = value
            End Set
        End Property

        Public Property LicenseKey As String
            Get
                If Me.IsLicenseKeyNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.LicenseKeyColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.LicenseKeyColumn) = value
            End Set
        End Property

        Public Property _Protected As Integer
            Get
                If Me.Is_ProtectedNull Then
                    Return -1
                Else
                    Return CType(Me(Me.tableCV_Videos._ProtectedColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos._ProtectedColumn) = value
            End Set
        End Property

        Public Property ProtectedKey As String
            Get
                If Me.IsProtectedKeyNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.ProtectedKeyColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.ProtectedKeyColumn) = value
            End Set
        End Property

        Public Property Attributes As Integer
            Get
                If Me.IsAttributesNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.AttributesColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.AttributesColumn) = value
            End Set
        End Property

        Public Property ObjectTypeID As Integer
            Get
                If Me.IsObjectTypeIDNull Then
                    Return -1
                Else
                    Return CType(Me(Me.tableCV_Videos.ObjectTypeIDColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.ObjectTypeIDColumn) = value
            End Set
        End Property

        Public Property Publisher As String
            Get
                If Me.IsPublisherNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.PublisherColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.PublisherColumn) = value
            End Set
        End Property

        Public Property Source As String
            Get
                If Me.IsSourceNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.SourceColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.SourceColumn) = value
            End Set
        End Property

        Public Property IntendedAudienceValue As Integer
            Get
                If Me.IsIntendedAudienceValueNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.IntendedAudienceValueColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.IntendedAudienceValueColumn) = value
            End Set
        End Property

        Public Property AudienceRatingID As Integer
            Get
                If Me.IsAudienceRatingIDNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.AudienceRatingIDColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.AudienceRatingIDColumn) = value
            End Set
        End Property

        Public Property PermissionValue As Integer
            Get
                If Me.IsPermissionValueNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.PermissionValueColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.PermissionValueColumn) = value
            End Set
        End Property

        Public Property SourceURL As String
            Get
                If Me.IsSourceURLNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.SourceURLColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.SourceURLColumn) = value
            End Set
        End Property

        Public Property CopyrightNotice As String
            Get
                If Me.IsCopyrightNoticeNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.CopyrightNoticeColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.CopyrightNoticeColumn) = value
            End Set
        End Property

        Public Property GlobalID As Integer
            Get
                If Me.IsGlobalIDNull Then
                    Return -1
                Else
                    Return CType(Me(Me.tableCV_Videos.GlobalIDColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.GlobalIDColumn) = value
            End Set
        End Property

        Public Property Exportable As Integer
            Get
                If Me.IsExportableNull Then
                    Return 1
                Else
                    Return CType(Me(Me.tableCV_Videos.ExportableColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.ExportableColumn) = value
            End Set
        End Property

        Public Property HomeURL As String
            Get
                If Me.IsHomeURLNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.HomeURLColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.HomeURLColumn) = value
            End Set
        End Property

        Public Property HomeEmbeddedLink As String
            Get
                If Me.IsHomeEmbeddedLinkNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.HomeEmbeddedLinkColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.HomeEmbeddedLinkColumn) = value
            End Set
        End Property

        Public Property HomeID As Integer
            Get
                If Me.IsHomeIDNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.HomeIDColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.HomeIDColumn) = value
            End Set
        End Property

        Public Property HomeStatus As Integer
            Get
                If Me.IsHomeStatusNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.HomeStatusColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.HomeStatusColumn) = value
            End Set
        End Property

        Public Property BroadcastDateTime As Date
            Get
                Try 
                    Return CType(Me(Me.tableCV_Videos.BroadcastDateTimeColumn),Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Videos.BroadcastDateTimeColumn) = value
            End Set
        End Property

        Public Property SeriesID As Integer
            Get
                If Me.IsSeriesIDNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.SeriesIDColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.SeriesIDColumn) = value
            End Set
        End Property

        Public Property CV_CategoriesRow As CV_CategoriesRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("CV_CategoriesCV_Videos")),CV_CategoriesRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("CV_CategoriesCV_Videos"))
            End Set
        End Property

        Public Property CV_SeriesRow As CV_SeriesRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("CV_SeriesCV_Videos")),CV_SeriesRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("CV_SeriesCV_Videos"))
            End Set
        End Property

        Public Function IsCategoryIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.CategoryIDColumn)
        End Function

        Public Sub SetCategoryIDNull()
            Me(Me.tableCV_Videos.CategoryIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsVideoTitleNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.VideoTitleColumn)
        End Function

        Public Sub SetVideoTitleNull()
            Me(Me.tableCV_Videos.VideoTitleColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCoverImageFileNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.CoverImageFileColumn)
        End Function

        Public Sub SetCoverImageFileNull()
            Me(Me.tableCV_Videos.CoverImageFileColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDurationNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.DurationColumn)
        End Function

        Public Sub SetDurationNull()
            Me(Me.tableCV_Videos.DurationColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsProdYearNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.ProdYearColumn)
        End Function

        Public Sub SetProdYearNull()
            Me(Me.tableCV_Videos.ProdYearColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsProducerNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.ProducerColumn)
        End Function

        Public Sub SetProducerNull()
            Me(Me.tableCV_Videos.ProducerColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsItemCodeNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.ItemCodeColumn)
        End Function

        Public Sub SetItemCodeNull()
            Me(Me.tableCV_Videos.ItemCodeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDistributorNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.DistributorColumn)
        End Function

        Public Sub SetDistributorNull()
            Me(Me.tableCV_Videos.DistributorColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDescriptionNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.DescriptionColumn)
        End Function

        Public Sub SetDescriptionNull()
            Me(Me.tableCV_Videos.DescriptionColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsExistsNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.ExistsColumn)
        End Function

        Public Sub SetExistsNull()
            Me(Me.tableCV_Videos.ExistsColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsGradeLevelNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.GradeLevelColumn)
        End Function

        Public Sub SetGradeLevelNull()
            Me(Me.tableCV_Videos.GradeLevelColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsLocationRefNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.LocationRefColumn)
        End Function

        Public Sub SetLocationRefNull()
            Me(Me.tableCV_Videos.LocationRefColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsLicenseKeyNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.LicenseKeyColumn)
        End Function

        Public Sub SetLicenseKeyNull()
            Me(Me.tableCV_Videos.LicenseKeyColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function Is_ProtectedNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos._ProtectedColumn)
        End Function

        Public Sub Set_ProtectedNull()
            Me(Me.tableCV_Videos._ProtectedColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsProtectedKeyNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.ProtectedKeyColumn)
        End Function

        Public Sub SetProtectedKeyNull()
            Me(Me.tableCV_Videos.ProtectedKeyColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsAttributesNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.AttributesColumn)
        End Function

        Public Sub SetAttributesNull()
            Me(Me.tableCV_Videos.AttributesColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsObjectTypeIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.ObjectTypeIDColumn)
        End Function

        Public Sub SetObjectTypeIDNull()
            Me(Me.tableCV_Videos.ObjectTypeIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPublisherNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.PublisherColumn)
        End Function

        Public Sub SetPublisherNull()
            Me(Me.tableCV_Videos.PublisherColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSourceNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.SourceColumn)
        End Function

        Public Sub SetSourceNull()
            Me(Me.tableCV_Videos.SourceColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsIntendedAudienceValueNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.IntendedAudienceValueColumn)
        End Function

        Public Sub SetIntendedAudienceValueNull()
            Me(Me.tableCV_Videos.IntendedAudienceValueColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsAudienceRatingIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.AudienceRatingIDColumn)
        End Function

        Public Sub SetAudienceRatingIDNull()
            Me(Me.tableCV_Videos.AudienceRatingIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPermissionValueNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.PermissionValueColumn)
        End Function

        Public Sub SetPermissionValueNull()
            Me(Me.tableCV_Videos.PermissionValueColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSourceURLNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.SourceURLColumn)
        End Function

        Public Sub SetSourceURLNull()
            Me(Me.tableCV_Videos.SourceURLColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCopyrightNoticeNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.CopyrightNoticeColumn)
        End Function

        Public Sub SetCopyrightNoticeNull()
            Me(Me.tableCV_Videos.CopyrightNoticeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsGlobalIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.GlobalIDColumn)
        End Function

        Public Sub SetGlobalIDNull()
            Me(Me.tableCV_Videos.GlobalIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsExportableNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.ExportableColumn)
        End Function

        Public Sub SetExportableNull()
            Me(Me.tableCV_Videos.ExportableColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsHomeURLNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.HomeURLColumn)
        End Function

        Public Sub SetHomeURLNull()
            Me(Me.tableCV_Videos.HomeURLColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsHomeEmbeddedLinkNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.HomeEmbeddedLinkColumn)
        End Function

        Public Sub SetHomeEmbeddedLinkNull()
            Me(Me.tableCV_Videos.HomeEmbeddedLinkColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsHomeIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.HomeIDColumn)
        End Function

        Public Sub SetHomeIDNull()
            Me(Me.tableCV_Videos.HomeIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsHomeStatusNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.HomeStatusColumn)
        End Function

        Public Sub SetHomeStatusNull()
            Me(Me.tableCV_Videos.HomeStatusColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsBroadcastDateTimeNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.BroadcastDateTimeColumn)
        End Function

        Public Sub SetBroadcastDateTimeNull()
            Me(Me.tableCV_Videos.BroadcastDateTimeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSeriesIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.SeriesIDColumn)
        End Function

        Public Sub SetSeriesIDNull()
            Me(Me.tableCV_Videos.SeriesIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function GetCV_VideoChaptersRows() As CV_VideoChaptersRow()
            If (Me.Table.ChildRelations("CV_VideosCV_VideoChapters") Is Nothing) Then
                Return New CV_VideoChaptersRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("CV_VideosCV_VideoChapters")),CV_VideoChaptersRow())
            End If
        End Function

        Public Function GetCV_ResourcesRows() As CV_ResourcesRow()
            If (Me.Table.ChildRelations("CV_VideosCV_Resources") Is Nothing) Then
                Return New CV_ResourcesRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("CV_VideosCV_Resources")),CV_ResourcesRow())
            End If
        End Function

        Public Function GetCV_ImageFilesRows() As CV_ImageFilesRow()
            If (Me.Table.ChildRelations("CV_VideosCV_ImageFiles") Is Nothing) Then
                Return New CV_ImageFilesRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("CV_VideosCV_ImageFiles")),CV_ImageFilesRow())
            End If
        End Function

        Public Function GetCV_AudioChaptersRows() As CV_AudioChaptersRow()
            If (Me.Table.ChildRelations("CV_VideosCV_AudioChapters") Is Nothing) Then
                Return New CV_AudioChaptersRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("CV_VideosCV_AudioChapters")),CV_AudioChaptersRow())
            End If
        End Function

        Public Function GetCV_TagMapsRows() As CV_TagMapsRow()
            If (Me.Table.ChildRelations("CV_VideosCV_TagMaps") Is Nothing) Then
                Return New CV_TagMapsRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("CV_VideosCV_TagMaps")),CV_TagMapsRow())
            End If
        End Function

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class CV_VideosRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_VideosRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As CV_VideosRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As CV_VideosRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_VideoChaptersDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_VideoChaptersRow)

        Private columnID As Global.System.Data.DataColumn

        Private columnVideoID As Global.System.Data.DataColumn

        Private columnChapterNumber As Global.System.Data.DataColumn

        Private columnChapterTime As Global.System.Data.DataColumn

        Private columnChapterTitle As Global.System.Data.DataColumn

        Private columnFileExtension As Global.System.Data.DataColumn

        Private columnFileSize As Global.System.Data.DataColumn

        Private columnFileStatus As Global.System.Data.DataColumn

        Private columnChecksum As Global.System.Data.DataColumn

        Private columnPermissionValue As Global.System.Data.DataColumn

        Private columnSubtitleAvailable As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_VideoChapters"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Public ReadOnly Property VideoIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVideoID
            End Get
        End Property

        Public ReadOnly Property ChapterNumberColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnChapterNumber
            End Get
        End Property

        Public ReadOnly Property ChapterTimeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnChapterTime
            End Get
        End Property

        Public ReadOnly Property ChapterTitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnChapterTitle
            End Get
        End Property

        Public ReadOnly Property FileExtensionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileExtension
            End Get
        End Property

        Public ReadOnly Property FileSizeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileSize
            End Get
        End Property

        Public ReadOnly Property FileStatusColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileStatus
            End Get
        End Property

        Public ReadOnly Property ChecksumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnChecksum
            End Get
        End Property

        Public ReadOnly Property PermissionValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPermissionValue
            End Get
        End Property

        Public ReadOnly Property SubtitleAvailableColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSubtitleAvailable
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_VideoChaptersRow
            Get
                Return CType(Me.Rows(index),CV_VideoChaptersRow)
            End Get
        End Property

        Public Event CV_VideoChaptersRowChanging As CV_VideoChaptersRowChangeEventHandler

        Public Event CV_VideoChaptersRowChanged As CV_VideoChaptersRowChangeEventHandler

        Public Event CV_VideoChaptersRowDeleting As CV_VideoChaptersRowChangeEventHandler

        Public Event CV_VideoChaptersRowDeleted As CV_VideoChaptersRowChangeEventHandler

        Public Overloads Sub AddCV_VideoChaptersRow(ByVal row As CV_VideoChaptersRow)
            Me.Rows.Add(row)
        End Sub

        Public Function FindByID(ByVal ID As Integer) As CV_VideoChaptersRow
            Return CType(Me.Rows.Find(New Object() {ID}),CV_VideoChaptersRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_VideoChaptersDataTable = CType(MyBase.Clone,CV_VideoChaptersDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_VideoChaptersDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnVideoID = MyBase.Columns("VideoID")
            Me.columnChapterNumber = MyBase.Columns("ChapterNumber")
            Me.columnChapterTime = MyBase.Columns("ChapterTime")
            Me.columnChapterTitle = MyBase.Columns("ChapterTitle")
            Me.columnFileExtension = MyBase.Columns("FileExtension")
            Me.columnFileSize = MyBase.Columns("FileSize")
            Me.columnFileStatus = MyBase.Columns("FileStatus")
            Me.columnChecksum = MyBase.Columns("Checksum")
            Me.columnPermissionValue = MyBase.Columns("PermissionValue")
            Me.columnSubtitleAvailable = MyBase.Columns("SubtitleAvailable")
        End Sub

        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnVideoID = New Global.System.Data.DataColumn("VideoID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVideoID)
            Me.columnChapterNumber = New Global.System.Data.DataColumn("ChapterNumber", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChapterNumber)
            Me.columnChapterTime = New Global.System.Data.DataColumn("ChapterTime", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChapterTime)
            Me.columnChapterTitle = New Global.System.Data.DataColumn("ChapterTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChapterTitle)
            Me.columnFileExtension = New Global.System.Data.DataColumn("FileExtension", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileExtension)
            Me.columnFileSize = New Global.System.Data.DataColumn("FileSize", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileSize)
            Me.columnFileStatus = New Global.System.Data.DataColumn("FileStatus", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileStatus)
            Me.columnChecksum = New Global.System.Data.DataColumn("Checksum", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChecksum)
            Me.columnPermissionValue = New Global.System.Data.DataColumn("PermissionValue", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPermissionValue)
            Me.columnSubtitleAvailable = New Global.System.Data.DataColumn("SubtitleAvailable", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSubtitleAvailable)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_VideoChapters_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
        End Sub

        Public Function NewCV_VideoChaptersRow() As CV_VideoChaptersRow
            Return CType(Me.NewRow,CV_VideoChaptersRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_VideoChaptersRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_VideoChaptersRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_VideoChaptersRowChanged(Me, New CV_VideoChaptersRowChangeEvent(CType(e.Row,CV_VideoChaptersRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_VideoChaptersRowChanging(Me, New CV_VideoChaptersRowChangeEvent(CType(e.Row,CV_VideoChaptersRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_VideoChaptersRowDeleted(Me, New CV_VideoChaptersRowChangeEvent(CType(e.Row,CV_VideoChaptersRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_VideoChaptersRowDeleting(Me, New CV_VideoChaptersRowChangeEvent(CType(e.Row,CV_VideoChaptersRow), e.Action))
        End Sub

        Public Sub RemoveCV_VideoChaptersRow(ByVal row As CV_VideoChaptersRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class CV_VideoChaptersRow
        Inherits Global.System.Data.DataRow

        Private tableCV_VideoChapters As CV_VideoChaptersDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_VideoChapters = CType(Me.Table,CV_VideoChaptersDataTable)
        End Sub

        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableCV_VideoChapters.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_VideoChapters.IDColumn) = value
            End Set
        End Property

        Public Property VideoID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_VideoChapters.VideoIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'VideoID' in table 'CV_VideoChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_VideoChapters.VideoIDColumn) = value
            End Set
        End Property

        Public Property ChapterNumber() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_VideoChapters.ChapterNumberColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ChapterNumber' in table 'CV_VideoChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_VideoChapters.ChapterNumberColumn) = value
            End Set
        End Property

        Public Property ChapterTime() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_VideoChapters.ChapterTimeColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ChapterTime' in table 'CV_VideoChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_VideoChapters.ChapterTimeColumn) = value
            End Set
        End Property

        Public Property ChapterTitle() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_VideoChapters.ChapterTitleColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ChapterTitle' in table 'CV_VideoChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_VideoChapters.ChapterTitleColumn) = value
            End Set
        End Property

        Public Property FileExtension() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_VideoChapters.FileExtensionColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileExtension' in table 'CV_VideoChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_VideoChapters.FileExtensionColumn) = value
            End Set
        End Property

        Public Property FileSize() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_VideoChapters.FileSizeColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileSize' in table 'CV_VideoChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_VideoChapters.FileSizeColumn) = value
            End Set
        End Property

        Public Property FileStatus() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_VideoChapters.FileStatusColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileStatus' in table 'CV_VideoChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_VideoChapters.FileStatusColumn) = value
            End Set
        End Property

        Public Property Checksum() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_VideoChapters.ChecksumColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Checksum' in table 'CV_VideoChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_VideoChapters.ChecksumColumn) = value
            End Set
        End Property

        Public Property PermissionValue() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_VideoChapters.PermissionValueColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PermissionValue' in table 'CV_VideoChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_VideoChapters.PermissionValueColumn) = value
            End Set
        End Property

        Public Property SubtitleAvailable() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_VideoChapters.SubtitleAvailableColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SubtitleAvailable' in table 'CV_VideoChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_VideoChapters.SubtitleAvailableColumn) = value
            End Set
        End Property

        Public Property CV_VideosRow() As CV_VideosRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("CV_VideosCV_VideoChapters")),CV_VideosRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("CV_VideosCV_VideoChapters"))
            End Set
        End Property

        Public Function IsVideoIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_VideoChapters.VideoIDColumn)
        End Function

        Public Sub SetVideoIDNull()
            Me(Me.tableCV_VideoChapters.VideoIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsChapterNumberNull() As Boolean
            Return Me.IsNull(Me.tableCV_VideoChapters.ChapterNumberColumn)
        End Function

        Public Sub SetChapterNumberNull()
            Me(Me.tableCV_VideoChapters.ChapterNumberColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsChapterTimeNull() As Boolean
            Return Me.IsNull(Me.tableCV_VideoChapters.ChapterTimeColumn)
        End Function

        Public Sub SetChapterTimeNull()
            Me(Me.tableCV_VideoChapters.ChapterTimeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsChapterTitleNull() As Boolean
            Return Me.IsNull(Me.tableCV_VideoChapters.ChapterTitleColumn)
        End Function

        Public Sub SetChapterTitleNull()
            Me(Me.tableCV_VideoChapters.ChapterTitleColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileExtensionNull() As Boolean
            Return Me.IsNull(Me.tableCV_VideoChapters.FileExtensionColumn)
        End Function

        Public Sub SetFileExtensionNull()
            Me(Me.tableCV_VideoChapters.FileExtensionColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileSizeNull() As Boolean
            Return Me.IsNull(Me.tableCV_VideoChapters.FileSizeColumn)
        End Function

        Public Sub SetFileSizeNull()
            Me(Me.tableCV_VideoChapters.FileSizeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileStatusNull() As Boolean
            Return Me.IsNull(Me.tableCV_VideoChapters.FileStatusColumn)
        End Function

        Public Sub SetFileStatusNull()
            Me(Me.tableCV_VideoChapters.FileStatusColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsChecksumNull() As Boolean
            Return Me.IsNull(Me.tableCV_VideoChapters.ChecksumColumn)
        End Function

        Public Sub SetChecksumNull()
            Me(Me.tableCV_VideoChapters.ChecksumColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPermissionValueNull() As Boolean
            Return Me.IsNull(Me.tableCV_VideoChapters.PermissionValueColumn)
        End Function

        Public Sub SetPermissionValueNull()
            Me(Me.tableCV_VideoChapters.PermissionValueColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSubtitleAvailableNull() As Boolean
            Return Me.IsNull(Me.tableCV_VideoChapters.SubtitleAvailableColumn)
        End Function

        Public Sub SetSubtitleAvailableNull()
            Me(Me.tableCV_VideoChapters.SubtitleAvailableColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class CV_VideoChaptersRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_VideoChaptersRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As CV_VideoChaptersRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As CV_VideoChaptersRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_AudioChaptersDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_AudioChaptersRow)

        Private columnID As Global.System.Data.DataColumn

        Private columnAudioID As Global.System.Data.DataColumn

        Private columnChapterNumber As Global.System.Data.DataColumn

        Private columnChapterTime As Global.System.Data.DataColumn

        Private columnChapterTitle As Global.System.Data.DataColumn

        Private columnFileExtension As Global.System.Data.DataColumn

        Private columnFileSize As Global.System.Data.DataColumn

        Private columnFileStatus As Global.System.Data.DataColumn

        Private columnChecksum As Global.System.Data.DataColumn

        Private columnPermissionValue As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_AudioChapters"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Public ReadOnly Property AudioIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAudioID
            End Get
        End Property

        Public ReadOnly Property ChapterNumberColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnChapterNumber
            End Get
        End Property

        Public ReadOnly Property ChapterTimeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnChapterTime
            End Get
        End Property

        Public ReadOnly Property ChapterTitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnChapterTitle
            End Get
        End Property

        Public ReadOnly Property FileExtensionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileExtension
            End Get
        End Property

        Public ReadOnly Property FileSizeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileSize
            End Get
        End Property

        Public ReadOnly Property FileStatusColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileStatus
            End Get
        End Property

        Public ReadOnly Property ChecksumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnChecksum
            End Get
        End Property

        Public ReadOnly Property PermissionValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPermissionValue
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_AudioChaptersRow
            Get
                Return CType(Me.Rows(index),CV_AudioChaptersRow)
            End Get
        End Property

        Public Event CV_AudioChaptersRowChanging As CV_AudioChaptersRowChangeEventHandler

        Public Event CV_AudioChaptersRowChanged As CV_AudioChaptersRowChangeEventHandler

        Public Event CV_AudioChaptersRowDeleting As CV_AudioChaptersRowChangeEventHandler

        Public Event CV_AudioChaptersRowDeleted As CV_AudioChaptersRowChangeEventHandler

        Public Overloads Sub AddCV_AudioChaptersRow(ByVal row As CV_AudioChaptersRow)
            Me.Rows.Add(row)
        End Sub

        Public Function FindByID(ByVal ID As Integer) As CV_AudioChaptersRow
            Return CType(Me.Rows.Find(New Object() {ID}),CV_AudioChaptersRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_AudioChaptersDataTable = CType(MyBase.Clone,CV_AudioChaptersDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_AudioChaptersDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnAudioID = MyBase.Columns("AudioID")
            Me.columnChapterNumber = MyBase.Columns("ChapterNumber")
            Me.columnChapterTime = MyBase.Columns("ChapterTime")
            Me.columnChapterTitle = MyBase.Columns("ChapterTitle")
            Me.columnFileExtension = MyBase.Columns("FileExtension")
            Me.columnFileSize = MyBase.Columns("FileSize")
            Me.columnFileStatus = MyBase.Columns("FileStatus")
            Me.columnChecksum = MyBase.Columns("Checksum")
            Me.columnPermissionValue = MyBase.Columns("PermissionValue")
        End Sub

        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnAudioID = New Global.System.Data.DataColumn("AudioID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAudioID)
            Me.columnChapterNumber = New Global.System.Data.DataColumn("ChapterNumber", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChapterNumber)
            Me.columnChapterTime = New Global.System.Data.DataColumn("ChapterTime", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChapterTime)
            Me.columnChapterTitle = New Global.System.Data.DataColumn("ChapterTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChapterTitle)
            Me.columnFileExtension = New Global.System.Data.DataColumn("FileExtension", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileExtension)
            Me.columnFileSize = New Global.System.Data.DataColumn("FileSize", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileSize)
            Me.columnFileStatus = New Global.System.Data.DataColumn("FileStatus", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileStatus)
            Me.columnChecksum = New Global.System.Data.DataColumn("Checksum", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChecksum)
            Me.columnPermissionValue = New Global.System.Data.DataColumn("PermissionValue", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPermissionValue)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_AudioChapters_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
        End Sub

        Public Function NewCV_AudioChaptersRow() As CV_AudioChaptersRow
            Return CType(Me.NewRow,CV_AudioChaptersRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_AudioChaptersRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_AudioChaptersRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_AudioChaptersRowChanged(Me, New CV_AudioChaptersRowChangeEvent(CType(e.Row,CV_AudioChaptersRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_AudioChaptersRowChanging(Me, New CV_AudioChaptersRowChangeEvent(CType(e.Row,CV_AudioChaptersRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_AudioChaptersRowDeleted(Me, New CV_AudioChaptersRowChangeEvent(CType(e.Row,CV_AudioChaptersRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_AudioChaptersRowDeleting(Me, New CV_AudioChaptersRowChangeEvent(CType(e.Row,CV_AudioChaptersRow), e.Action))
        End Sub

        Public Sub RemoveCV_AudioChaptersRow(ByVal row As CV_AudioChaptersRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class CV_AudioChaptersRow
        Inherits Global.System.Data.DataRow

        Private tableCV_AudioChapters As CV_AudioChaptersDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_AudioChapters = CType(Me.Table,CV_AudioChaptersDataTable)
        End Sub

        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableCV_AudioChapters.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_AudioChapters.IDColumn) = value
            End Set
        End Property

        Public Property AudioID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_AudioChapters.AudioIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'AudioID' in table 'CV_AudioChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_AudioChapters.AudioIDColumn) = value
            End Set
        End Property

        Public Property ChapterNumber() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_AudioChapters.ChapterNumberColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ChapterNumber' in table 'CV_AudioChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_AudioChapters.ChapterNumberColumn) = value
            End Set
        End Property

        Public Property ChapterTime() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_AudioChapters.ChapterTimeColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ChapterTime' in table 'CV_AudioChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_AudioChapters.ChapterTimeColumn) = value
            End Set
        End Property

        Public Property ChapterTitle() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_AudioChapters.ChapterTitleColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ChapterTitle' in table 'CV_AudioChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_AudioChapters.ChapterTitleColumn) = value
            End Set
        End Property

        Public Property FileExtension() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_AudioChapters.FileExtensionColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileExtension' in table 'CV_AudioChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_AudioChapters.FileExtensionColumn) = value
            End Set
        End Property

        Public Property FileSize() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_AudioChapters.FileSizeColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileSize' in table 'CV_AudioChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_AudioChapters.FileSizeColumn) = value
            End Set
        End Property

        Public Property FileStatus() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_AudioChapters.FileStatusColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileStatus' in table 'CV_AudioChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_AudioChapters.FileStatusColumn) = value
            End Set
        End Property

        Public Property Checksum() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_AudioChapters.ChecksumColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Checksum' in table 'CV_AudioChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_AudioChapters.ChecksumColumn) = value
            End Set
        End Property

        Public Property PermissionValue() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_AudioChapters.PermissionValueColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PermissionValue' in table 'CV_AudioChapters' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_AudioChapters.PermissionValueColumn) = value
            End Set
        End Property

        Public Property CV_VideosRow() As CV_VideosRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("CV_VideosCV_AudioChapters")),CV_VideosRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("CV_VideosCV_AudioChapters"))
            End Set
        End Property

        Public Function IsAudioIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_AudioChapters.AudioIDColumn)
        End Function

        Public Sub SetAudioIDNull()
            Me(Me.tableCV_AudioChapters.AudioIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsChapterNumberNull() As Boolean
            Return Me.IsNull(Me.tableCV_AudioChapters.ChapterNumberColumn)
        End Function

        Public Sub SetChapterNumberNull()
            Me(Me.tableCV_AudioChapters.ChapterNumberColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsChapterTimeNull() As Boolean
            Return Me.IsNull(Me.tableCV_AudioChapters.ChapterTimeColumn)
        End Function

        Public Sub SetChapterTimeNull()
            Me(Me.tableCV_AudioChapters.ChapterTimeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsChapterTitleNull() As Boolean
            Return Me.IsNull(Me.tableCV_AudioChapters.ChapterTitleColumn)
        End Function

        Public Sub SetChapterTitleNull()
            Me(Me.tableCV_AudioChapters.ChapterTitleColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileExtensionNull() As Boolean
            Return Me.IsNull(Me.tableCV_AudioChapters.FileExtensionColumn)
        End Function

        Public Sub SetFileExtensionNull()
            Me(Me.tableCV_AudioChapters.FileExtensionColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileSizeNull() As Boolean
            Return Me.IsNull(Me.tableCV_AudioChapters.FileSizeColumn)
        End Function

        Public Sub SetFileSizeNull()
            Me(Me.tableCV_AudioChapters.FileSizeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileStatusNull() As Boolean
            Return Me.IsNull(Me.tableCV_AudioChapters.FileStatusColumn)
        End Function

        Public Sub SetFileStatusNull()
            Me(Me.tableCV_AudioChapters.FileStatusColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsChecksumNull() As Boolean
            Return Me.IsNull(Me.tableCV_AudioChapters.ChecksumColumn)
        End Function

        Public Sub SetChecksumNull()
            Me(Me.tableCV_AudioChapters.ChecksumColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPermissionValueNull() As Boolean
            Return Me.IsNull(Me.tableCV_AudioChapters.PermissionValueColumn)
        End Function

        Public Sub SetPermissionValueNull()
            Me(Me.tableCV_AudioChapters.PermissionValueColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class CV_AudioChaptersRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_AudioChaptersRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As CV_AudioChaptersRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As CV_AudioChaptersRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_ImageFilesDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_ImageFilesRow)

        Private columnID As Global.System.Data.DataColumn

        Private columnImageID As Global.System.Data.DataColumn

        Private columnImageNumber As Global.System.Data.DataColumn

        Private columnImageTitle As Global.System.Data.DataColumn

        Private columnFileExtension As Global.System.Data.DataColumn

        Private columnFileSize As Global.System.Data.DataColumn

        Private columnFileStatus As Global.System.Data.DataColumn

        Private columnRotate As Global.System.Data.DataColumn

        Private columnPermissionValue As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_ImageFiles"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Public ReadOnly Property ImageIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnImageID
            End Get
        End Property

        Public ReadOnly Property ImageNumberColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnImageNumber
            End Get
        End Property

        Public ReadOnly Property ImageTitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnImageTitle
            End Get
        End Property

        Public ReadOnly Property FileExtensionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileExtension
            End Get
        End Property

        Public ReadOnly Property FileSizeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileSize
            End Get
        End Property

        Public ReadOnly Property FileStatusColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileStatus
            End Get
        End Property

        Public ReadOnly Property RotateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnRotate
            End Get
        End Property

        Public ReadOnly Property PermissionValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPermissionValue
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_ImageFilesRow
            Get
                Return CType(Me.Rows(index),CV_ImageFilesRow)
            End Get
        End Property

        Public Event CV_ImageFilesRowChanging As CV_ImageFilesRowChangeEventHandler

        Public Event CV_ImageFilesRowChanged As CV_ImageFilesRowChangeEventHandler

        Public Event CV_ImageFilesRowDeleting As CV_ImageFilesRowChangeEventHandler

        Public Event CV_ImageFilesRowDeleted As CV_ImageFilesRowChangeEventHandler

        Public Overloads Sub AddCV_ImageFilesRow(ByVal row As CV_ImageFilesRow)
            Me.Rows.Add(row)
        End Sub

        Public Function FindByID(ByVal ID As Integer) As CV_ImageFilesRow
            Return CType(Me.Rows.Find(New Object() {ID}),CV_ImageFilesRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_ImageFilesDataTable = CType(MyBase.Clone,CV_ImageFilesDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_ImageFilesDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnImageID = MyBase.Columns("ImageID")
            Me.columnImageNumber = MyBase.Columns("ImageNumber")
            Me.columnImageTitle = MyBase.Columns("ImageTitle")
            Me.columnFileExtension = MyBase.Columns("FileExtension")
            Me.columnFileSize = MyBase.Columns("FileSize")
            Me.columnFileStatus = MyBase.Columns("FileStatus")
            Me.columnRotate = MyBase.Columns("Rotate")
            Me.columnPermissionValue = MyBase.Columns("PermissionValue")
        End Sub

        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnImageID = New Global.System.Data.DataColumn("ImageID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnImageID)
            Me.columnImageNumber = New Global.System.Data.DataColumn("ImageNumber", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnImageNumber)
            Me.columnImageTitle = New Global.System.Data.DataColumn("ImageTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnImageTitle)
            Me.columnFileExtension = New Global.System.Data.DataColumn("FileExtension", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileExtension)
            Me.columnFileSize = New Global.System.Data.DataColumn("FileSize", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileSize)
            Me.columnFileStatus = New Global.System.Data.DataColumn("FileStatus", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileStatus)
            Me.columnRotate = New Global.System.Data.DataColumn("Rotate", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnRotate)
            Me.columnPermissionValue = New Global.System.Data.DataColumn("PermissionValue", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPermissionValue)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_ImageFiles_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
        End Sub

        Public Function NewCV_ImageFilesRow() As CV_ImageFilesRow
            Return CType(Me.NewRow,CV_ImageFilesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_ImageFilesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_ImageFilesRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_ImageFilesRowChanged(Me, New CV_ImageFilesRowChangeEvent(CType(e.Row,CV_ImageFilesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_ImageFilesRowChanging(Me, New CV_ImageFilesRowChangeEvent(CType(e.Row,CV_ImageFilesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_ImageFilesRowDeleted(Me, New CV_ImageFilesRowChangeEvent(CType(e.Row,CV_ImageFilesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_ImageFilesRowDeleting(Me, New CV_ImageFilesRowChangeEvent(CType(e.Row,CV_ImageFilesRow), e.Action))
        End Sub

        Public Sub RemoveCV_ImageFilesRow(ByVal row As CV_ImageFilesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class CV_ImageFilesRow
        Inherits Global.System.Data.DataRow

        Private tableCV_ImageFiles As CV_ImageFilesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_ImageFiles = CType(Me.Table,CV_ImageFilesDataTable)
        End Sub

        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableCV_ImageFiles.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_ImageFiles.IDColumn) = value
            End Set
        End Property

        Public Property ImageID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_ImageFiles.ImageIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ImageID' in table 'CV_ImageFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_ImageFiles.ImageIDColumn) = value
            End Set
        End Property

        Public Property ImageNumber() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_ImageFiles.ImageNumberColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ImageNumber' in table 'CV_ImageFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_ImageFiles.ImageNumberColumn) = value
            End Set
        End Property

        Public Property ImageTitle() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_ImageFiles.ImageTitleColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ImageTitle' in table 'CV_ImageFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_ImageFiles.ImageTitleColumn) = value
            End Set
        End Property

        Public Property FileExtension() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_ImageFiles.FileExtensionColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileExtension' in table 'CV_ImageFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_ImageFiles.FileExtensionColumn) = value
            End Set
        End Property

        Public Property FileSize() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_ImageFiles.FileSizeColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileSize' in table 'CV_ImageFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_ImageFiles.FileSizeColumn) = value
            End Set
        End Property

        Public Property FileStatus() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_ImageFiles.FileStatusColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileStatus' in table 'CV_ImageFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_ImageFiles.FileStatusColumn) = value
            End Set
        End Property

        Public Property Rotate() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_ImageFiles.RotateColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Rotate' in table 'CV_ImageFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_ImageFiles.RotateColumn) = value
            End Set
        End Property

        Public Property PermissionValue() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_ImageFiles.PermissionValueColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PermissionValue' in table 'CV_ImageFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_ImageFiles.PermissionValueColumn) = value
            End Set
        End Property

        Public Property CV_VideosRow() As CV_VideosRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("CV_VideosCV_ImageFiles")),CV_VideosRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("CV_VideosCV_ImageFiles"))
            End Set
        End Property

        Public Function IsImageIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_ImageFiles.ImageIDColumn)
        End Function

        Public Sub SetImageIDNull()
            Me(Me.tableCV_ImageFiles.ImageIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsImageNumberNull() As Boolean
            Return Me.IsNull(Me.tableCV_ImageFiles.ImageNumberColumn)
        End Function

        Public Sub SetImageNumberNull()
            Me(Me.tableCV_ImageFiles.ImageNumberColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsImageTitleNull() As Boolean
            Return Me.IsNull(Me.tableCV_ImageFiles.ImageTitleColumn)
        End Function

        Public Sub SetImageTitleNull()
            Me(Me.tableCV_ImageFiles.ImageTitleColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileExtensionNull() As Boolean
            Return Me.IsNull(Me.tableCV_ImageFiles.FileExtensionColumn)
        End Function

        Public Sub SetFileExtensionNull()
            Me(Me.tableCV_ImageFiles.FileExtensionColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileSizeNull() As Boolean
            Return Me.IsNull(Me.tableCV_ImageFiles.FileSizeColumn)
        End Function

        Public Sub SetFileSizeNull()
            Me(Me.tableCV_ImageFiles.FileSizeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileStatusNull() As Boolean
            Return Me.IsNull(Me.tableCV_ImageFiles.FileStatusColumn)
        End Function

        Public Sub SetFileStatusNull()
            Me(Me.tableCV_ImageFiles.FileStatusColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsRotateNull() As Boolean
            Return Me.IsNull(Me.tableCV_ImageFiles.RotateColumn)
        End Function

        Public Sub SetRotateNull()
            Me(Me.tableCV_ImageFiles.RotateColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPermissionValueNull() As Boolean
            Return Me.IsNull(Me.tableCV_ImageFiles.PermissionValueColumn)
        End Function

        Public Sub SetPermissionValueNull()
            Me(Me.tableCV_ImageFiles.PermissionValueColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class CV_ImageFilesRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_ImageFilesRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As CV_ImageFilesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As CV_ImageFilesRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_LearningObjectFilesDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_LearningObjectFilesRow)

        Private columnID As Global.System.Data.DataColumn

        Private columnLearningObjectID As Global.System.Data.DataColumn

        Private columnFileExtension As Global.System.Data.DataColumn

        Private columnFileSize As Global.System.Data.DataColumn

        Private columnFileStatus As Global.System.Data.DataColumn

        Private columnEntryPoint As Global.System.Data.DataColumn

        Private columnLORAXID As Global.System.Data.DataColumn

        Private columnVersionID As Global.System.Data.DataColumn

        Private columnPermissionValue As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_LearningObjectFiles"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Public ReadOnly Property LearningObjectIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLearningObjectID
            End Get
        End Property

        Public ReadOnly Property FileExtensionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileExtension
            End Get
        End Property

        Public ReadOnly Property FileSizeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileSize
            End Get
        End Property

        Public ReadOnly Property FileStatusColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileStatus
            End Get
        End Property

        Public ReadOnly Property EntryPointColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnEntryPoint
            End Get
        End Property

        Public ReadOnly Property LORAXIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLORAXID
            End Get
        End Property

        Public ReadOnly Property VersionIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVersionID
            End Get
        End Property

        Public ReadOnly Property PermissionValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPermissionValue
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_LearningObjectFilesRow
            Get
                Return CType(Me.Rows(index),CV_LearningObjectFilesRow)
            End Get
        End Property

        Public Event CV_LearningObjectFilesRowChanging As CV_LearningObjectFilesRowChangeEventHandler

        Public Event CV_LearningObjectFilesRowChanged As CV_LearningObjectFilesRowChangeEventHandler

        Public Event CV_LearningObjectFilesRowDeleting As CV_LearningObjectFilesRowChangeEventHandler

        Public Event CV_LearningObjectFilesRowDeleted As CV_LearningObjectFilesRowChangeEventHandler

        Public Overloads Sub AddCV_LearningObjectFilesRow(ByVal row As CV_LearningObjectFilesRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddCV_LearningObjectFilesRow(ByVal LearningObjectID As Integer, ByVal FileExtension As String, ByVal FileSize As Integer, ByVal FileStatus As Integer, ByVal EntryPoint As String, ByVal LORAXID As String, ByVal VersionID As Integer, ByVal PermissionValue As Integer) As CV_LearningObjectFilesRow
            Dim rowCV_LearningObjectFilesRow As CV_LearningObjectFilesRow = CType(Me.NewRow,CV_LearningObjectFilesRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, LearningObjectID, FileExtension, FileSize, FileStatus, EntryPoint, LORAXID, VersionID, PermissionValue}
            rowCV_LearningObjectFilesRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowCV_LearningObjectFilesRow)
            Return rowCV_LearningObjectFilesRow
        End Function

        Public Function FindByID(ByVal ID As Integer) As CV_LearningObjectFilesRow
            Return CType(Me.Rows.Find(New Object() {ID}),CV_LearningObjectFilesRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_LearningObjectFilesDataTable = CType(MyBase.Clone,CV_LearningObjectFilesDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_LearningObjectFilesDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnLearningObjectID = MyBase.Columns("LearningObjectID")
            Me.columnFileExtension = MyBase.Columns("FileExtension")
            Me.columnFileSize = MyBase.Columns("FileSize")
            Me.columnFileStatus = MyBase.Columns("FileStatus")
            Me.columnEntryPoint = MyBase.Columns("EntryPoint")
            Me.columnLORAXID = MyBase.Columns("LORAXID")
            Me.columnVersionID = MyBase.Columns("VersionID")
            Me.columnPermissionValue = MyBase.Columns("PermissionValue")
        End Sub

        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnLearningObjectID = New Global.System.Data.DataColumn("LearningObjectID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLearningObjectID)
            Me.columnFileExtension = New Global.System.Data.DataColumn("FileExtension", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileExtension)
            Me.columnFileSize = New Global.System.Data.DataColumn("FileSize", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileSize)
            Me.columnFileStatus = New Global.System.Data.DataColumn("FileStatus", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileStatus)
            Me.columnEntryPoint = New Global.System.Data.DataColumn("EntryPoint", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEntryPoint)
            Me.columnLORAXID = New Global.System.Data.DataColumn("LORAXID", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLORAXID)
            Me.columnVersionID = New Global.System.Data.DataColumn("VersionID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVersionID)
            Me.columnPermissionValue = New Global.System.Data.DataColumn("PermissionValue", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPermissionValue)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_LearningObjectFiles_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
        End Sub

        Public Function NewCV_LearningObjectFilesRow() As CV_LearningObjectFilesRow
            Return CType(Me.NewRow,CV_LearningObjectFilesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_LearningObjectFilesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_LearningObjectFilesRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_LearningObjectFilesRowChanged(Me, New CV_LearningObjectFilesRowChangeEvent(CType(e.Row,CV_LearningObjectFilesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_LearningObjectFilesRowChanging(Me, New CV_LearningObjectFilesRowChangeEvent(CType(e.Row,CV_LearningObjectFilesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_LearningObjectFilesRowDeleted(Me, New CV_LearningObjectFilesRowChangeEvent(CType(e.Row,CV_LearningObjectFilesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_LearningObjectFilesRowDeleting(Me, New CV_LearningObjectFilesRowChangeEvent(CType(e.Row,CV_LearningObjectFilesRow), e.Action))
        End Sub

        Public Sub RemoveCV_LearningObjectFilesRow(ByVal row As CV_LearningObjectFilesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class CV_LearningObjectFilesRow
        Inherits Global.System.Data.DataRow

        Private tableCV_LearningObjectFiles As CV_LearningObjectFilesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_LearningObjectFiles = CType(Me.Table,CV_LearningObjectFilesDataTable)
        End Sub

        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableCV_LearningObjectFiles.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_LearningObjectFiles.IDColumn) = value
            End Set
        End Property

        Public Property LearningObjectID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_LearningObjectFiles.LearningObjectIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LearningObjectID' in table 'CV_LearningObjectFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_LearningObjectFiles.LearningObjectIDColumn) = value
            End Set
        End Property

        Public Property FileExtension() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_LearningObjectFiles.FileExtensionColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileExtension' in table 'CV_LearningObjectFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_LearningObjectFiles.FileExtensionColumn) = value
            End Set
        End Property

        Public Property FileSize() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_LearningObjectFiles.FileSizeColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileSize' in table 'CV_LearningObjectFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_LearningObjectFiles.FileSizeColumn) = value
            End Set
        End Property

        Public Property FileStatus() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_LearningObjectFiles.FileStatusColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileStatus' in table 'CV_LearningObjectFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_LearningObjectFiles.FileStatusColumn) = value
            End Set
        End Property

        Public Property EntryPoint() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_LearningObjectFiles.EntryPointColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'EntryPoint' in table 'CV_LearningObjectFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_LearningObjectFiles.EntryPointColumn) = value
            End Set
        End Property

        Public Property LORAXID() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_LearningObjectFiles.LORAXIDColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LORAXID' in table 'CV_LearningObjectFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_LearningObjectFiles.LORAXIDColumn) = value
            End Set
        End Property

        Public Property VersionID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_LearningObjectFiles.VersionIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'VersionID' in table 'CV_LearningObjectFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_LearningObjectFiles.VersionIDColumn) = value
            End Set
        End Property

        Public Property PermissionValue() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_LearningObjectFiles.PermissionValueColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PermissionValue' in table 'CV_LearningObjectFiles' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_LearningObjectFiles.PermissionValueColumn) = value
            End Set
        End Property

        Public Function IsLearningObjectIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_LearningObjectFiles.LearningObjectIDColumn)
        End Function

        Public Sub SetLearningObjectIDNull()
            Me(Me.tableCV_LearningObjectFiles.LearningObjectIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileExtensionNull() As Boolean
            Return Me.IsNull(Me.tableCV_LearningObjectFiles.FileExtensionColumn)
        End Function

        Public Sub SetFileExtensionNull()
            Me(Me.tableCV_LearningObjectFiles.FileExtensionColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileSizeNull() As Boolean
            Return Me.IsNull(Me.tableCV_LearningObjectFiles.FileSizeColumn)
        End Function

        Public Sub SetFileSizeNull()
            Me(Me.tableCV_LearningObjectFiles.FileSizeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileStatusNull() As Boolean
            Return Me.IsNull(Me.tableCV_LearningObjectFiles.FileStatusColumn)
        End Function

        Public Sub SetFileStatusNull()
            Me(Me.tableCV_LearningObjectFiles.FileStatusColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsEntryPointNull() As Boolean
            Return Me.IsNull(Me.tableCV_LearningObjectFiles.EntryPointColumn)
        End Function

        Public Sub SetEntryPointNull()
            Me(Me.tableCV_LearningObjectFiles.EntryPointColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsLORAXIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_LearningObjectFiles.LORAXIDColumn)
        End Function

        Public Sub SetLORAXIDNull()
            Me(Me.tableCV_LearningObjectFiles.LORAXIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsVersionIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_LearningObjectFiles.VersionIDColumn)
        End Function

        Public Sub SetVersionIDNull()
            Me(Me.tableCV_LearningObjectFiles.VersionIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPermissionValueNull() As Boolean
            Return Me.IsNull(Me.tableCV_LearningObjectFiles.PermissionValueColumn)
        End Function

        Public Sub SetPermissionValueNull()
            Me(Me.tableCV_LearningObjectFiles.PermissionValueColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class CV_LearningObjectFilesRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_LearningObjectFilesRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As CV_LearningObjectFilesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As CV_LearningObjectFilesRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_PodcastEpisodesDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_PodcastEpisodesRow)

        Private columnID As Global.System.Data.DataColumn

        Private columnVideoID As Global.System.Data.DataColumn

        Private columnSourceURL As Global.System.Data.DataColumn

        Private columnTitle As Global.System.Data.DataColumn

        Private columnPublishDate As Global.System.Data.DataColumn

        Private columnDescription As Global.System.Data.DataColumn

        Private columnEnabled As Global.System.Data.DataColumn

        Private columnStatus As Global.System.Data.DataColumn

        Private columnPermissionValue As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_PodcastEpisodes"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Public ReadOnly Property VideoIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVideoID
            End Get
        End Property

        Public ReadOnly Property SourceURLColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSourceURL
            End Get
        End Property

        Public ReadOnly Property TitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTitle
            End Get
        End Property

        Public ReadOnly Property PublishDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPublishDate
            End Get
        End Property

        Public ReadOnly Property DescriptionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDescription
            End Get
        End Property

        Public ReadOnly Property EnabledColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnEnabled
            End Get
        End Property

        Public ReadOnly Property StatusColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStatus
            End Get
        End Property

        Public ReadOnly Property PermissionValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPermissionValue
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_PodcastEpisodesRow
            Get
                Return CType(Me.Rows(index),CV_PodcastEpisodesRow)
            End Get
        End Property

        Public Event CV_PodcastEpisodesRowChanging As CV_PodcastEpisodesRowChangeEventHandler

        Public Event CV_PodcastEpisodesRowChanged As CV_PodcastEpisodesRowChangeEventHandler

        Public Event CV_PodcastEpisodesRowDeleting As CV_PodcastEpisodesRowChangeEventHandler

        Public Event CV_PodcastEpisodesRowDeleted As CV_PodcastEpisodesRowChangeEventHandler

        Public Overloads Sub AddCV_PodcastEpisodesRow(ByVal row As CV_PodcastEpisodesRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddCV_PodcastEpisodesRow(ByVal VideoID As Integer, ByVal SourceURL As String, ByVal Title As String, ByVal PublishDate As String, ByVal Description As String, ByVal Enabled As Integer, ByVal Status As Integer, ByVal PermissionValue As Integer) As CV_PodcastEpisodesRow
            Dim rowCV_PodcastEpisodesRow As CV_PodcastEpisodesRow = CType(Me.NewRow,CV_PodcastEpisodesRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, VideoID, SourceURL, Title, PublishDate, Description, Enabled, Status, PermissionValue}
            rowCV_PodcastEpisodesRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowCV_PodcastEpisodesRow)
            Return rowCV_PodcastEpisodesRow
        End Function

        Public Function FindByID(ByVal ID As Integer) As CV_PodcastEpisodesRow
            Return CType(Me.Rows.Find(New Object() {ID}),CV_PodcastEpisodesRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_PodcastEpisodesDataTable = CType(MyBase.Clone,CV_PodcastEpisodesDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_PodcastEpisodesDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnVideoID = MyBase.Columns("VideoID")
            Me.columnSourceURL = MyBase.Columns("SourceURL")
            Me.columnTitle = MyBase.Columns("Title")
            Me.columnPublishDate = MyBase.Columns("PublishDate")
            Me.columnDescription = MyBase.Columns("Description")
            Me.columnEnabled = MyBase.Columns("Enabled")
            Me.columnStatus = MyBase.Columns("Status")
            Me.columnPermissionValue = MyBase.Columns("PermissionValue")
        End Sub

        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnVideoID = New Global.System.Data.DataColumn("VideoID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVideoID)
            Me.columnSourceURL = New Global.System.Data.DataColumn("SourceURL", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSourceURL)
            Me.columnTitle = New Global.System.Data.DataColumn("Title", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTitle)
            Me.columnPublishDate = New Global.System.Data.DataColumn("PublishDate", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPublishDate)
            Me.columnDescription = New Global.System.Data.DataColumn("Description", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDescription)
            Me.columnEnabled = New Global.System.Data.DataColumn("Enabled", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEnabled)
            Me.columnStatus = New Global.System.Data.DataColumn("Status", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStatus)
            Me.columnPermissionValue = New Global.System.Data.DataColumn("PermissionValue", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPermissionValue)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_PodcastEpisodes_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
        End Sub

        Public Function NewCV_PodcastEpisodesRow() As CV_PodcastEpisodesRow
            Return CType(Me.NewRow,CV_PodcastEpisodesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_PodcastEpisodesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_PodcastEpisodesRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_PodcastEpisodesRowChanged(Me, New CV_PodcastEpisodesRowChangeEvent(CType(e.Row,CV_PodcastEpisodesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_PodcastEpisodesRowChanging(Me, New CV_PodcastEpisodesRowChangeEvent(CType(e.Row,CV_PodcastEpisodesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_PodcastEpisodesRowDeleted(Me, New CV_PodcastEpisodesRowChangeEvent(CType(e.Row,CV_PodcastEpisodesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_PodcastEpisodesRowDeleting(Me, New CV_PodcastEpisodesRowChangeEvent(CType(e.Row,CV_PodcastEpisodesRow), e.Action))
        End Sub

        Public Sub RemoveCV_PodcastEpisodesRow(ByVal row As CV_PodcastEpisodesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class CV_PodcastEpisodesRow
        Inherits Global.System.Data.DataRow

        Private tableCV_PodcastEpisodes As CV_PodcastEpisodesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_PodcastEpisodes = CType(Me.Table,CV_PodcastEpisodesDataTable)
        End Sub

        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableCV_PodcastEpisodes.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_PodcastEpisodes.IDColumn) = value
            End Set
        End Property

        Public Property VideoID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_PodcastEpisodes.VideoIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'VideoID' in table 'CV_PodcastEpisodes' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_PodcastEpisodes.VideoIDColumn) = value
            End Set
        End Property

        Public Property SourceURL() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_PodcastEpisodes.SourceURLColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SourceURL' in table 'CV_PodcastEpisodes' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_PodcastEpisodes.SourceURLColumn) = value
            End Set
        End Property

        Public Property Title() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_PodcastEpisodes.TitleColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Title' in table 'CV_PodcastEpisodes' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_PodcastEpisodes.TitleColumn) = value
            End Set
        End Property

        Public Property PublishDate() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_PodcastEpisodes.PublishDateColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PublishDate' in table 'CV_PodcastEpisodes' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_PodcastEpisodes.PublishDateColumn) = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_PodcastEpisodes.DescriptionColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Description' in table 'CV_PodcastEpisodes' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_PodcastEpisodes.DescriptionColumn) = value
            End Set
        End Property

        Public Property Enabled() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_PodcastEpisodes.EnabledColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Enabled' in table 'CV_PodcastEpisodes' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_PodcastEpisodes.EnabledColumn) = value
            End Set
        End Property

        Public Property Status() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_PodcastEpisodes.StatusColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Status' in table 'CV_PodcastEpisodes' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_PodcastEpisodes.StatusColumn) = value
            End Set
        End Property

        Public Property PermissionValue() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_PodcastEpisodes.PermissionValueColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PermissionValue' in table 'CV_PodcastEpisodes' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_PodcastEpisodes.PermissionValueColumn) = value
            End Set
        End Property

        Public Function IsVideoIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_PodcastEpisodes.VideoIDColumn)
        End Function

        Public Sub SetVideoIDNull()
            Me(Me.tableCV_PodcastEpisodes.VideoIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSourceURLNull() As Boolean
            Return Me.IsNull(Me.tableCV_PodcastEpisodes.SourceURLColumn)
        End Function

        Public Sub SetSourceURLNull()
            Me(Me.tableCV_PodcastEpisodes.SourceURLColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsTitleNull() As Boolean
            Return Me.IsNull(Me.tableCV_PodcastEpisodes.TitleColumn)
        End Function

        Public Sub SetTitleNull()
            Me(Me.tableCV_PodcastEpisodes.TitleColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPublishDateNull() As Boolean
            Return Me.IsNull(Me.tableCV_PodcastEpisodes.PublishDateColumn)
        End Function

        Public Sub SetPublishDateNull()
            Me(Me.tableCV_PodcastEpisodes.PublishDateColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDescriptionNull() As Boolean
            Return Me.IsNull(Me.tableCV_PodcastEpisodes.DescriptionColumn)
        End Function

        Public Sub SetDescriptionNull()
            Me(Me.tableCV_PodcastEpisodes.DescriptionColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsEnabledNull() As Boolean
            Return Me.IsNull(Me.tableCV_PodcastEpisodes.EnabledColumn)
        End Function

        Public Sub SetEnabledNull()
            Me(Me.tableCV_PodcastEpisodes.EnabledColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsStatusNull() As Boolean
            Return Me.IsNull(Me.tableCV_PodcastEpisodes.StatusColumn)
        End Function

        Public Sub SetStatusNull()
            Me(Me.tableCV_PodcastEpisodes.StatusColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPermissionValueNull() As Boolean
            Return Me.IsNull(Me.tableCV_PodcastEpisodes.PermissionValueColumn)
        End Function

        Public Sub SetPermissionValueNull()
            Me(Me.tableCV_PodcastEpisodes.PermissionValueColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class CV_PodcastEpisodesRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_PodcastEpisodesRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As CV_PodcastEpisodesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As CV_PodcastEpisodesRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_ResourcesDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_ResourcesRow)

        Private columnID As Global.System.Data.DataColumn

        Private columnVideoID As Global.System.Data.DataColumn

        Private columnResourceTitle As Global.System.Data.DataColumn

        Private columnFilename As Global.System.Data.DataColumn

        Private columnChecksum As Global.System.Data.DataColumn

        Private columnFileSize As Global.System.Data.DataColumn

        Private columnPermissionValue As Global.System.Data.DataColumn

        Private columnResourceOrder As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_Resources"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Public ReadOnly Property VideoIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVideoID
            End Get
        End Property

        Public ReadOnly Property ResourceTitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnResourceTitle
            End Get
        End Property

        Public ReadOnly Property FilenameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFilename
            End Get
        End Property

        Public ReadOnly Property ChecksumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnChecksum
            End Get
        End Property

        Public ReadOnly Property FileSizeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileSize
            End Get
        End Property

        Public ReadOnly Property PermissionValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPermissionValue
            End Get
        End Property

        Public ReadOnly Property ResourceOrderColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnResourceOrder
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_ResourcesRow
            Get
                Return CType(Me.Rows(index),CV_ResourcesRow)
            End Get
        End Property

        Public Event CV_ResourcesRowChanging As CV_ResourcesRowChangeEventHandler

        Public Event CV_ResourcesRowChanged As CV_ResourcesRowChangeEventHandler

        Public Event CV_ResourcesRowDeleting As CV_ResourcesRowChangeEventHandler

        Public Event CV_ResourcesRowDeleted As CV_ResourcesRowChangeEventHandler

        Public Overloads Sub AddCV_ResourcesRow(ByVal row As CV_ResourcesRow)
            Me.Rows.Add(row)
        End Sub

        Public Function FindByID(ByVal ID As Integer) As CV_ResourcesRow
            Return CType(Me.Rows.Find(New Object() {ID}),CV_ResourcesRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_ResourcesDataTable = CType(MyBase.Clone,CV_ResourcesDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_ResourcesDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnVideoID = MyBase.Columns("VideoID")
            Me.columnResourceTitle = MyBase.Columns("ResourceTitle")
            Me.columnFilename = MyBase.Columns("Filename")
            Me.columnChecksum = MyBase.Columns("Checksum")
            Me.columnFileSize = MyBase.Columns("FileSize")
            Me.columnPermissionValue = MyBase.Columns("PermissionValue")
            Me.columnResourceOrder = MyBase.Columns("ResourceOrder")
        End Sub

        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnVideoID = New Global.System.Data.DataColumn("VideoID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVideoID)
            Me.columnResourceTitle = New Global.System.Data.DataColumn("ResourceTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnResourceTitle)
            Me.columnFilename = New Global.System.Data.DataColumn("Filename", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFilename)
            Me.columnChecksum = New Global.System.Data.DataColumn("Checksum", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChecksum)
            Me.columnFileSize = New Global.System.Data.DataColumn("FileSize", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileSize)
            Me.columnPermissionValue = New Global.System.Data.DataColumn("PermissionValue", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPermissionValue)
            Me.columnResourceOrder = New Global.System.Data.DataColumn("ResourceOrder", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnResourceOrder)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_Resources_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
        End Sub

        Public Function NewCV_ResourcesRow() As CV_ResourcesRow
            Return CType(Me.NewRow,CV_ResourcesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_ResourcesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_ResourcesRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_ResourcesRowChanged(Me, New CV_ResourcesRowChangeEvent(CType(e.Row,CV_ResourcesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_ResourcesRowChanging(Me, New CV_ResourcesRowChangeEvent(CType(e.Row,CV_ResourcesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_ResourcesRowDeleted(Me, New CV_ResourcesRowChangeEvent(CType(e.Row,CV_ResourcesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_ResourcesRowDeleting(Me, New CV_ResourcesRowChangeEvent(CType(e.Row,CV_ResourcesRow), e.Action))
        End Sub

        Public Sub RemoveCV_ResourcesRow(ByVal row As CV_ResourcesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class CV_ResourcesRow
        Inherits Global.System.Data.DataRow

        Private tableCV_Resources As CV_ResourcesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_Resources = CType(Me.Table,CV_ResourcesDataTable)
        End Sub

        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableCV_Resources.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_Resources.IDColumn) = value
            End Set
        End Property

        Public Property VideoID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_Resources.VideoIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'VideoID' in table 'CV_Resources' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Resources.VideoIDColumn) = value
            End Set
        End Property

        Public Property ResourceTitle() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_Resources.ResourceTitleColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ResourceTitle' in table 'CV_Resources' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Resources.ResourceTitleColumn) = value
            End Set
        End Property

        Public Property Filename() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_Resources.FilenameColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Filename' in table 'CV_Resources' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Resources.FilenameColumn) = value
            End Set
        End Property

        Public Property Checksum() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_Resources.ChecksumColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Checksum' in table 'CV_Resources' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Resources.ChecksumColumn) = value
            End Set
        End Property

        Public Property FileSize() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_Resources.FileSizeColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileSize' in table 'CV_Resources' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Resources.FileSizeColumn) = value
            End Set
        End Property

        Public Property PermissionValue() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_Resources.PermissionValueColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PermissionValue' in table 'CV_Resources' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Resources.PermissionValueColumn) = value
            End Set
        End Property

        Public Property ResourceOrder() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_Resources.ResourceOrderColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ResourceOrder' in table 'CV_Resources' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Resources.ResourceOrderColumn) = value
            End Set
        End Property

        Public Property CV_VideosRow() As CV_VideosRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("CV_VideosCV_Resources")),CV_VideosRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("CV_VideosCV_Resources"))
            End Set
        End Property

        Public Function IsVideoIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Resources.VideoIDColumn)
        End Function

        Public Sub SetVideoIDNull()
            Me(Me.tableCV_Resources.VideoIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsResourceTitleNull() As Boolean
            Return Me.IsNull(Me.tableCV_Resources.ResourceTitleColumn)
        End Function

        Public Sub SetResourceTitleNull()
            Me(Me.tableCV_Resources.ResourceTitleColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFilenameNull() As Boolean
            Return Me.IsNull(Me.tableCV_Resources.FilenameColumn)
        End Function

        Public Sub SetFilenameNull()
            Me(Me.tableCV_Resources.FilenameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsChecksumNull() As Boolean
            Return Me.IsNull(Me.tableCV_Resources.ChecksumColumn)
        End Function

        Public Sub SetChecksumNull()
            Me(Me.tableCV_Resources.ChecksumColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileSizeNull() As Boolean
            Return Me.IsNull(Me.tableCV_Resources.FileSizeColumn)
        End Function

        Public Sub SetFileSizeNull()
            Me(Me.tableCV_Resources.FileSizeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPermissionValueNull() As Boolean
            Return Me.IsNull(Me.tableCV_Resources.PermissionValueColumn)
        End Function

        Public Sub SetPermissionValueNull()
            Me(Me.tableCV_Resources.PermissionValueColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsResourceOrderNull() As Boolean
            Return Me.IsNull(Me.tableCV_Resources.ResourceOrderColumn)
        End Function

        Public Sub SetResourceOrderNull()
            Me(Me.tableCV_Resources.ResourceOrderColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class CV_ResourcesRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_ResourcesRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As CV_ResourcesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As CV_ResourcesRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_TagsDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_TagsRow)

        Private columnID As Global.System.Data.DataColumn

        Private columnTagTitle As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_Tags"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Public ReadOnly Property TagTitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTagTitle
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_TagsRow
            Get
                Return CType(Me.Rows(index),CV_TagsRow)
            End Get
        End Property

        Public Event CV_TagsRowChanging As CV_TagsRowChangeEventHandler

        Public Event CV_TagsRowChanged As CV_TagsRowChangeEventHandler

        Public Event CV_TagsRowDeleting As CV_TagsRowChangeEventHandler

        Public Event CV_TagsRowDeleted As CV_TagsRowChangeEventHandler

        Public Overloads Sub AddCV_TagsRow(ByVal row As CV_TagsRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddCV_TagsRow(ByVal TagTitle As String) As CV_TagsRow
            Dim rowCV_TagsRow As CV_TagsRow = CType(Me.NewRow,CV_TagsRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, TagTitle}
            rowCV_TagsRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowCV_TagsRow)
            Return rowCV_TagsRow
        End Function

        Public Function FindByID(ByVal ID As Integer) As CV_TagsRow
            Return CType(Me.Rows.Find(New Object() {ID}),CV_TagsRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_TagsDataTable = CType(MyBase.Clone,CV_TagsDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_TagsDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnTagTitle = MyBase.Columns("TagTitle")
        End Sub

        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnTagTitle = New Global.System.Data.DataColumn("TagTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTagTitle)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_Tags_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
        End Sub

        Public Function NewCV_TagsRow() As CV_TagsRow
            Return CType(Me.NewRow,CV_TagsRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_TagsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_TagsRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_TagsRowChanged(Me, New CV_TagsRowChangeEvent(CType(e.Row,CV_TagsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_TagsRowChanging(Me, New CV_TagsRowChangeEvent(CType(e.Row,CV_TagsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_TagsRowDeleted(Me, New CV_TagsRowChangeEvent(CType(e.Row,CV_TagsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_TagsRowDeleting(Me, New CV_TagsRowChangeEvent(CType(e.Row,CV_TagsRow), e.Action))
        End Sub

        Public Sub RemoveCV_TagsRow(ByVal row As CV_TagsRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class CV_TagsRow
        Inherits Global.System.Data.DataRow

        Private tableCV_Tags As CV_TagsDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_Tags = CType(Me.Table,CV_TagsDataTable)
        End Sub

        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableCV_Tags.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_Tags.IDColumn) = value
            End Set
        End Property

        Public Property TagTitle() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_Tags.TagTitleColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'TagTitle' in table 'CV_Tags' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Tags.TagTitleColumn) = value
            End Set
        End Property

        Public Function IsTagTitleNull() As Boolean
            Return Me.IsNull(Me.tableCV_Tags.TagTitleColumn)
        End Function

        Public Sub SetTagTitleNull()
            Me(Me.tableCV_Tags.TagTitleColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function GetCV_TagMapsRows() As CV_TagMapsRow()
            If (Me.Table.ChildRelations("CV_TagsCV_TagMaps") Is Nothing) Then
                Return New CV_TagMapsRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("CV_TagsCV_TagMaps")),CV_TagMapsRow())
            End If
        End Function

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class CV_TagsRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_TagsRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As CV_TagsRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As CV_TagsRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_TagMapsDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_TagMapsRow)

        Private columnID As Global.System.Data.DataColumn

        Private columnTagID As Global.System.Data.DataColumn

        Private columnVideoID As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_TagMaps"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Public ReadOnly Property TagIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTagID
            End Get
        End Property

        Public ReadOnly Property VideoIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVideoID
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_TagMapsRow
            Get
                Return CType(Me.Rows(index),CV_TagMapsRow)
            End Get
        End Property

        Public Event CV_TagMapsRowChanging As CV_TagMapsRowChangeEventHandler

        Public Event CV_TagMapsRowChanged As CV_TagMapsRowChangeEventHandler

        Public Event CV_TagMapsRowDeleting As CV_TagMapsRowChangeEventHandler

        Public Event CV_TagMapsRowDeleted As CV_TagMapsRowChangeEventHandler

        Public Overloads Sub AddCV_TagMapsRow(ByVal row As CV_TagMapsRow)
            Me.Rows.Add(row)
        End Sub

        Public Function FindByID(ByVal ID As Integer) As CV_TagMapsRow
            Return CType(Me.Rows.Find(New Object() {ID}),CV_TagMapsRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_TagMapsDataTable = CType(MyBase.Clone,CV_TagMapsDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_TagMapsDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnTagID = MyBase.Columns("TagID")
            Me.columnVideoID = MyBase.Columns("VideoID")
        End Sub

        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnTagID = New Global.System.Data.DataColumn("TagID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTagID)
            Me.columnVideoID = New Global.System.Data.DataColumn("VideoID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVideoID)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_TagMaps_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
        End Sub

        Public Function NewCV_TagMapsRow() As CV_TagMapsRow
            Return CType(Me.NewRow,CV_TagMapsRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_TagMapsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_TagMapsRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_TagMapsRowChanged(Me, New CV_TagMapsRowChangeEvent(CType(e.Row,CV_TagMapsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_TagMapsRowChanging(Me, New CV_TagMapsRowChangeEvent(CType(e.Row,CV_TagMapsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_TagMapsRowDeleted(Me, New CV_TagMapsRowChangeEvent(CType(e.Row,CV_TagMapsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_TagMapsRowDeleting(Me, New CV_TagMapsRowChangeEvent(CType(e.Row,CV_TagMapsRow), e.Action))
        End Sub

        Public Sub RemoveCV_TagMapsRow(ByVal row As CV_TagMapsRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class CV_TagMapsRow
        Inherits Global.System.Data.DataRow

        Private tableCV_TagMaps As CV_TagMapsDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_TagMaps = CType(Me.Table,CV_TagMapsDataTable)
        End Sub

        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableCV_TagMaps.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_TagMaps.IDColumn) = value
            End Set
        End Property

        Public Property TagID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_TagMaps.TagIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'TagID' in table 'CV_TagMaps' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_TagMaps.TagIDColumn) = value
            End Set
        End Property

        Public Property VideoID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_TagMaps.VideoIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'VideoID' in table 'CV_TagMaps' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_TagMaps.VideoIDColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property CV_VideosRow() As CV_VideosRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("CV_VideosCV_TagMaps")),CV_VideosRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("CV_VideosCV_TagMaps"))
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property CV_TagsRow() As CV_TagsRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("CV_TagsCV_TagMaps")),CV_TagsRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("CV_TagsCV_TagMaps"))
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsTagIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_TagMaps.TagIDColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetTagIDNull()
            Me(Me.tableCV_TagMaps.TagIDColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsVideoIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_TagMaps.VideoIDColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetVideoIDNull()
            Me(Me.tableCV_TagMaps.VideoIDColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.Diagnostics.DebuggerStepThrough()>  _
    Public Class CV_TagMapsRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_TagMapsRow

        Private eventAction As Global.System.Data.DataRowAction

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New(ByVal row As CV_TagMapsRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Row() As CV_TagMapsRow
            Get
                Return Me.eventRow
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_AccessRatingsDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_AccessRatingsRow)

        Private columnID As Global.System.Data.DataColumn

        Private columnTitle As Global.System.Data.DataColumn

        Private columnPermissionValue As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_AccessRatings"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Public ReadOnly Property TitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTitle
            End Get
        End Property

        Public ReadOnly Property PermissionValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPermissionValue
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_AccessRatingsRow
            Get
                Return CType(Me.Rows(index),CV_AccessRatingsRow)
            End Get
        End Property

        Public Event CV_AccessRatingsRowChanging As CV_AccessRatingsRowChangeEventHandler

        Public Event CV_AccessRatingsRowChanged As CV_AccessRatingsRowChangeEventHandler

        Public Event CV_AccessRatingsRowDeleting As CV_AccessRatingsRowChangeEventHandler

        Public Event CV_AccessRatingsRowDeleted As CV_AccessRatingsRowChangeEventHandler

        Public Overloads Sub AddCV_AccessRatingsRow(ByVal row As CV_AccessRatingsRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddCV_AccessRatingsRow(ByVal Title As String, ByVal PermissionValue As Integer) As CV_AccessRatingsRow
            Dim rowCV_AccessRatingsRow As CV_AccessRatingsRow = CType(Me.NewRow,CV_AccessRatingsRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, Title, PermissionValue}
            rowCV_AccessRatingsRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowCV_AccessRatingsRow)
            Return rowCV_AccessRatingsRow
        End Function

        Public Function FindByID(ByVal ID As Integer) As CV_AccessRatingsRow
            Return CType(Me.Rows.Find(New Object() {ID}),CV_AccessRatingsRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_AccessRatingsDataTable = CType(MyBase.Clone,CV_AccessRatingsDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_AccessRatingsDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnTitle = MyBase.Columns("Title")
            Me.columnPermissionValue = MyBase.Columns("PermissionValue")
        End Sub

        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnTitle = New Global.System.Data.DataColumn("Title", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTitle)
            Me.columnPermissionValue = New Global.System.Data.DataColumn("PermissionValue", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPermissionValue)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_AccessRatings_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
        End Sub

        Public Function NewCV_AccessRatingsRow() As CV_AccessRatingsRow
            Return CType(Me.NewRow,CV_AccessRatingsRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_AccessRatingsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_AccessRatingsRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_AccessRatingsRowChanged(Me, New CV_AccessRatingsRowChangeEvent(CType(e.Row,CV_AccessRatingsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_AccessRatingsRowChanging(Me, New CV_AccessRatingsRowChangeEvent(CType(e.Row,CV_AccessRatingsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_AccessRatingsRowDeleted(Me, New CV_AccessRatingsRowChangeEvent(CType(e.Row,CV_AccessRatingsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_AccessRatingsRowDeleting(Me, New CV_AccessRatingsRowChangeEvent(CType(e.Row,CV_AccessRatingsRow), e.Action))
        End Sub

        Public Sub RemoveCV_AccessRatingsRow(ByVal row As CV_AccessRatingsRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class CV_AccessRatingsRow
        Inherits Global.System.Data.DataRow

        Private tableCV_AccessRatings As CV_AccessRatingsDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_AccessRatings = CType(Me.Table,CV_AccessRatingsDataTable)
        End Sub

        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableCV_AccessRatings.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_AccessRatings.IDColumn) = value
            End Set
        End Property

        Public Property Title() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_AccessRatings.TitleColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Title' in table 'CV_AccessRatings' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_AccessRatings.TitleColumn) = value
            End Set
        End Property

        Public Property PermissionValue() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_AccessRatings.PermissionValueColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PermissionValue' in table 'CV_AccessRatings' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_AccessRatings.PermissionValueColumn) = value
            End Set
        End Property

        Public Function IsTitleNull() As Boolean
            Return Me.IsNull(Me.tableCV_AccessRatings.TitleColumn)
        End Function

        Public Sub SetTitleNull()
            Me(Me.tableCV_AccessRatings.TitleColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPermissionValueNull() As Boolean
            Return Me.IsNull(Me.tableCV_AccessRatings.PermissionValueColumn)
        End Function

        Public Sub SetPermissionValueNull()
            Me(Me.tableCV_AccessRatings.PermissionValueColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class CV_AccessRatingsRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_AccessRatingsRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As CV_AccessRatingsRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As CV_AccessRatingsRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_LessonsDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_LessonsRow)

        Private columnLessonID As Global.System.Data.DataColumn

        Private columnName As Global.System.Data.DataColumn

        Private columnOwner As Global.System.Data.DataColumn

        Private columnPassword As Global.System.Data.DataColumn

        Private columnMessage As Global.System.Data.DataColumn

        Private columnIPAddress As Global.System.Data.DataColumn

        Private columnDateCreated As Global.System.Data.DataColumn

        Private columnCategoryID As Global.System.Data.DataColumn

        Private columnPermissionValue As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_Lessons"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property LessonIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLessonID
            End Get
        End Property

        Public ReadOnly Property NameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnName
            End Get
        End Property

        Public ReadOnly Property OwnerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOwner
            End Get
        End Property

        Public ReadOnly Property PasswordColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPassword
            End Get
        End Property

        Public ReadOnly Property MessageColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnMessage
            End Get
        End Property

        Public ReadOnly Property IPAddressColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIPAddress
            End Get
        End Property

        Public ReadOnly Property DateCreatedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDateCreated
            End Get
        End Property

        Public ReadOnly Property CategoryIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCategoryID
            End Get
        End Property

        Public ReadOnly Property PermissionValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPermissionValue
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_LessonsRow
            Get
                Return CType(Me.Rows(index),CV_LessonsRow)
            End Get
        End Property

        Public Event CV_LessonsRowChanging As CV_LessonsRowChangeEventHandler

        Public Event CV_LessonsRowChanged As CV_LessonsRowChangeEventHandler

        Public Event CV_LessonsRowDeleting As CV_LessonsRowChangeEventHandler

        Public Event CV_LessonsRowDeleted As CV_LessonsRowChangeEventHandler

        Public Overloads Sub AddCV_LessonsRow(ByVal row As CV_LessonsRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddCV_LessonsRow(ByVal Name As String, ByVal Owner As String, ByVal Password As String, ByVal Message As String, ByVal IPAddress As String, ByVal DateCreated As String, ByVal CategoryID As Integer, ByVal PermissionValue As Integer) As CV_LessonsRow
            Dim rowCV_LessonsRow As CV_LessonsRow = CType(Me.NewRow,CV_LessonsRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, Name, Owner, Password, Message, IPAddress, DateCreated, CategoryID, PermissionValue}
            rowCV_LessonsRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowCV_LessonsRow)
            Return rowCV_LessonsRow
        End Function

        Public Function FindByLessonID(ByVal LessonID As Integer) As CV_LessonsRow
            Return CType(Me.Rows.Find(New Object() {LessonID}),CV_LessonsRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_LessonsDataTable = CType(MyBase.Clone,CV_LessonsDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_LessonsDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnLessonID = MyBase.Columns("LessonID")
            Me.columnName = MyBase.Columns("Name")
            Me.columnOwner = MyBase.Columns("Owner")
            Me.columnPassword = MyBase.Columns("Password")
            Me.columnMessage = MyBase.Columns("Message")
            Me.columnIPAddress = MyBase.Columns("IPAddress")
            Me.columnDateCreated = MyBase.Columns("DateCreated")
            Me.columnCategoryID = MyBase.Columns("CategoryID")
            Me.columnPermissionValue = MyBase.Columns("PermissionValue")
        End Sub

        Private Sub InitClass()
            Me.columnLessonID = New Global.System.Data.DataColumn("LessonID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLessonID)
            Me.columnName = New Global.System.Data.DataColumn("Name", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnName)
            Me.columnOwner = New Global.System.Data.DataColumn("Owner", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOwner)
            Me.columnPassword = New Global.System.Data.DataColumn("Password", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPassword)
            Me.columnMessage = New Global.System.Data.DataColumn("Message", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMessage)
            Me.columnIPAddress = New Global.System.Data.DataColumn("IPAddress", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIPAddress)
            Me.columnDateCreated = New Global.System.Data.DataColumn("DateCreated", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDateCreated)
            Me.columnCategoryID = New Global.System.Data.DataColumn("CategoryID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCategoryID)
            Me.columnPermissionValue = New Global.System.Data.DataColumn("PermissionValue", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPermissionValue)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_Lessons_Primary_Key", New Global.System.Data.DataColumn() {Me.columnLessonID}, true))
            Me.columnLessonID.AutoIncrement = true
            Me.columnLessonID.AutoIncrementSeed = -1
            Me.columnLessonID.AutoIncrementStep = -1
            Me.columnLessonID.AllowDBNull = false
            Me.columnLessonID.Unique = true
        End Sub

        Public Function NewCV_LessonsRow() As CV_LessonsRow
            Return CType(Me.NewRow,CV_LessonsRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_LessonsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_LessonsRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_LessonsRowChanged(Me, New CV_LessonsRowChangeEvent(CType(e.Row,CV_LessonsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_LessonsRowChanging(Me, New CV_LessonsRowChangeEvent(CType(e.Row,CV_LessonsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_LessonsRowDeleted(Me, New CV_LessonsRowChangeEvent(CType(e.Row,CV_LessonsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_LessonsRowDeleting(Me, New CV_LessonsRowChangeEvent(CType(e.Row,CV_LessonsRow), e.Action))
        End Sub

        Public Sub RemoveCV_LessonsRow(ByVal row As CV_LessonsRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class CV_LessonsRow
        Inherits Global.System.Data.DataRow

        Private tableCV_Lessons As CV_LessonsDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_Lessons = CType(Me.Table,CV_LessonsDataTable)
        End Sub

        Public Property LessonID() As Integer
            Get
                Return CType(Me(Me.tableCV_Lessons.LessonIDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_Lessons.LessonIDColumn) = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_Lessons.NameColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Name' in table 'CV_Lessons' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Lessons.NameColumn) = value
            End Set
        End Property

        Public Property Owner() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_Lessons.OwnerColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Owner' in table 'CV_Lessons' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Lessons.OwnerColumn) = value
            End Set
        End Property

        Public Property Password() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_Lessons.PasswordColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Password' in table 'CV_Lessons' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Lessons.PasswordColumn) = value
            End Set
        End Property

        Public Property Message() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_Lessons.MessageColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Message' in table 'CV_Lessons' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Lessons.MessageColumn) = value
            End Set
        End Property

        Public Property IPAddress() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_Lessons.IPAddressColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'IPAddress' in table 'CV_Lessons' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Lessons.IPAddressColumn) = value
            End Set
        End Property

        Public Property DateCreated() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_Lessons.DateCreatedColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'DateCreated' in table 'CV_Lessons' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Lessons.DateCreatedColumn) = value
            End Set
        End Property

        Public Property CategoryID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_Lessons.CategoryIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'CategoryID' in table 'CV_Lessons' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Lessons.CategoryIDColumn) = value
            End Set
        End Property

        Public Property PermissionValue() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_Lessons.PermissionValueColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PermissionValue' in table 'CV_Lessons' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Lessons.PermissionValueColumn) = value
            End Set
        End Property

        Public Function IsNameNull() As Boolean
            Return Me.IsNull(Me.tableCV_Lessons.NameColumn)
        End Function

        Public Sub SetNameNull()
            Me(Me.tableCV_Lessons.NameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsOwnerNull() As Boolean
            Return Me.IsNull(Me.tableCV_Lessons.OwnerColumn)
        End Function

        Public Sub SetOwnerNull()
            Me(Me.tableCV_Lessons.OwnerColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPasswordNull() As Boolean
            Return Me.IsNull(Me.tableCV_Lessons.PasswordColumn)
        End Function

        Public Sub SetPasswordNull()
            Me(Me.tableCV_Lessons.PasswordColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsMessageNull() As Boolean
            Return Me.IsNull(Me.tableCV_Lessons.MessageColumn)
        End Function

        Public Sub SetMessageNull()
            Me(Me.tableCV_Lessons.MessageColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsIPAddressNull() As Boolean
            Return Me.IsNull(Me.tableCV_Lessons.IPAddressColumn)
        End Function

        Public Sub SetIPAddressNull()
            Me(Me.tableCV_Lessons.IPAddressColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDateCreatedNull() As Boolean
            Return Me.IsNull(Me.tableCV_Lessons.DateCreatedColumn)
        End Function

        Public Sub SetDateCreatedNull()
            Me(Me.tableCV_Lessons.DateCreatedColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCategoryIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Lessons.CategoryIDColumn)
        End Function

        Public Sub SetCategoryIDNull()
            Me(Me.tableCV_Lessons.CategoryIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPermissionValueNull() As Boolean
            Return Me.IsNull(Me.tableCV_Lessons.PermissionValueColumn)
        End Function

        Public Sub SetPermissionValueNull()
            Me(Me.tableCV_Lessons.PermissionValueColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class CV_LessonsRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_LessonsRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As CV_LessonsRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As CV_LessonsRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_LessonCategoriesDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_LessonCategoriesRow)

        Private columnID As Global.System.Data.DataColumn

        Private columnParentID As Global.System.Data.DataColumn

        Private columnCategoryTitle As Global.System.Data.DataColumn

        Private columnPermissionValue As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_LessonCategories"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Public ReadOnly Property ParentIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnParentID
            End Get
        End Property

        Public ReadOnly Property CategoryTitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCategoryTitle
            End Get
        End Property

        Public ReadOnly Property PermissionValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPermissionValue
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_LessonCategoriesRow
            Get
                Return CType(Me.Rows(index),CV_LessonCategoriesRow)
            End Get
        End Property

        Public Event CV_LessonCategoriesRowChanging As CV_LessonCategoriesRowChangeEventHandler

        Public Event CV_LessonCategoriesRowChanged As CV_LessonCategoriesRowChangeEventHandler

        Public Event CV_LessonCategoriesRowDeleting As CV_LessonCategoriesRowChangeEventHandler

        Public Event CV_LessonCategoriesRowDeleted As CV_LessonCategoriesRowChangeEventHandler

        Public Overloads Sub AddCV_LessonCategoriesRow(ByVal row As CV_LessonCategoriesRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddCV_LessonCategoriesRow(ByVal ParentID As Integer, ByVal CategoryTitle As String, ByVal PermissionValue As Integer) As CV_LessonCategoriesRow
            Dim rowCV_LessonCategoriesRow As CV_LessonCategoriesRow = CType(Me.NewRow,CV_LessonCategoriesRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, ParentID, CategoryTitle, PermissionValue}
            rowCV_LessonCategoriesRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowCV_LessonCategoriesRow)
            Return rowCV_LessonCategoriesRow
        End Function

        Public Function FindByID(ByVal ID As Integer) As CV_LessonCategoriesRow
            Return CType(Me.Rows.Find(New Object() {ID}),CV_LessonCategoriesRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_LessonCategoriesDataTable = CType(MyBase.Clone,CV_LessonCategoriesDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_LessonCategoriesDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnParentID = MyBase.Columns("ParentID")
            Me.columnCategoryTitle = MyBase.Columns("CategoryTitle")
            Me.columnPermissionValue = MyBase.Columns("PermissionValue")
        End Sub

        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnParentID = New Global.System.Data.DataColumn("ParentID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnParentID)
            Me.columnCategoryTitle = New Global.System.Data.DataColumn("CategoryTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCategoryTitle)
            Me.columnPermissionValue = New Global.System.Data.DataColumn("PermissionValue", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPermissionValue)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_LessonCategories_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
        End Sub

        Public Function NewCV_LessonCategoriesRow() As CV_LessonCategoriesRow
            Return CType(Me.NewRow,CV_LessonCategoriesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_LessonCategoriesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_LessonCategoriesRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_LessonCategoriesRowChanged(Me, New CV_LessonCategoriesRowChangeEvent(CType(e.Row,CV_LessonCategoriesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_LessonCategoriesRowChanging(Me, New CV_LessonCategoriesRowChangeEvent(CType(e.Row,CV_LessonCategoriesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_LessonCategoriesRowDeleted(Me, New CV_LessonCategoriesRowChangeEvent(CType(e.Row,CV_LessonCategoriesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_LessonCategoriesRowDeleting(Me, New CV_LessonCategoriesRowChangeEvent(CType(e.Row,CV_LessonCategoriesRow), e.Action))
        End Sub

        Public Sub RemoveCV_LessonCategoriesRow(ByVal row As CV_LessonCategoriesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class CV_LessonCategoriesRow
        Inherits Global.System.Data.DataRow

        Private tableCV_LessonCategories As CV_LessonCategoriesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_LessonCategories = CType(Me.Table,CV_LessonCategoriesDataTable)
        End Sub

        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableCV_LessonCategories.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_LessonCategories.IDColumn) = value
            End Set
        End Property

        Public Property ParentID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_LessonCategories.ParentIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ParentID' in table 'CV_LessonCategories' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_LessonCategories.ParentIDColumn) = value
            End Set
        End Property

        Public Property CategoryTitle() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_LessonCategories.CategoryTitleColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'CategoryTitle' in table 'CV_LessonCategories' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_LessonCategories.CategoryTitleColumn) = value
            End Set
        End Property

        Public Property PermissionValue() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_LessonCategories.PermissionValueColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PermissionValue' in table 'CV_LessonCategories' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_LessonCategories.PermissionValueColumn) = value
            End Set
        End Property

        Public Function IsParentIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_LessonCategories.ParentIDColumn)
        End Function

        Public Sub SetParentIDNull()
            Me(Me.tableCV_LessonCategories.ParentIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCategoryTitleNull() As Boolean
            Return Me.IsNull(Me.tableCV_LessonCategories.CategoryTitleColumn)
        End Function

        Public Sub SetCategoryTitleNull()
            Me(Me.tableCV_LessonCategories.CategoryTitleColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPermissionValueNull() As Boolean
            Return Me.IsNull(Me.tableCV_LessonCategories.PermissionValueColumn)
        End Function

        Public Sub SetPermissionValueNull()
            Me(Me.tableCV_LessonCategories.PermissionValueColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class CV_LessonCategoriesRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_LessonCategoriesRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As CV_LessonCategoriesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As CV_LessonCategoriesRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_LessonContentDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_LessonContentRow)

        Private columnID As Global.System.Data.DataColumn

        Private columnLessonID As Global.System.Data.DataColumn

        Private columnContentID As Global.System.Data.DataColumn

        Private columnType As Global.System.Data.DataColumn

        Private columnObjectOrder As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_LessonContent"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Public ReadOnly Property LessonIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLessonID
            End Get
        End Property

        Public ReadOnly Property ContentIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnContentID
            End Get
        End Property

        Public ReadOnly Property TypeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnType
            End Get
        End Property

        Public ReadOnly Property ObjectOrderColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnObjectOrder
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_LessonContentRow
            Get
                Return CType(Me.Rows(index),CV_LessonContentRow)
            End Get
        End Property

        Public Event CV_LessonContentRowChanging As CV_LessonContentRowChangeEventHandler

        Public Event CV_LessonContentRowChanged As CV_LessonContentRowChangeEventHandler

        Public Event CV_LessonContentRowDeleting As CV_LessonContentRowChangeEventHandler

        Public Event CV_LessonContentRowDeleted As CV_LessonContentRowChangeEventHandler

        Public Overloads Sub AddCV_LessonContentRow(ByVal row As CV_LessonContentRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddCV_LessonContentRow(ByVal LessonID As Integer, ByVal ContentID As Integer, ByVal Type As Integer, ByVal ObjectOrder As Integer) As CV_LessonContentRow
            Dim rowCV_LessonContentRow As CV_LessonContentRow = CType(Me.NewRow,CV_LessonContentRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, LessonID, ContentID, Type, ObjectOrder}
            rowCV_LessonContentRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowCV_LessonContentRow)
            Return rowCV_LessonContentRow
        End Function

        Public Function FindByID(ByVal ID As Integer) As CV_LessonContentRow
            Return CType(Me.Rows.Find(New Object() {ID}),CV_LessonContentRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_LessonContentDataTable = CType(MyBase.Clone,CV_LessonContentDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_LessonContentDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnLessonID = MyBase.Columns("LessonID")
            Me.columnContentID = MyBase.Columns("ContentID")
            Me.columnType = MyBase.Columns("Type")
            Me.columnObjectOrder = MyBase.Columns("ObjectOrder")
        End Sub

        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnLessonID = New Global.System.Data.DataColumn("LessonID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLessonID)
            Me.columnContentID = New Global.System.Data.DataColumn("ContentID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnContentID)
            Me.columnType = New Global.System.Data.DataColumn("Type", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnType)
            Me.columnObjectOrder = New Global.System.Data.DataColumn("ObjectOrder", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnObjectOrder)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_LessonContent_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
        End Sub

        Public Function NewCV_LessonContentRow() As CV_LessonContentRow
            Return CType(Me.NewRow,CV_LessonContentRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_LessonContentRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_LessonContentRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_LessonContentRowChanged(Me, New CV_LessonContentRowChangeEvent(CType(e.Row,CV_LessonContentRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_LessonContentRowChanging(Me, New CV_LessonContentRowChangeEvent(CType(e.Row,CV_LessonContentRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_LessonContentRowDeleted(Me, New CV_LessonContentRowChangeEvent(CType(e.Row,CV_LessonContentRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_LessonContentRowDeleting(Me, New CV_LessonContentRowChangeEvent(CType(e.Row,CV_LessonContentRow), e.Action))
        End Sub

        Public Sub RemoveCV_LessonContentRow(ByVal row As CV_LessonContentRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class CV_LessonContentRow
        Inherits Global.System.Data.DataRow

        Private tableCV_LessonContent As CV_LessonContentDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_LessonContent = CType(Me.Table,CV_LessonContentDataTable)
        End Sub

        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableCV_LessonContent.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_LessonContent.IDColumn) = value
            End Set
        End Property

        Public Property LessonID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_LessonContent.LessonIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LessonID' in table 'CV_LessonContent' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_LessonContent.LessonIDColumn) = value
            End Set
        End Property

        Public Property ContentID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_LessonContent.ContentIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ContentID' in table 'CV_LessonContent' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_LessonContent.ContentIDColumn) = value
            End Set
        End Property

        Public Property Type() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_LessonContent.TypeColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Type' in table 'CV_LessonContent' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_LessonContent.TypeColumn) = value
            End Set
        End Property

        Public Property ObjectOrder() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_LessonContent.ObjectOrderColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ObjectOrder' in table 'CV_LessonContent' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_LessonContent.ObjectOrderColumn) = value
            End Set
        End Property

        Public Function IsLessonIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_LessonContent.LessonIDColumn)
        End Function

        Public Sub SetLessonIDNull()
            Me(Me.tableCV_LessonContent.LessonIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsContentIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_LessonContent.ContentIDColumn)
        End Function

        Public Sub SetContentIDNull()
            Me(Me.tableCV_LessonContent.ContentIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsTypeNull() As Boolean
            Return Me.IsNull(Me.tableCV_LessonContent.TypeColumn)
        End Function

        Public Sub SetTypeNull()
            Me(Me.tableCV_LessonContent.TypeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsObjectOrderNull() As Boolean
            Return Me.IsNull(Me.tableCV_LessonContent.ObjectOrderColumn)
        End Function

        Public Sub SetObjectOrderNull()
            Me(Me.tableCV_LessonContent.ObjectOrderColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class CV_LessonContentRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_LessonContentRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As CV_LessonContentRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As CV_LessonContentRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class CV_RemoteResourcesDataTable
        Inherits Global.System.Data.TypedTableBase(Of CV_RemoteResourcesRow)

        Private columnID As Global.System.Data.DataColumn

        Private columnLessonID As Global.System.Data.DataColumn

        Private columnIPAddress As Global.System.Data.DataColumn

        Private columnFilename As Global.System.Data.DataColumn

        Private columnVideoID As Global.System.Data.DataColumn

        Private columnResourceTitle As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "CV_RemoteResources"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property

        Public ReadOnly Property LessonIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLessonID
            End Get
        End Property

        Public ReadOnly Property IPAddressColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIPAddress
            End Get
        End Property

        Public ReadOnly Property FilenameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFilename
            End Get
        End Property

        Public ReadOnly Property VideoIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVideoID
            End Get
        End Property

        Public ReadOnly Property ResourceTitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnResourceTitle
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As CV_RemoteResourcesRow
            Get
                Return CType(Me.Rows(index),CV_RemoteResourcesRow)
            End Get
        End Property

        Public Event CV_RemoteResourcesRowChanging As CV_RemoteResourcesRowChangeEventHandler

        Public Event CV_RemoteResourcesRowChanged As CV_RemoteResourcesRowChangeEventHandler

        Public Event CV_RemoteResourcesRowDeleting As CV_RemoteResourcesRowChangeEventHandler

        Public Event CV_RemoteResourcesRowDeleted As CV_RemoteResourcesRowChangeEventHandler

        Public Overloads Sub AddCV_RemoteResourcesRow(ByVal row As CV_RemoteResourcesRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddCV_RemoteResourcesRow(ByVal LessonID As Integer, ByVal IPAddress As String, ByVal Filename As String, ByVal VideoID As Integer, ByVal ResourceTitle As String) As CV_RemoteResourcesRow
            Dim rowCV_RemoteResourcesRow As CV_RemoteResourcesRow = CType(Me.NewRow,CV_RemoteResourcesRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, LessonID, IPAddress, Filename, VideoID, ResourceTitle}
            rowCV_RemoteResourcesRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowCV_RemoteResourcesRow)
            Return rowCV_RemoteResourcesRow
        End Function

        Public Function FindByID(ByVal ID As Integer) As CV_RemoteResourcesRow
            Return CType(Me.Rows.Find(New Object() {ID}),CV_RemoteResourcesRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As CV_RemoteResourcesDataTable = CType(MyBase.Clone,CV_RemoteResourcesDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New CV_RemoteResourcesDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnLessonID = MyBase.Columns("LessonID")
            Me.columnIPAddress = MyBase.Columns("IPAddress")
            Me.columnFilename = MyBase.Columns("Filename")
            Me.columnVideoID = MyBase.Columns("VideoID")
            Me.columnResourceTitle = MyBase.Columns("ResourceTitle")
        End Sub

        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnLessonID = New Global.System.Data.DataColumn("LessonID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLessonID)
            Me.columnIPAddress = New Global.System.Data.DataColumn("IPAddress", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIPAddress)
            Me.columnFilename = New Global.System.Data.DataColumn("Filename", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFilename)
            Me.columnVideoID = New Global.System.Data.DataColumn("VideoID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVideoID)
            Me.columnResourceTitle = New Global.System.Data.DataColumn("ResourceTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnResourceTitle)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_RemoteResources_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AutoIncrementSeed = -1
            Me.columnID.AutoIncrementStep = -1
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
        End Sub

        Public Function NewCV_RemoteResourcesRow() As CV_RemoteResourcesRow
            Return CType(Me.NewRow,CV_RemoteResourcesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_RemoteResourcesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_RemoteResourcesRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_RemoteResourcesRowChanged(Me, New CV_RemoteResourcesRowChangeEvent(CType(e.Row,CV_RemoteResourcesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_RemoteResourcesRowChanging(Me, New CV_RemoteResourcesRowChangeEvent(CType(e.Row,CV_RemoteResourcesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_RemoteResourcesRowDeleted(Me, New CV_RemoteResourcesRowChangeEvent(CType(e.Row,CV_RemoteResourcesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_RemoteResourcesRowDeleting(Me, New CV_RemoteResourcesRowChangeEvent(CType(e.Row,CV_RemoteResourcesRow), e.Action))
        End Sub

        Public Sub RemoveCV_RemoteResourcesRow(ByVal row As CV_RemoteResourcesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class CV_RemoteResourcesRow
        Inherits Global.System.Data.DataRow

        Private tableCV_RemoteResources As CV_RemoteResourcesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_RemoteResources = CType(Me.Table,CV_RemoteResourcesDataTable)
        End Sub

        Public Property ID() As Integer
            Get
                Return CType(Me(Me.tableCV_RemoteResources.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_RemoteResources.IDColumn) = value
            End Set
        End Property

        Public Property LessonID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_RemoteResources.LessonIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LessonID' in table 'CV_RemoteResources' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_RemoteResources.LessonIDColumn) = value
            End Set
        End Property

        Public Property IPAddress() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_RemoteResources.IPAddressColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'IPAddress' in table 'CV_RemoteResources' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_RemoteResources.IPAddressColumn) = value
            End Set
        End Property

        Public Property Filename() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_RemoteResources.FilenameColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Filename' in table 'CV_RemoteResources' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_RemoteResources.FilenameColumn) = value
            End Set
        End Property

        Public Property VideoID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableCV_RemoteResources.VideoIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'VideoID' in table 'CV_RemoteResources' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_RemoteResources.VideoIDColumn) = value
            End Set
        End Property

        Public Property ResourceTitle() As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_RemoteResources.ResourceTitleColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ResourceTitle' in table 'CV_RemoteResources' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_RemoteResources.ResourceTitleColumn) = value
            End Set
        End Property

        Public Function IsLessonIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_RemoteResources.LessonIDColumn)
        End Function

        Public Sub SetLessonIDNull()
            Me(Me.tableCV_RemoteResources.LessonIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsIPAddressNull() As Boolean
            Return Me.IsNull(Me.tableCV_RemoteResources.IPAddressColumn)
        End Function

        Public Sub SetIPAddressNull()
            Me(Me.tableCV_RemoteResources.IPAddressColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFilenameNull() As Boolean
            Return Me.IsNull(Me.tableCV_RemoteResources.FilenameColumn)
        End Function

        Public Sub SetFilenameNull()
            Me(Me.tableCV_RemoteResources.FilenameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsVideoIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_RemoteResources.VideoIDColumn)
        End Function

        Public Sub SetVideoIDNull()
            Me(Me.tableCV_RemoteResources.VideoIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsResourceTitleNull() As Boolean
            Return Me.IsNull(Me.tableCV_RemoteResources.ResourceTitleColumn)
        End Function

        Public Sub SetResourceTitleNull()
            Me(Me.tableCV_RemoteResources.ResourceTitleColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class CV_RemoteResourcesRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As CV_RemoteResourcesRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As CV_RemoteResourcesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As CV_RemoteResourcesRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class VideoDetailsDataTable
        Inherits Global.System.Data.TypedTableBase(Of VideoDetailsRow)

        Private columnVideoTitle As Global.System.Data.DataColumn

        Private columnDuration As Global.System.Data.DataColumn

        Private columnProdYear As Global.System.Data.DataColumn

        Private columnProducer As Global.System.Data.DataColumn

        Private columnCountry As Global.System.Data.DataColumn

        Private columnItemCode As Global.System.Data.DataColumn

        Private columnDistributor As Global.System.Data.DataColumn

        Private columnLevel As Global.System.Data.DataColumn

        Private columnCoverImage As Global.System.Data.DataColumn

        Private columnDescription As Global.System.Data.DataColumn

        Private columnAttributes As Global.System.Data.DataColumn

        Private columnObjectTypeId As Global.System.Data.DataColumn

        Private columnPublisher As Global.System.Data.DataColumn

        Private columnSource As Global.System.Data.DataColumn

        Private columnIntendedAudienceValue As Global.System.Data.DataColumn

        Private columnAudienceRatingID As Global.System.Data.DataColumn

        Private columnCopyrightNotice As Global.System.Data.DataColumn

        Private columnSeries As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "VideoDetails"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property VideoTitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVideoTitle
            End Get
        End Property

        Public ReadOnly Property DurationColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDuration
            End Get
        End Property

        Public ReadOnly Property ProdYearColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnProdYear
            End Get
        End Property

        Public ReadOnly Property ProducerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnProducer
            End Get
        End Property

        Public ReadOnly Property CountryColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCountry
            End Get
        End Property

        Public ReadOnly Property ItemCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnItemCode
            End Get
        End Property

        Public ReadOnly Property DistributorColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDistributor
            End Get
        End Property

        Public ReadOnly Property LevelColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLevel
            End Get
        End Property

        Public ReadOnly Property CoverImageColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCoverImage
            End Get
        End Property

        Public ReadOnly Property DescriptionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDescription
            End Get
        End Property

        Public ReadOnly Property AttributesColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAttributes
            End Get
        End Property

        Public ReadOnly Property ObjectTypeIdColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnObjectTypeId
            End Get
        End Property

        Public ReadOnly Property PublisherColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPublisher
            End Get
        End Property

        Public ReadOnly Property SourceColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSource
            End Get
        End Property

        Public ReadOnly Property IntendedAudienceValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIntendedAudienceValue
            End Get
        End Property

        Public ReadOnly Property AudienceRatingIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAudienceRatingID
            End Get
        End Property

        Public ReadOnly Property CopyrightNoticeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCopyrightNotice
            End Get
        End Property

        Public ReadOnly Property SeriesColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSeries
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As VideoDetailsRow
            Get
                Return CType(Me.Rows(index),VideoDetailsRow)
            End Get
        End Property

        Public Event VideoDetailsRowChanging As VideoDetailsRowChangeEventHandler

        Public Event VideoDetailsRowChanged As VideoDetailsRowChangeEventHandler

        Public Event VideoDetailsRowDeleting As VideoDetailsRowChangeEventHandler

        Public Event VideoDetailsRowDeleted As VideoDetailsRowChangeEventHandler

        Public Overloads Sub AddVideoDetailsRow(ByVal row As VideoDetailsRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddVideoDetailsRow(ByVal VideoTitle As String, ByVal Duration As String, ByVal ProdYear As String, ByVal Producer As String, ByVal Country As String, ByVal ItemCode As String, ByVal Distributor As String, ByVal Level As String, ByVal CoverImage As String, ByVal Description As String, ByVal Attributes As String, ByVal ObjectTypeId As String, ByVal Publisher As String, ByVal Source As String, ByVal IntendedAudienceValue As String, ByVal AudienceRatingID As String, ByVal CopyrightNotice As String, ByVal Series As String) As VideoDetailsRow
            Dim rowVideoDetailsRow As VideoDetailsRow = CType(Me.NewRow,VideoDetailsRow)
            Dim columnValuesArray() As Object = New Object() {VideoTitle, Duration, ProdYear, Producer, Country, ItemCode, Distributor, Level, CoverImage, Description, Attributes, ObjectTypeId, Publisher, Source, IntendedAudienceValue, AudienceRatingID, CopyrightNotice, Series}
            rowVideoDetailsRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowVideoDetailsRow)
            Return rowVideoDetailsRow
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As VideoDetailsDataTable = CType(MyBase.Clone,VideoDetailsDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New VideoDetailsDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnVideoTitle = MyBase.Columns("VideoTitle")
            Me.columnDuration = MyBase.Columns("Duration")
            Me.columnProdYear = MyBase.Columns("ProdYear")
            Me.columnProducer = MyBase.Columns("Producer")
            Me.columnCountry = MyBase.Columns("Country")
            Me.columnItemCode = MyBase.Columns("ItemCode")
            Me.columnDistributor = MyBase.Columns("Distributor")
            Me.columnLevel = MyBase.Columns("Level")
            Me.columnCoverImage = MyBase.Columns("CoverImage")
            Me.columnDescription = MyBase.Columns("Description")
            Me.columnAttributes = MyBase.Columns("Attributes")
            Me.columnObjectTypeId = MyBase.Columns("ObjectTypeId")
            Me.columnPublisher = MyBase.Columns("Publisher")
            Me.columnSource = MyBase.Columns("Source")
            Me.columnIntendedAudienceValue = MyBase.Columns("IntendedAudienceValue")
            Me.columnAudienceRatingID = MyBase.Columns("AudienceRatingID")
            Me.columnCopyrightNotice = MyBase.Columns("CopyrightNotice")
            Me.columnSeries = MyBase.Columns("Series")
        End Sub

        Private Sub InitClass()
            Me.columnVideoTitle = New Global.System.Data.DataColumn("VideoTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVideoTitle)
            Me.columnDuration = New Global.System.Data.DataColumn("Duration", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDuration)
            Me.columnProdYear = New Global.System.Data.DataColumn("ProdYear", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnProdYear)
            Me.columnProducer = New Global.System.Data.DataColumn("Producer", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnProducer)
            Me.columnCountry = New Global.System.Data.DataColumn("Country", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCountry)
            Me.columnItemCode = New Global.System.Data.DataColumn("ItemCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnItemCode)
            Me.columnDistributor = New Global.System.Data.DataColumn("Distributor", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDistributor)
            Me.columnLevel = New Global.System.Data.DataColumn("Level", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLevel)
            Me.columnCoverImage = New Global.System.Data.DataColumn("CoverImage", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCoverImage)
            Me.columnDescription = New Global.System.Data.DataColumn("Description", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDescription)
            Me.columnAttributes = New Global.System.Data.DataColumn("Attributes", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAttributes)
            Me.columnObjectTypeId = New Global.System.Data.DataColumn("ObjectTypeId", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnObjectTypeId)
            Me.columnPublisher = New Global.System.Data.DataColumn("Publisher", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPublisher)
            Me.columnSource = New Global.System.Data.DataColumn("Source", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSource)
            Me.columnIntendedAudienceValue = New Global.System.Data.DataColumn("IntendedAudienceValue", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIntendedAudienceValue)
            Me.columnAudienceRatingID = New Global.System.Data.DataColumn("AudienceRatingID", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAudienceRatingID)
            Me.columnCopyrightNotice = New Global.System.Data.DataColumn("CopyrightNotice", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCopyrightNotice)
            Me.columnSeries = New Global.System.Data.DataColumn("Series", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSeries)
        End Sub

        Public Function NewVideoDetailsRow() As VideoDetailsRow
            Return CType(Me.NewRow,VideoDetailsRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New VideoDetailsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(VideoDetailsRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent VideoDetailsRowChanged(Me, New VideoDetailsRowChangeEvent(CType(e.Row,VideoDetailsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent VideoDetailsRowChanging(Me, New VideoDetailsRowChangeEvent(CType(e.Row,VideoDetailsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent VideoDetailsRowDeleted(Me, New VideoDetailsRowChangeEvent(CType(e.Row,VideoDetailsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent VideoDetailsRowDeleting(Me, New VideoDetailsRowChangeEvent(CType(e.Row,VideoDetailsRow), e.Action))
        End Sub

        Public Sub RemoveVideoDetailsRow(ByVal row As VideoDetailsRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class VideoDetailsRow
        Inherits Global.System.Data.DataRow

        Private tableVideoDetails As VideoDetailsDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableVideoDetails = CType(Me.Table,VideoDetailsDataTable)
        End Sub

        Public Property VideoTitle() As String
            Get
                If Me.IsVideoTitleNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.VideoTitleColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.VideoTitleColumn) = value
            End Set
        End Property

        Public Property Duration() As String
            Get
                If Me.IsDurationNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.DurationColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.DurationColumn) = value
            End Set
        End Property

        Public Property ProdYear() As String
            Get
                If Me.IsProdYearNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.ProdYearColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.ProdYearColumn) = value
            End Set
        End Property

        Public Property Producer() As String
            Get
                If Me.IsProducerNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.ProducerColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.ProducerColumn) = value
            End Set
        End Property

        Public Property Country() As String
            Get
                If Me.IsCountryNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.CountryColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.CountryColumn) = value
            End Set
        End Property

        Public Property ItemCode() As String
            Get
                If Me.IsItemCodeNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.ItemCodeColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.ItemCodeColumn) = value
            End Set
        End Property

        Public Property Distributor() As String
            Get
                If Me.IsDistributorNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.DistributorColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.DistributorColumn) = value
            End Set
        End Property

        Public Property Level() As String
            Get
                If Me.IsLevelNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.LevelColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.LevelColumn) = value
            End Set
        End Property

        Public Property CoverImage() As String
            Get
                If Me.IsCoverImageNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.CoverImageColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.CoverImageColumn) = value
            End Set
        End Property

        Public Property Description() As String
            Get
                If Me.IsDescriptionNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.DescriptionColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.DescriptionColumn) = value
            End Set
        End Property

        Public Property Attributes() As String
            Get
                If Me.IsAttributesNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.AttributesColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.AttributesColumn) = value
            End Set
        End Property

        Public Property ObjectTypeId() As String
            Get
                If Me.IsObjectTypeIdNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.ObjectTypeIdColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.ObjectTypeIdColumn) = value
            End Set
        End Property

        Public Property Publisher() As String
            Get
                If Me.IsPublisherNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.PublisherColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.PublisherColumn) = value
            End Set
        End Property

        Public Property Source() As String
            Get
                If Me.IsSourceNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.SourceColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.SourceColumn) = value
            End Set
        End Property

        Public Property IntendedAudienceValue() As String
            Get
                If Me.IsIntendedAudienceValueNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.IntendedAudienceValueColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.IntendedAudienceValueColumn) = value
            End Set
        End Property

        Public Property AudienceRatingID() As String
            Get
                If Me.IsAudienceRatingIDNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.AudienceRatingIDColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.AudienceRatingIDColumn) = value
            End Set
        End Property

        Public Property CopyrightNotice() As String
            Get
                If Me.IsCopyrightNoticeNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.CopyrightNoticeColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.CopyrightNoticeColumn) = value
            End Set
        End Property

        Public Property Series() As String
            Get
                If Me.IsSeriesNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoDetails.SeriesColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoDetails.SeriesColumn) = value
            End Set
        End Property

        Public Function IsVideoTitleNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.VideoTitleColumn)
        End Function

        Public Sub SetVideoTitleNull()
            Me(Me.tableVideoDetails.VideoTitleColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDurationNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.DurationColumn)
        End Function

        Public Sub SetDurationNull()
            Me(Me.tableVideoDetails.DurationColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsProdYearNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.ProdYearColumn)
        End Function

        Public Sub SetProdYearNull()
            Me(Me.tableVideoDetails.ProdYearColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsProducerNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.ProducerColumn)
        End Function

        Public Sub SetProducerNull()
            Me(Me.tableVideoDetails.ProducerColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCountryNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.CountryColumn)
        End Function

        Public Sub SetCountryNull()
            Me(Me.tableVideoDetails.CountryColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsItemCodeNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.ItemCodeColumn)
        End Function

        Public Sub SetItemCodeNull()
            Me(Me.tableVideoDetails.ItemCodeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDistributorNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.DistributorColumn)
        End Function

        Public Sub SetDistributorNull()
            Me(Me.tableVideoDetails.DistributorColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsLevelNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.LevelColumn)
        End Function

        Public Sub SetLevelNull()
            Me(Me.tableVideoDetails.LevelColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCoverImageNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.CoverImageColumn)
        End Function

        Public Sub SetCoverImageNull()
            Me(Me.tableVideoDetails.CoverImageColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDescriptionNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.DescriptionColumn)
        End Function

        Public Sub SetDescriptionNull()
            Me(Me.tableVideoDetails.DescriptionColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsAttributesNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.AttributesColumn)
        End Function

        Public Sub SetAttributesNull()
            Me(Me.tableVideoDetails.AttributesColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsObjectTypeIdNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.ObjectTypeIdColumn)
        End Function

        Public Sub SetObjectTypeIdNull()
            Me(Me.tableVideoDetails.ObjectTypeIdColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsPublisherNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.PublisherColumn)
        End Function

        Public Sub SetPublisherNull()
            Me(Me.tableVideoDetails.PublisherColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSourceNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.SourceColumn)
        End Function

        Public Sub SetSourceNull()
            Me(Me.tableVideoDetails.SourceColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsIntendedAudienceValueNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.IntendedAudienceValueColumn)
        End Function

        Public Sub SetIntendedAudienceValueNull()
            Me(Me.tableVideoDetails.IntendedAudienceValueColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsAudienceRatingIDNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.AudienceRatingIDColumn)
        End Function

        Public Sub SetAudienceRatingIDNull()
            Me(Me.tableVideoDetails.AudienceRatingIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCopyrightNoticeNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.CopyrightNoticeColumn)
        End Function

        Public Sub SetCopyrightNoticeNull()
            Me(Me.tableVideoDetails.CopyrightNoticeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSeriesNull() As Boolean
            Return Me.IsNull(Me.tableVideoDetails.SeriesColumn)
        End Function

        Public Sub SetSeriesNull()
            Me(Me.tableVideoDetails.SeriesColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class VideoDetailsRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As VideoDetailsRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As VideoDetailsRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As VideoDetailsRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class VideoChaptersDataTable
        Inherits Global.System.Data.TypedTableBase(Of VideoChaptersRow)

        Private columnChapterTitle As Global.System.Data.DataColumn

        Private columnChapterFile As Global.System.Data.DataColumn

        Private columnChecksum As Global.System.Data.DataColumn

        Private columnDuration As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "VideoChapters"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property ChapterTitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnChapterTitle
            End Get
        End Property

        Public ReadOnly Property ChapterFileColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnChapterFile
            End Get
        End Property

        Public ReadOnly Property ChecksumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnChecksum
            End Get
        End Property

        Public ReadOnly Property DurationColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDuration
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As VideoChaptersRow
            Get
                Return CType(Me.Rows(index),VideoChaptersRow)
            End Get
        End Property

        Public Event VideoChaptersRowChanging As VideoChaptersRowChangeEventHandler

        Public Event VideoChaptersRowChanged As VideoChaptersRowChangeEventHandler

        Public Event VideoChaptersRowDeleting As VideoChaptersRowChangeEventHandler

        Public Event VideoChaptersRowDeleted As VideoChaptersRowChangeEventHandler

        Public Overloads Sub AddVideoChaptersRow(ByVal row As VideoChaptersRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddVideoChaptersRow(ByVal ChapterTitle As String, ByVal ChapterFile As String, ByVal Checksum As String, ByVal Duration As String) As VideoChaptersRow
            Dim rowVideoChaptersRow As VideoChaptersRow = CType(Me.NewRow,VideoChaptersRow)
            Dim columnValuesArray() As Object = New Object() {ChapterTitle, ChapterFile, Checksum, Duration}
            rowVideoChaptersRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowVideoChaptersRow)
            Return rowVideoChaptersRow
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As VideoChaptersDataTable = CType(MyBase.Clone,VideoChaptersDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New VideoChaptersDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnChapterTitle = MyBase.Columns("ChapterTitle")
            Me.columnChapterFile = MyBase.Columns("ChapterFile")
            Me.columnChecksum = MyBase.Columns("Checksum")
            Me.columnDuration = MyBase.Columns("Duration")
        End Sub

        Private Sub InitClass()
            Me.columnChapterTitle = New Global.System.Data.DataColumn("ChapterTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChapterTitle)
            Me.columnChapterFile = New Global.System.Data.DataColumn("ChapterFile", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChapterFile)
            Me.columnChecksum = New Global.System.Data.DataColumn("Checksum", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChecksum)
            Me.columnDuration = New Global.System.Data.DataColumn("Duration", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDuration)
        End Sub

        Public Function NewVideoChaptersRow() As VideoChaptersRow
            Return CType(Me.NewRow,VideoChaptersRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New VideoChaptersRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(VideoChaptersRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent VideoChaptersRowChanged(Me, New VideoChaptersRowChangeEvent(CType(e.Row,VideoChaptersRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent VideoChaptersRowChanging(Me, New VideoChaptersRowChangeEvent(CType(e.Row,VideoChaptersRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent VideoChaptersRowDeleted(Me, New VideoChaptersRowChangeEvent(CType(e.Row,VideoChaptersRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent VideoChaptersRowDeleting(Me, New VideoChaptersRowChangeEvent(CType(e.Row,VideoChaptersRow), e.Action))
        End Sub

        Public Sub RemoveVideoChaptersRow(ByVal row As VideoChaptersRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class VideoChaptersRow
        Inherits Global.System.Data.DataRow

        Private tableVideoChapters As VideoChaptersDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableVideoChapters = CType(Me.Table,VideoChaptersDataTable)
        End Sub

        Public Property ChapterTitle() As String
            Get
                If Me.IsChapterTitleNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoChapters.ChapterTitleColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoChapters.ChapterTitleColumn) = value
            End Set
        End Property

        Public Property ChapterFile() As String
            Get
                If Me.IsChapterFileNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoChapters.ChapterFileColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoChapters.ChapterFileColumn) = value
            End Set
        End Property

        Public Property Checksum() As String
            Get
                If Me.IsChecksumNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoChapters.ChecksumColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoChapters.ChecksumColumn) = value
            End Set
        End Property

        Public Property Duration() As String
            Get
                If Me.IsDurationNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoChapters.DurationColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoChapters.DurationColumn) = value
            End Set
        End Property

        Public Function IsChapterTitleNull() As Boolean
            Return Me.IsNull(Me.tableVideoChapters.ChapterTitleColumn)
        End Function

        Public Sub SetChapterTitleNull()
            Me(Me.tableVideoChapters.ChapterTitleColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsChapterFileNull() As Boolean
            Return Me.IsNull(Me.tableVideoChapters.ChapterFileColumn)
        End Function

        Public Sub SetChapterFileNull()
            Me(Me.tableVideoChapters.ChapterFileColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsChecksumNull() As Boolean
            Return Me.IsNull(Me.tableVideoChapters.ChecksumColumn)
        End Function

        Public Sub SetChecksumNull()
            Me(Me.tableVideoChapters.ChecksumColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDurationNull() As Boolean
            Return Me.IsNull(Me.tableVideoChapters.DurationColumn)
        End Function

        Public Sub SetDurationNull()
            Me(Me.tableVideoChapters.DurationColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class VideoChaptersRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As VideoChaptersRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As VideoChaptersRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As VideoChaptersRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class VideoChapterSubtitlesDataTable
        Inherits Global.System.Data.TypedTableBase(Of VideoChapterSubtitlesRow)

        Private columnSubtitleFile As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "VideoChapterSubtitles"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property SubtitleFileColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSubtitleFile
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As VideoChapterSubtitlesRow
            Get
                Return CType(Me.Rows(index),VideoChapterSubtitlesRow)
            End Get
        End Property

        Public Event VideoChapterSubtitlesRowChanging As VideoChapterSubtitlesRowChangeEventHandler

        Public Event VideoChapterSubtitlesRowChanged As VideoChapterSubtitlesRowChangeEventHandler

        Public Event VideoChapterSubtitlesRowDeleting As VideoChapterSubtitlesRowChangeEventHandler

        Public Event VideoChapterSubtitlesRowDeleted As VideoChapterSubtitlesRowChangeEventHandler

        Public Overloads Sub AddVideoChapterSubtitlesRow(ByVal row As VideoChapterSubtitlesRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddVideoChapterSubtitlesRow(ByVal SubtitleFile As String) As VideoChapterSubtitlesRow
            Dim rowVideoChapterSubtitlesRow As VideoChapterSubtitlesRow = CType(Me.NewRow,VideoChapterSubtitlesRow)
            Dim columnValuesArray() As Object = New Object() {SubtitleFile}
            rowVideoChapterSubtitlesRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowVideoChapterSubtitlesRow)
            Return rowVideoChapterSubtitlesRow
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As VideoChapterSubtitlesDataTable = CType(MyBase.Clone,VideoChapterSubtitlesDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New VideoChapterSubtitlesDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnSubtitleFile = MyBase.Columns("SubtitleFile")
        End Sub

        Private Sub InitClass()
            Me.columnSubtitleFile = New Global.System.Data.DataColumn("SubtitleFile", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSubtitleFile)
        End Sub

        Public Function NewVideoChapterSubtitlesRow() As VideoChapterSubtitlesRow
            Return CType(Me.NewRow,VideoChapterSubtitlesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New VideoChapterSubtitlesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(VideoChapterSubtitlesRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent VideoChapterSubtitlesRowChanged(Me, New VideoChapterSubtitlesRowChangeEvent(CType(e.Row,VideoChapterSubtitlesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent VideoChapterSubtitlesRowChanging(Me, New VideoChapterSubtitlesRowChangeEvent(CType(e.Row,VideoChapterSubtitlesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent VideoChapterSubtitlesRowDeleted(Me, New VideoChapterSubtitlesRowChangeEvent(CType(e.Row,VideoChapterSubtitlesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent VideoChapterSubtitlesRowDeleting(Me, New VideoChapterSubtitlesRowChangeEvent(CType(e.Row,VideoChapterSubtitlesRow), e.Action))
        End Sub

        Public Sub RemoveVideoChapterSubtitlesRow(ByVal row As VideoChapterSubtitlesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class VideoChapterSubtitlesRow
        Inherits Global.System.Data.DataRow

        Private tableVideoChapterSubtitles As VideoChapterSubtitlesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableVideoChapterSubtitles = CType(Me.Table,VideoChapterSubtitlesDataTable)
        End Sub

        Public Property SubtitleFile() As String
            Get
                If Me.IsSubtitleFileNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableVideoChapterSubtitles.SubtitleFileColumn),String)
                End If
            End Get
            Set
                Me(Me.tableVideoChapterSubtitles.SubtitleFileColumn) = value
            End Set
        End Property

        Public Function IsSubtitleFileNull() As Boolean
            Return Me.IsNull(Me.tableVideoChapterSubtitles.SubtitleFileColumn)
        End Function

        Public Sub SetSubtitleFileNull()
            Me(Me.tableVideoChapterSubtitles.SubtitleFileColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class VideoChapterSubtitlesRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As VideoChapterSubtitlesRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As VideoChapterSubtitlesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As VideoChapterSubtitlesRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class ResourcesDataTable
        Inherits Global.System.Data.TypedTableBase(Of ResourcesRow)

        Private columnResourceTitle As Global.System.Data.DataColumn

        Private columnFilename As Global.System.Data.DataColumn

        Private columnChecksum As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "Resources"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property ResourceTitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnResourceTitle
            End Get
        End Property

        Public ReadOnly Property FilenameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFilename
            End Get
        End Property

        Public ReadOnly Property ChecksumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnChecksum
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As ResourcesRow
            Get
                Return CType(Me.Rows(index),ResourcesRow)
            End Get
        End Property

        Public Event ResourcesRowChanging As ResourcesRowChangeEventHandler

        Public Event ResourcesRowChanged As ResourcesRowChangeEventHandler

        Public Event ResourcesRowDeleting As ResourcesRowChangeEventHandler

        Public Event ResourcesRowDeleted As ResourcesRowChangeEventHandler

        Public Overloads Sub AddResourcesRow(ByVal row As ResourcesRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddResourcesRow(ByVal ResourceTitle As String, ByVal Filename As String, ByVal Checksum As String) As ResourcesRow
            Dim rowResourcesRow As ResourcesRow = CType(Me.NewRow,ResourcesRow)
            Dim columnValuesArray() As Object = New Object() {ResourceTitle, Filename, Checksum}
            rowResourcesRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowResourcesRow)
            Return rowResourcesRow
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As ResourcesDataTable = CType(MyBase.Clone,ResourcesDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New ResourcesDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnResourceTitle = MyBase.Columns("ResourceTitle")
            Me.columnFilename = MyBase.Columns("Filename")
            Me.columnChecksum = MyBase.Columns("Checksum")
        End Sub

        Private Sub InitClass()
            Me.columnResourceTitle = New Global.System.Data.DataColumn("ResourceTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnResourceTitle)
            Me.columnFilename = New Global.System.Data.DataColumn("Filename", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFilename)
            Me.columnChecksum = New Global.System.Data.DataColumn("Checksum", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChecksum)
        End Sub

        Public Function NewResourcesRow() As ResourcesRow
            Return CType(Me.NewRow,ResourcesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New ResourcesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(ResourcesRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent ResourcesRowChanged(Me, New ResourcesRowChangeEvent(CType(e.Row,ResourcesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent ResourcesRowChanging(Me, New ResourcesRowChangeEvent(CType(e.Row,ResourcesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent ResourcesRowDeleted(Me, New ResourcesRowChangeEvent(CType(e.Row,ResourcesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent ResourcesRowDeleting(Me, New ResourcesRowChangeEvent(CType(e.Row,ResourcesRow), e.Action))
        End Sub

        Public Sub RemoveResourcesRow(ByVal row As ResourcesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class ResourcesRow
        Inherits Global.System.Data.DataRow

        Private tableResources As ResourcesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableResources = CType(Me.Table,ResourcesDataTable)
        End Sub

        Public Property ResourceTitle() As String
            Get
                If Me.IsResourceTitleNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableResources.ResourceTitleColumn),String)
                End If
            End Get
            Set
                Me(Me.tableResources.ResourceTitleColumn) = value
            End Set
        End Property

        Public Property Filename() As String
            Get
                If Me.IsFilenameNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableResources.FilenameColumn),String)
                End If
            End Get
            Set
                Me(Me.tableResources.FilenameColumn) = value
            End Set
        End Property

        Public Property Checksum() As String
            Get
                If Me.IsChecksumNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableResources.ChecksumColumn),String)
                End If
            End Get
            Set
                Me(Me.tableResources.ChecksumColumn) = value
            End Set
        End Property

        Public Function IsResourceTitleNull() As Boolean
            Return Me.IsNull(Me.tableResources.ResourceTitleColumn)
        End Function

        Public Sub SetResourceTitleNull()
            Me(Me.tableResources.ResourceTitleColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFilenameNull() As Boolean
            Return Me.IsNull(Me.tableResources.FilenameColumn)
        End Function

        Public Sub SetFilenameNull()
            Me(Me.tableResources.FilenameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsChecksumNull() As Boolean
            Return Me.IsNull(Me.tableResources.ChecksumColumn)
        End Function

        Public Sub SetChecksumNull()
            Me(Me.tableResources.ChecksumColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class ResourcesRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As ResourcesRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As ResourcesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As ResourcesRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class ImageFilesDataTable
        Inherits Global.System.Data.TypedTableBase(Of ImageFilesRow)

        Private columnTitle As Global.System.Data.DataColumn

        Private columnFileName As Global.System.Data.DataColumn

        Private columnChecksum As Global.System.Data.DataColumn

        Private columnRotate As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "ImageFiles"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property TitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTitle
            End Get
        End Property

        Public ReadOnly Property FileNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileName
            End Get
        End Property

        Public ReadOnly Property ChecksumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnChecksum
            End Get
        End Property

        Public ReadOnly Property RotateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnRotate
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As ImageFilesRow
            Get
                Return CType(Me.Rows(index),ImageFilesRow)
            End Get
        End Property

        Public Event ImageFilesRowChanging As ImageFilesRowChangeEventHandler

        Public Event ImageFilesRowChanged As ImageFilesRowChangeEventHandler

        Public Event ImageFilesRowDeleting As ImageFilesRowChangeEventHandler

        Public Event ImageFilesRowDeleted As ImageFilesRowChangeEventHandler

        Public Overloads Sub AddImageFilesRow(ByVal row As ImageFilesRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddImageFilesRow(ByVal Title As String, ByVal FileName As String, ByVal Checksum As String, ByVal Rotate As String) As ImageFilesRow
            Dim rowImageFilesRow As ImageFilesRow = CType(Me.NewRow,ImageFilesRow)
            Dim columnValuesArray() As Object = New Object() {Title, FileName, Checksum, Rotate}
            rowImageFilesRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowImageFilesRow)
            Return rowImageFilesRow
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As ImageFilesDataTable = CType(MyBase.Clone,ImageFilesDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New ImageFilesDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnTitle = MyBase.Columns("Title")
            Me.columnFileName = MyBase.Columns("FileName")
            Me.columnChecksum = MyBase.Columns("Checksum")
            Me.columnRotate = MyBase.Columns("Rotate")
        End Sub

        Private Sub InitClass()
            Me.columnTitle = New Global.System.Data.DataColumn("Title", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTitle)
            Me.columnFileName = New Global.System.Data.DataColumn("FileName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileName)
            Me.columnChecksum = New Global.System.Data.DataColumn("Checksum", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChecksum)
            Me.columnRotate = New Global.System.Data.DataColumn("Rotate", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnRotate)
        End Sub

        Public Function NewImageFilesRow() As ImageFilesRow
            Return CType(Me.NewRow,ImageFilesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New ImageFilesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(ImageFilesRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent ImageFilesRowChanged(Me, New ImageFilesRowChangeEvent(CType(e.Row,ImageFilesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent ImageFilesRowChanging(Me, New ImageFilesRowChangeEvent(CType(e.Row,ImageFilesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent ImageFilesRowDeleted(Me, New ImageFilesRowChangeEvent(CType(e.Row,ImageFilesRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent ImageFilesRowDeleting(Me, New ImageFilesRowChangeEvent(CType(e.Row,ImageFilesRow), e.Action))
        End Sub

        Public Sub RemoveImageFilesRow(ByVal row As ImageFilesRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class ImageFilesRow
        Inherits Global.System.Data.DataRow

        Private tableImageFiles As ImageFilesDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableImageFiles = CType(Me.Table,ImageFilesDataTable)
        End Sub

        Public Property Title() As String
            Get
                If Me.IsTitleNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableImageFiles.TitleColumn),String)
                End If
            End Get
            Set
                Me(Me.tableImageFiles.TitleColumn) = value
            End Set
        End Property

        Public Property FileName() As String
            Get
                If Me.IsFileNameNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableImageFiles.FileNameColumn),String)
                End If
            End Get
            Set
                Me(Me.tableImageFiles.FileNameColumn) = value
            End Set
        End Property

        Public Property Checksum() As String
            Get
                If Me.IsChecksumNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableImageFiles.ChecksumColumn),String)
                End If
            End Get
            Set
                Me(Me.tableImageFiles.ChecksumColumn) = value
            End Set
        End Property

        Public Property Rotate() As String
            Get
                If Me.IsRotateNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableImageFiles.RotateColumn),String)
                End If
            End Get
            Set
                Me(Me.tableImageFiles.RotateColumn) = value
            End Set
        End Property

        Public Function IsTitleNull() As Boolean
            Return Me.IsNull(Me.tableImageFiles.TitleColumn)
        End Function

        Public Sub SetTitleNull()
            Me(Me.tableImageFiles.TitleColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileNameNull() As Boolean
            Return Me.IsNull(Me.tableImageFiles.FileNameColumn)
        End Function

        Public Sub SetFileNameNull()
            Me(Me.tableImageFiles.FileNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsChecksumNull() As Boolean
            Return Me.IsNull(Me.tableImageFiles.ChecksumColumn)
        End Function

        Public Sub SetChecksumNull()
            Me(Me.tableImageFiles.ChecksumColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsRotateNull() As Boolean
            Return Me.IsNull(Me.tableImageFiles.RotateColumn)
        End Function

        Public Sub SetRotateNull()
            Me(Me.tableImageFiles.RotateColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class ImageFilesRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As ImageFilesRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As ImageFilesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As ImageFilesRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class TagsDataTable
        Inherits Global.System.Data.TypedTableBase(Of TagsRow)

        Private columnTitle As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "Tags"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property TitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTitle
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As TagsRow
            Get
                Return CType(Me.Rows(index),TagsRow)
            End Get
        End Property

        Public Event TagsRowChanging As TagsRowChangeEventHandler

        Public Event TagsRowChanged As TagsRowChangeEventHandler

        Public Event TagsRowDeleting As TagsRowChangeEventHandler

        Public Event TagsRowDeleted As TagsRowChangeEventHandler

        Public Overloads Sub AddTagsRow(ByVal row As TagsRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddTagsRow(ByVal Title As String) As TagsRow
            Dim rowTagsRow As TagsRow = CType(Me.NewRow,TagsRow)
            Dim columnValuesArray() As Object = New Object() {Title}
            rowTagsRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowTagsRow)
            Return rowTagsRow
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As TagsDataTable = CType(MyBase.Clone,TagsDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New TagsDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnTitle = MyBase.Columns("Title")
        End Sub

        Private Sub InitClass()
            Me.columnTitle = New Global.System.Data.DataColumn("Title", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTitle)
        End Sub

        Public Function NewTagsRow() As TagsRow
            Return CType(Me.NewRow,TagsRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New TagsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(TagsRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent TagsRowChanged(Me, New TagsRowChangeEvent(CType(e.Row,TagsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent TagsRowChanging(Me, New TagsRowChangeEvent(CType(e.Row,TagsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent TagsRowDeleted(Me, New TagsRowChangeEvent(CType(e.Row,TagsRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent TagsRowDeleting(Me, New TagsRowChangeEvent(CType(e.Row,TagsRow), e.Action))
        End Sub

        Public Sub RemoveTagsRow(ByVal row As TagsRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class TagsRow
        Inherits Global.System.Data.DataRow

        Private tableTags As TagsDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableTags = CType(Me.Table,TagsDataTable)
        End Sub

        Public Property Title() As String
            Get
                If Me.IsTitleNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableTags.TitleColumn),String)
                End If
            End Get
            Set
                Me(Me.tableTags.TitleColumn) = value
            End Set
        End Property

        Public Function IsTitleNull() As Boolean
            Return Me.IsNull(Me.tableTags.TitleColumn)
        End Function

        Public Sub SetTitleNull()
            Me(Me.tableTags.TitleColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class TagsRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As TagsRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As TagsRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As TagsRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class DriveDataTable
        Inherits Global.System.Data.TypedTableBase(Of DriveRow)

        Private columnPath As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "Drive"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property PathColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPath
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As DriveRow
            Get
                Return CType(Me.Rows(index),DriveRow)
            End Get
        End Property

        Public Event DriveRowChanging As DriveRowChangeEventHandler

        Public Event DriveRowChanged As DriveRowChangeEventHandler

        Public Event DriveRowDeleting As DriveRowChangeEventHandler

        Public Event DriveRowDeleted As DriveRowChangeEventHandler

        Public Overloads Sub AddDriveRow(ByVal row As DriveRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddDriveRow(ByVal Path As String) As DriveRow
            Dim rowDriveRow As DriveRow = CType(Me.NewRow,DriveRow)
            Dim columnValuesArray() As Object = New Object() {Path}
            rowDriveRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowDriveRow)
            Return rowDriveRow
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As DriveDataTable = CType(MyBase.Clone,DriveDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New DriveDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnPath = MyBase.Columns("Path")
        End Sub

        Private Sub InitClass()
            Me.columnPath = New Global.System.Data.DataColumn("Path", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPath)
        End Sub

        Public Function NewDriveRow() As DriveRow
            Return CType(Me.NewRow,DriveRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New DriveRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(DriveRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent DriveRowChanged(Me, New DriveRowChangeEvent(CType(e.Row,DriveRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent DriveRowChanging(Me, New DriveRowChangeEvent(CType(e.Row,DriveRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent DriveRowDeleted(Me, New DriveRowChangeEvent(CType(e.Row,DriveRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent DriveRowDeleting(Me, New DriveRowChangeEvent(CType(e.Row,DriveRow), e.Action))
        End Sub

        Public Sub RemoveDriveRow(ByVal row As DriveRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class DriveRow
        Inherits Global.System.Data.DataRow

        Private tableDrive As DriveDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableDrive = CType(Me.Table,DriveDataTable)
        End Sub

        Public Property Path() As String
            Get
                If Me.IsPathNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableDrive.PathColumn),String)
                End If
            End Get
            Set
                Me(Me.tableDrive.PathColumn) = value
            End Set
        End Property

        Public Function IsPathNull() As Boolean
            Return Me.IsNull(Me.tableDrive.PathColumn)
        End Function

        Public Sub SetPathNull()
            Me(Me.tableDrive.PathColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class DriveRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As DriveRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As DriveRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As DriveRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class HomeCacheDataTable
        Inherits Global.System.Data.TypedTableBase(Of HomeCacheRow)

        Private columnFileType As Global.System.Data.DataColumn

        Private columnFileName As Global.System.Data.DataColumn

        Private columnCacheFileName As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "HomeCache"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property FileTypeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileType
            End Get
        End Property

        Public ReadOnly Property FileNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileName
            End Get
        End Property

        Public ReadOnly Property CacheFileNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCacheFileName
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As HomeCacheRow
            Get
                Return CType(Me.Rows(index),HomeCacheRow)
            End Get
        End Property

        Public Event HomeCacheRowChanging As HomeCacheRowChangeEventHandler

        Public Event HomeCacheRowChanged As HomeCacheRowChangeEventHandler

        Public Event HomeCacheRowDeleting As HomeCacheRowChangeEventHandler

        Public Event HomeCacheRowDeleted As HomeCacheRowChangeEventHandler

        Public Overloads Sub AddHomeCacheRow(ByVal row As HomeCacheRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddHomeCacheRow(ByVal FileType As String, ByVal FileName As String, ByVal CacheFileName As String) As HomeCacheRow
            Dim rowHomeCacheRow As HomeCacheRow = CType(Me.NewRow,HomeCacheRow)
            Dim columnValuesArray() As Object = New Object() {FileType, FileName, CacheFileName}
            rowHomeCacheRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowHomeCacheRow)
            Return rowHomeCacheRow
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As HomeCacheDataTable = CType(MyBase.Clone,HomeCacheDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New HomeCacheDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnFileType = MyBase.Columns("FileType")
            Me.columnFileName = MyBase.Columns("FileName")
            Me.columnCacheFileName = MyBase.Columns("CacheFileName")
        End Sub

        Private Sub InitClass()
            Me.columnFileType = New Global.System.Data.DataColumn("FileType", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileType)
            Me.columnFileName = New Global.System.Data.DataColumn("FileName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileName)
            Me.columnCacheFileName = New Global.System.Data.DataColumn("CacheFileName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCacheFileName)
        End Sub

        Public Function NewHomeCacheRow() As HomeCacheRow
            Return CType(Me.NewRow,HomeCacheRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New HomeCacheRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(HomeCacheRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent HomeCacheRowChanged(Me, New HomeCacheRowChangeEvent(CType(e.Row,HomeCacheRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent HomeCacheRowChanging(Me, New HomeCacheRowChangeEvent(CType(e.Row,HomeCacheRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent HomeCacheRowDeleted(Me, New HomeCacheRowChangeEvent(CType(e.Row,HomeCacheRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent HomeCacheRowDeleting(Me, New HomeCacheRowChangeEvent(CType(e.Row,HomeCacheRow), e.Action))
        End Sub

        Public Sub RemoveHomeCacheRow(ByVal row As HomeCacheRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class HomeCacheRow
        Inherits Global.System.Data.DataRow

        Private tableHomeCache As HomeCacheDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableHomeCache = CType(Me.Table,HomeCacheDataTable)
        End Sub

        Public Property FileType() As String
            Get
                If Me.IsFileTypeNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableHomeCache.FileTypeColumn),String)
                End If
            End Get
            Set
                Me(Me.tableHomeCache.FileTypeColumn) = value
            End Set
        End Property

        Public Property FileName() As String
            Get
                If Me.IsFileNameNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableHomeCache.FileNameColumn),String)
                End If
            End Get
            Set
                Me(Me.tableHomeCache.FileNameColumn) = value
            End Set
        End Property

        Public Property CacheFileName() As String
            Get
                If Me.IsCacheFileNameNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableHomeCache.CacheFileNameColumn),String)
                End If
            End Get
            Set
                Me(Me.tableHomeCache.CacheFileNameColumn) = value
            End Set
        End Property

        Public Function IsFileTypeNull() As Boolean
            Return Me.IsNull(Me.tableHomeCache.FileTypeColumn)
        End Function

        Public Sub SetFileTypeNull()
            Me(Me.tableHomeCache.FileTypeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFileNameNull() As Boolean
            Return Me.IsNull(Me.tableHomeCache.FileNameColumn)
        End Function

        Public Sub SetFileNameNull()
            Me(Me.tableHomeCache.FileNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCacheFileNameNull() As Boolean
            Return Me.IsNull(Me.tableHomeCache.CacheFileNameColumn)
        End Function

        Public Sub SetCacheFileNameNull()
            Me(Me.tableHomeCache.CacheFileNameColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class HomeCacheRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As HomeCacheRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As HomeCacheRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As HomeCacheRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>  _
    Partial Public Class LocalCacheDataTable
        Inherits Global.System.Data.TypedTableBase(Of LocalCacheRow)

        Private columnResolution As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "LocalCache"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property ResolutionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnResolution
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As LocalCacheRow
            Get
                Return CType(Me.Rows(index),LocalCacheRow)
            End Get
        End Property

        Public Event LocalCacheRowChanging As LocalCacheRowChangeEventHandler

        Public Event LocalCacheRowChanged As LocalCacheRowChangeEventHandler

        Public Event LocalCacheRowDeleting As LocalCacheRowChangeEventHandler

        Public Event LocalCacheRowDeleted As LocalCacheRowChangeEventHandler

        Public Overloads Sub AddLocalCacheRow(ByVal row As LocalCacheRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddLocalCacheRow(ByVal Resolution As String) As LocalCacheRow
            Dim rowLocalCacheRow As LocalCacheRow = CType(Me.NewRow,LocalCacheRow)
            Dim columnValuesArray() As Object = New Object() {Resolution}
            rowLocalCacheRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowLocalCacheRow)
            Return rowLocalCacheRow
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As LocalCacheDataTable = CType(MyBase.Clone,LocalCacheDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New LocalCacheDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnResolution = MyBase.Columns("Resolution")
        End Sub

        Private Sub InitClass()
            Me.columnResolution = New Global.System.Data.DataColumn("Resolution", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnResolution)
        End Sub

        Public Function NewLocalCacheRow() As LocalCacheRow
            Return CType(Me.NewRow,LocalCacheRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New LocalCacheRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(LocalCacheRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent LocalCacheRowChanged(Me, New LocalCacheRowChangeEvent(CType(e.Row,LocalCacheRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent LocalCacheRowChanging(Me, New LocalCacheRowChangeEvent(CType(e.Row,LocalCacheRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent LocalCacheRowDeleted(Me, New LocalCacheRowChangeEvent(CType(e.Row,LocalCacheRow), e.Action))
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent LocalCacheRowDeleting(Me, New LocalCacheRowChangeEvent(CType(e.Row,LocalCacheRow), e.Action))
        End Sub

        Public Sub RemoveLocalCacheRow(ByVal row As LocalCacheRow)
            Me.Rows.Remove(row)
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class LocalCacheRow
        Inherits Global.System.Data.DataRow

        Private tableLocalCache As LocalCacheDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableLocalCache = CType(Me.Table,LocalCacheDataTable)
        End Sub

        Public Property Resolution() As String
            Get
                If Me.IsResolutionNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableLocalCache.ResolutionColumn),String)
                End If
            End Get
            Set
                Me(Me.tableLocalCache.ResolutionColumn) = value
            End Set
        End Property

        Public Function IsResolutionNull() As Boolean
            Return Me.IsNull(Me.tableLocalCache.ResolutionColumn)
        End Function

        Public Sub SetResolutionNull()
            Me(Me.tableLocalCache.ResolutionColumn) = Global.System.Convert.DBNull
        End Sub

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class LocalCacheRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As LocalCacheRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As LocalCacheRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As LocalCacheRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

End Class

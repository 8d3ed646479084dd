' Represents one content record that can live either in a library, as a database row plus files
' under a binary folder, or in a single package file, and moves it between the two.
' ReadLibraryRecord fills the record from the database through a CvdbReader, ReadClk fills it from
' a package through ClkReader and can extract its content to temp files with ClkWriter, WriteClk
' builds a package through ClkWriter, and SaveToLibrary and RemoveFromLibrary add or remove the
' database row together with its files. ClkFileInfo decides which mode the instance is in: while
' it is Nothing, attached file paths point into the binary folder, where chapter and image files
' are stored encrypted. Before saving, GetMissingInfo fills missing sizes, checksums and
' durations, and MetaValue hashes a seed built from the record and its chapters and resources. One
' temp file controller is shared by reading, writing and checksum work, and it is released in
' Dispose.
Imports System.IO
Imports System.Runtime.InteropServices

Imports FenviNor.Log
Imports ElvaRia.Base.VB.VBUtility
Imports System.Xml.Linq
Imports ElvaRia.IO

Partial Public Class ClkPackage
	Inherits CvdbRecord
	Implements IDisposable

#Region "Class_Enum"
	''' <summary>
	''' Numeric codes for package kinds and library nodes. Most members below are aliases that share
	''' one of these values, so a test such as Package_Type = ObjectType.Video also matches Chapter,
	''' Presentation, Record, VideoFile and every other name equal to 1. Because values repeat,
	''' turning a value back into a name with ToString or Enum.GetName may give any of its aliases.
	''' </summary>
	Public Enum ObjectType
		Video = 1
		Audio = 3
		ImageCollection = 4
		LearningObject = 5
		PodcastEpisodes = 6
		Undefined = 0
		' Other names callers use for the same types.
		Unknown = Undefined
		Chapter = Video
		Image = ImageCollection
		Podcast = PodcastEpisodes
		dtVideos = Video
		dtAudios = Audio
		dtImageCollections = ImageCollection
		dtLearningObjects = LearningObject
		dtPodcasts = PodcastEpisodes
		TYPE_AUDIO = Audio
		TYPE_LEARNING_OBJECT_IMAGE = ImageCollection
		TYPE_LEARNING_OBJECT = LearningObject
		Flash = LearningObject
		Resource = ImageCollection
		Presentation = Video
		videos = Video
		audios = Audio
		Library = Undefined
		' A course (flex icon course) keeps its chapters' titles in "Title" and their parent in VideoID.
		Course = 2
		TYPE_FLEX_ICON_COURSE = Course
		WbtExe = Course
		Record = Video
		VideoFile = Video
		VideoPresentation = Video
		AudioPresentation = Audio
		AudioObject = Audio
		Images = ImageCollection
		Image_Package = ImageCollection
		''' <summary>
		''' PowerPointSlides (7) and RelatedDocument (8) have no alias, so MoveFilesToLibrary treats
		''' them like any type other than ImageCollection and Video: no image move and no cache
		''' move.
		''' </summary>
		PowerPointSlides = 7
		RelatedDocument = 8
		' Library tree nodes that are no records; their names make the nodes' keys.
		Category = 100
		Content = 101
		Series = 102
		CLK_PRESENTATION = Series
	End Enum

	''' <summary>
	''' HomeStatus values of a record, on the flags of CvDbConstants.HomeStatus.
	''' </summary>
	<Flags()>
	Public Enum HomeStatuses As Integer
		''' <summary>
		''' Values come from CvDbConstants.HomeStatus, so these flags can be combined with and
		''' tested against a record's HomeStatus directly; CacheOnly is the Shared flag under
		''' another name.
		''' </summary>
		Synchronized = CvDbConstants.HomeStatus.Synchronized
		CacheCreated = CvDbConstants.HomeStatus.Cached
		CacheOnly = CvDbConstants.HomeStatus.[Shared]
		RemovedLibraryBinaryChapters = 4096
	End Enum

	''' <summary>
	''' HomeStatus of a copied record: Imported when the source was synchronized, else Private.
	''' </summary>
	Public Enum HomeStatusValue As Integer
		Imported = HomeStatuses.Synchronized
		[Private] = HomeStatuses.CacheOnly
	End Enum

	''' <summary>
	''' Other names callers use for the flags of AttachedFile.FileStatusCodes.
	''' </summary>
	<Flags()>
	Public Enum FileStates As Integer
		''' <summary>
		''' Same value as AttachedFile.FileStatusCodes.Source (1), so either name can be used to
		''' test a file status.
		''' </summary>
		Source = AttachedFile.FileStatusCodes.Source
	End Enum

	<Flags()>
	Public Enum ChapterFileStatuses As Integer
		Removed = AttachedFile.FileStatusCodes.Removed
	End Enum

	''' <summary>
	''' A chapter file that is pending for deletion or has been deleted.
	''' </summary>
	<Flags()>
	Public Enum FileStatus As Integer
		''' <summary>
		''' ChapterFileStatuses.Removed, FileStatus.Deleting and AttachedFile.eFileStatus.Deleted
		''' all equal FileStatusCodes.Removed (2), so a status set through any one of them tests
		''' true against the others.
		''' </summary>
		Deleting = AttachedFile.FileStatusCodes.Removed
	End Enum

	''' <summary>
	''' HomeStatus flag of a record whose local cache is ready.
	''' </summary>
	<Flags()>
	Public Enum Status As Integer
		HasReadyCache = CvDbConstants.HomeStatus.Cached
	End Enum

	''' <summary>
	''' The record part of this package.
	''' </summary>
	Public ReadOnly Property CvdbRecord As CvdbRecord
		Get
			' Returns this same instance typed as its base class, for callers that want the plain
			' record view.
			Return Me
		End Get
	End Property

	''' <summary>
	''' Nested type whose only member exposes the CompressError HomeStatus flag as
	''' ClkPackage.Record.HomeStatusCode.
	''' </summary>
	Public Class Record
		<Flags()>
		Public Enum HomeStatusCode As Integer
			CompressError = CvDbConstants.HomeStatus.CompressError
		End Enum
	End Class
#End Region

#Region "Class Constant"
	''' <summary>
	''' RemoveFilesFromLibrary builds each chapter's subtitle path from the chapter ID plus this
	''' extension, so chapter 12 maps to Subtitles\12.srt under the binary folder.
	''' </summary>
	Public Const SUBTITLE_EXTENSION As String = ".srt"
#End Region

#Region "Event definition"
	''' <summary>
	''' Raised only through OnProgressChanged; during ReadClk extraction, the ClkWriter's progress
	''' events are relayed here by extractorProgressChanged.
	''' </summary>
	Public Event ProgressChanged As ElvaRiaPackageImportProgressChangedHandler
	''' <summary>
	''' Raised by SaveToLibrary once the record has been added and its files moved, with Progress
	''' set to 1.
	''' </summary>
	Public Event ImportCompleted As ElvaRiaPackageImportCompletedHandler
	''' <summary>
	''' Raised by SaveToLibrary when any step fails, just before the exception is rethrown to the
	''' caller.
	''' </summary>
	Public Event ImportError As ElvaRiaPackageImportErrorHandler
#End Region

#Region "Class variable declarations"
	''' <summary>
	''' Extension for packages named by the parameterless WriteClk; the constructor sets it to
	''' ".clk".
	''' </summary>
	Private strFileExtension As String			' PKG File extension
	Private strReleaseCountry As String			' The content country
	''' <summary>
	''' Created in the constructor with Record pointing back at this package, so CopyTo on the cover
	''' image can reach ClkFileInfo and PackageDataEncrypted.
	''' </summary>
	Private hdlClkCoverImage As ClkPackage.AttachedFile			' Video Cover image url
	Private hdlSeries As CvSeries
	Private lstTags As List(Of CvTag)
	Private lstClkChapters As List(Of Chapter)			' A list of video chapter
	Private lstImages As List(Of Image)				' Include a list of image
	Private lstAudio As List(Of Audio)					' a list of audio files
	Private lstLearningObject As List(Of LearningObject)				' a list of learning object
	Private lstClkResources As List(Of Resource)		' a lis of resource

	''' <summary>
	''' Set through DatabasePath. ReadLibraryRecord, GetMetaSeed and RemoveFromLibrary open their
	''' CvdbReader or CvdbWriter on its FullName, so DatabasePath must be set before those calls.
	''' </summary>
	Private hdlDbFileInfo As FileInfo					' file path info of library database
	''' <summary>
	''' Set through BinaryPath with exactly one trailing separator, so folder names such as "Files\"
	''' can be appended by plain concatenation.
	''' </summary>
	Private hdlBiDirInfo As DirectoryInfo				' folder path info of binary data
	Private localCacheDirInfo As DirectoryInfo
	''' <summary>
	''' Target of the most recent WriteClk; once set, the parameterless WriteClk reuses it instead
	''' of deriving a name from Title.
	''' </summary>
	Private hdlExportPathInfo As FileInfo				' Export path info

	''' <summary>
	''' One temp file controller shared by ReadClk extraction, WriteClk and GetMissingChapterInfo.
	''' Whichever of these needs it first creates it, and Dispose releases it; ReadClk with a
	''' directory argument disposes it and replaces it with one rooted in that directory.
	''' </summary>
	Private hdlCtrlTmpFile As CvTempFileController		' Temp file controller
	''' <summary>
	''' When False, GetMissingChapterInfo leaves chapter durations unset and extraction is told not
	''' to calculate them; changed through the SaveToLibrary overload that takes this flag.
	''' </summary>
	Private blAllowDurationCalculation As Boolean = True
	Private _contentCacheRequired As Boolean = True

	''' <summary>
	''' Starts False, but the constructor sets it to True, so ReadClk accepts any extension unless
	''' IgnoreExtension is set back to False.
	''' </summary>
	Private m_bIgnoreExtension As Boolean = False

	''' <summary>
	''' Read by AttachedFile.CopyTo to choose the encrypted package reader instead of the plain
	''' reader when it extracts an item from the package file.
	''' </summary>
	Private _PackageDataEncrypted As Boolean

	Property PackageDataEncrypted() As Boolean
		Get
			Return _PackageDataEncrypted
		End Get
		Set(Value As Boolean)
			_PackageDataEncrypted = Value
		End Set
	End Property

#End Region

	''' <summary>
	''' Filled lazily by GetMetaSeed from the database when CategoryID is positive and no category
	''' has been loaded yet.
	''' </summary>
	Private _Category As CvCategory
	Public Property Category() As CvCategory
		Get
			Return Me._Category
		End Get
		Set(ByVal value As CvCategory)
			Me._Category = value
		End Set
	End Property

	Private _PodcastEpisodes As List(Of PodcastEpisode)
	Public Property PodcastEpisodes() As List(Of ClkPackage.PodcastEpisode)
		Get
			Return Me._PodcastEpisodes
		End Get
		Set(value As List(Of ClkPackage.PodcastEpisode))
			Me._PodcastEpisodes = value
		End Set
	End Property

#Region "Class reading method"
	''' <summary>
	''' Read the record info from ElvaRia Library
	''' </summary>
	''' <param name="recordId">Record Id</param>
	''' <remarks></remarks>
	Public Sub ReadLibraryRecord(recordId As Integer)

		' If either path is missing, both are taken from the service, so the pair always comes
		' from the same library server.
		If String.IsNullOrEmpty(Me.DatabasePath) OrElse String.IsNullOrEmpty(Me.BinaryPath) Then

			Using ElvaRiaWcfService As New CvNetEx
				Me.DatabasePath = ElvaRiaWcfService.GetLibraryServerDatabasePath
				Me.BinaryPath = ElvaRiaWcfService.GetLibraryServerDataPath
			End Using
		End If

		ReadLibraryRecord(recordId, Me.DatabasePath, Me.BinaryPath)
	End Sub

	''' <summary>
	''' Read the record info from ElvaRia Library
	''' </summary>
	''' <param name="recordId">Record Id</param>
	''' <param name="databaseFilePath">ElvaRia Library database file path</param>
	''' <remarks></remarks>
	Public Sub ReadLibraryRecord(recordId As Integer, ByVal databaseFilePath As String)
		' Only the binary path is fetched from the service; the given database path is passed
		' through unchanged.
		If String.IsNullOrEmpty(Me.BinaryPath) Then

			Using ElvaRiaWcfService As New CvNetEx
				Me.BinaryPath = ElvaRiaWcfService.GetLibraryServerDataPath
			End Using
		End If

		ReadLibraryRecord(recordId, databaseFilePath, Me.BinaryPath)
	End Sub

	''' <summary>
	''' Read the the record info form ElvaRia Library
	''' </summary>
	''' <param name="recordId">record id</param>
	''' <param name="databaseFilePath">ElvaRia Library database file path</param>
	''' <param name="binaryDataDirPath">ElvaRia Library binary file folder path</param>
	''' <remarks></remarks>
	Public Sub ReadLibraryRecord(recordId As Integer, ByVal databaseFilePath As String, ByVal binaryDataDirPath As String)

		' This overload passes False, so it never computes missing chapter or resource info.
		ReadLibraryRecord(False, recordId, databaseFilePath, binaryDataDirPath)

	End Sub

	Public Sub ReadLibraryRecord(recordId As Integer, datasource As ICvdbReader)

		' The paths are set before LoadRecordInfo fills the record. The BinaryPath setter throws
		' on Nothing, so datasource must supply a binary path; for a library record, the setter
		' also re-points any attached files already present.
		Me.BinaryPath = datasource.BinaryDirPath
		Me.LocalCacheDirPath = datasource.LocalCacheDirPath
		datasource.LoadRecordInfo(recordId, Me)

	End Sub

	''' <summary>
	''' Read the the record info form ElvaRia Library
	''' </summary>
	''' <param name="getMissingInfo"></param>
	''' <param name="recordId">record id</param>
	''' <param name="databaseFilePath">ElvaRia Library database file path</param>
	''' <param name="binaryDataDirPath">ElvaRia Library binary file folder path</param>
	''' <remarks></remarks>
	Public Sub ReadLibraryRecord(getMissingInfo As Boolean, recordId As Integer, ByVal databaseFilePath As String, ByVal binaryDataDirPath As String)

		' An existing LocalCacheDirPath wins; otherwise the service is asked. A service failure is
		' only logged, and an empty result falls back to the binary folder below.
		Dim cacheDirPath As String = Nothing
		Try
			If Me.localCacheDirInfo Is Nothing Then

				Using ElvaRiaWcfService As New CvNetEx
					cacheDirPath = ElvaRiaWcfService.GetLibraryServerLocalCachePath
				End Using
			Else
				cacheDirPath = Me.localCacheDirInfo.FullName
			End If
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{05E4ED83-B1ED-4D25-A3F6-659E81EE55BF}")
		End Try

		If String.IsNullOrEmpty(cacheDirPath) Then
			cacheDirPath = binaryDataDirPath
		End If

		ReadLibraryRecord(getMissingInfo, recordId, databaseFilePath, binaryDataDirPath, cacheDirPath)
	End Sub

	Public Sub ReadLibraryRecord(getMissingInfo As Boolean, recordId As Integer, databaseFilePath As String, binaryDataDirPath As String, localCacheDirPath As String)
		' Checked first, so none of this instance's paths change when the database file is
		' missing.
		If Not File.Exists(databaseFilePath) Then
			Throw New FileNotFoundException("Cannot find database file. Path: " & databaseFilePath)
		End If

		' Must come before the CvdbReader below, which opens the file through hdlDbFileInfo set by
		' this setter.
		Me.DatabasePath = databaseFilePath
		Me.BinaryPath = binaryDataDirPath

		If String.IsNullOrEmpty(localCacheDirPath) Then
			Me.LocalCacheDirPath = binaryDataDirPath
		Else
			Me.LocalCacheDirPath = localCacheDirPath
		End If

		' The reader gets the same binary and cache paths, so the record it loads resolves file
		' locations against them.
		Using libraryReader As New CvdbReader(Me.hdlDbFileInfo.FullName)
			libraryReader.BinaryDirPath = Me.BinaryPath
			libraryReader.LocalCacheDirPath = Me.LocalCacheDirPath
			ReadLibraryRecord(recordId, libraryReader)
		End Using

		'Here we calculate the checksum
		If (getMissingInfo) Then
			' Runs after the reader is closed. It may copy and decrypt each chapter into a temp
			' file and hash it, which can be slow for large records.
			Me.GetMissingInfo()
		End If
	End Sub

	''' <summary>
	''' Obsolete with the error flag set to True, so any code that calls ReadVideo fails to compile.
	''' </summary>
	<Obsolete("Use ReadLibraryRecord instead.", True)> _
	Public Sub ReadVideo(recordId As Integer, ByVal databaseFilePath As String)
		ReadLibraryRecord(recordId, databaseFilePath)
	End Sub


#End Region

	''' <summary>
	''' Builds the string that MetaValue hashes by joining, with no separators, the category seed,
	''' the record fields, the series name, tag names, and each chapter's and resource's own seed,
	''' in this fixed order. Changing the order or adding a field changes every MetaValue. For
	''' example, ID 42 followed by IntendedAudienceValue 3 appends "423".
	''' </summary>
	Private Function GetMetaSeed() As String
		Dim metaValueSeed As String = String.Empty

		Try
			'CategoryID
			If Me.CategoryID > 0 AndAlso Me.Category Is Nothing Then
				' The loaded category is kept on the record, so later calls skip this database
				' read.
				Using cls As New CvdbReader(Me.hdlDbFileInfo.FullName)
					Me.Category = cls.GetCategoryInfo(Me.CategoryID, True)
				End Using
			End If
			If Me.Category IsNot Nothing Then
				metaValueSeed += Me.Category.GetMetaValueSeed()
			End If
			'ID
			metaValueSeed &= Me.ID
			'IntendedAudienceValue
			metaValueSeed &= Me.IntendedAudienceValue
			'AudienceRatingID
			metaValueSeed &= Me.AudienceRatingID
			'GradeLevel
			metaValueSeed += Me.GradeLevel
			'Description
			metaValueSeed += Me.Description
			'Distributor
			metaValueSeed += Me.Distributor
			'Duration
			metaValueSeed += Me.Duration
			'Identifier
			metaValueSeed += Me.Identifier
			'Producer
			metaValueSeed += Me.Producer
			'Year
			metaValueSeed += Me.Year
			'Publisher
			metaValueSeed += Me.Publisher
			'Source
			metaValueSeed += Me.Source
			'SourceUrl
			metaValueSeed += Me.SourceUrl
			'Title
			metaValueSeed += Me.Title

			'Series
			If Me.Series IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.Series.Name) Then
				metaValueSeed += Me.Series.Name
			End If

			'Tags
			If Me.Tags IsNot Nothing AndAlso Me.Tags.Count > 0 Then

				' Nothing entries and tags with no name add nothing to the seed.
				For Each tag As CvTag In Me.Tags
					If tag IsNot Nothing AndAlso Not String.IsNullOrEmpty(tag.Name) Then
						metaValueSeed += tag.Name
					End If
				Next
			End If

			'Chapters
			For Each currentChapter As ClkPackage.Chapter In Me.lstClkChapters
				' Each chapter adds its ID, Number, Size, Title, Extension and Checksum, so
				' filling in a missing checksum or size changes the MetaValue.
				metaValueSeed += currentChapter.GetMetaSeed()
			Next

			'Resources
			For Each currentResource As ClkPackage.Resource In Me.lstClkResources
				metaValueSeed += currentResource.GetMetaSeed()
			Next

		Catch ex As Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			' The log names the record ID for library records and the package path for packages;
			' the exception is always rethrown.
			If Me.ClkFileInfo Is Nothing Then
				LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while getting record's meta seed. ID: {0}", Me.ID), "{BCE9852D-4399-4c29-8BD4-2655A1BBB5FF}")
			Else
				LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while getting record's meta seed. Clk Path: {0}", Me.ClkFileInfo.FullName), "{66D44B12-0857-40c4-B097-3B8C26AB496F}")
			End If
			Throw
		End Try

		Return metaValueSeed
	End Function

	Private Function GetMetaValue() As String
		Try
			Using calculator As New CvCalculator
				Dim metaValueSeed As String = Me.GetMetaSeed()
				' The seed is hashed as a string with MD5. MetaValue recomputes this on every
				' read, including any database read that GetMetaSeed needs.
				Return calculator.Md5CalcStr(metaValueSeed)
			End Using

		Catch ex As Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			If Me.ClkFileInfo Is Nothing Then
				LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while getting record's MetaValue. ID: {0}", Me.ID), "{2C9040C8-0531-47c1-AEFD-4E134D6B6B41}")
			Else
				LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while getting record's MetaValue. Clk Path: {0}", Me.ClkFileInfo.FullName), "{0524C5D6-4D76-455a-BF5D-12A821CC71D0}")
			End If
			Throw
		End Try

	End Function

	''' <summary>
	''' Create Clk package from the ElvaRia Library
	''' </summary>
	''' <param name="clkFilePath">Export package file path</param>
	''' <param name="recordId">Recrod Id from ElvaRia Library</param>
	''' <param name="databaseFilePath">ElvaRia Library database file path</param>
	''' <param name="binaryDirPath">ElvaRia Library binary file folder path</param>
	Public Function CreateClk(clkFilePath As String, recordId As Integer, ByVal databaseFilePath As String, ByVal binaryDirPath As String) As Boolean
		' Reads without GetMissingInfo, then writes. The result is always True, and failures reach
		' the caller as exceptions.
		ReadLibraryRecord(False, recordId, databaseFilePath, binaryDirPath)
		WriteClk(clkFilePath)

		Return True
	End Function

	''' <summary>
	''' Public function used for reading clk info and decompressing files to specified location
	''' </summary>
	''' <param name="clkFilePath">Clk file path</param>
	''' <param name="extractContent">Indicates whether the content should be extracted or not</param>
	Public Sub ReadClk(clkFilePath As String, extractContent As Boolean)

		' The controller is only needed when content is extracted; without extraction, only the
		' package details are read and no temp files are made.
		If extractContent AndAlso Me.hdlCtrlTmpFile Is Nothing Then
			'initialize an temp file controller
			Me.hdlCtrlTmpFile = New CvTempFileController()
		End If
		Me.ReadClk(clkFilePath, extractContent, Me.hdlCtrlTmpFile)

	End Sub

	Public Sub ReadClk(clkFilePath As String, ByVal tempDataDirPath As String)

		' Any earlier controller is disposed and replaced, so temp files from here on go under the
		' given directory.
		If hdlCtrlTmpFile IsNot Nothing Then
			hdlCtrlTmpFile.Dispose()
		End If

		' For example, "C:\Data" becomes "C:\Data\", and the controller's folder becomes
		' "C:\Data\Temp\".
		tempDataDirPath = FormatDirectoryPath(tempDataDirPath)
		hdlCtrlTmpFile = New CvTempFileController(tempDataDirPath & "Temp\", Nothing)

		Me.ReadClk(clkFilePath, True, hdlCtrlTmpFile)
	End Sub

	''' <summary>
	''' Public function used to generate clk package for sharing
	''' </summary>
	''' <remarks></remarks>
	Public Sub WriteClk()
		' A default path is chosen only once; later calls reuse hdlExportPathInfo.
		If hdlExportPathInfo Is Nothing Then
			Dim clkFilePath As String

			If String.IsNullOrEmpty(Title) Then
				Do
					' With no title, the current tick count names the file; for example, 12345
					' gives "12345.clk" in the current directory. The loop repeats until the name
					' is unused.
					Dim fileName As Long = Date.Now.Ticks
					clkFilePath = Environment.CurrentDirectory & Path.DirectorySeparatorChar & fileName & strFileExtension
				Loop While File.Exists(clkFilePath)

				hdlExportPathInfo = New FileInfo(clkFilePath)
			Else
				' With a title, an existing file of that name is not avoided.
				' FilterIllegalCharacters turns "Part 1/2, Intro" into "Part 1 2 Intro", giving
				' "Part 1 2 Intro.clk" in the current directory.
				clkFilePath = Environment.CurrentDirectory & Path.DirectorySeparatorChar & FilterIllegalCharacters(Title) & strFileExtension
				hdlExportPathInfo = New FileInfo(clkFilePath)
			End If
		End If

		WriteClk(hdlExportPathInfo.FullName)
	End Sub

	''' <summary>
	''' Public function used to generate clk package for sharing
	''' </summary>
	''' <param name="destFilePath">Clk file destination path</param>
	''' <remarks></remarks>
	Public Sub WriteClk(ByVal destFilePath As String)
		' Cached files are included by default.
		WriteClk(destFilePath, True)
	End Sub

	Public Sub WriteClk(ByVal destFilePath As String, includingCachedFiles As Boolean)

		Dim clkFileDir As String = String.Empty
		Try

			' The destination replaces any earlier export path, so a later parameterless WriteClk
			' writes here again.
			hdlExportPathInfo = New FileInfo(destFilePath)
		Catch ex As Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while getting the export path info. File: {0}", destFilePath), "{1EC3A2DD-0080-4c7f-AB4D-91D30FC49A64}")
			Throw
		End Try

		Try
			' The folder is created before building, so ClkWriter can create the package file in
			' it.
			clkFileDir = Path.GetDirectoryName(hdlExportPathInfo.FullName)
			If Not Directory.Exists(clkFileDir) Then
				Directory.CreateDirectory(clkFileDir)
			End If
		Catch ex As Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while creating export folder. File: {0}", hdlExportPathInfo.FullName), "{A2A0FC67-85E4-41ec-A9A3-4EC82B50C147}")
			Throw
		End Try


		' These checks apply only to library records, whose content comes from the binary folder;
		' a record read from a package already has its content in that file.
		If Me.ClkFileInfo Is Nothing Then
			' Licensed records are refused before any file is written.
			If Me.LicensedByElvaRia Then
				Throw New IO.FileLoadException("Cannot export the video. Licence required.")
			End If

			If Me.hdlBiDirInfo Is Nothing Then
				Throw New DirectoryNotFoundException("Binary data directory was missing, while trying to export video.")
			End If

			If Not Me.hdlBiDirInfo.Exists Then
				Throw New DirectoryNotFoundException("Can't find the binary data directory, while trying to export video.")
			End If
		End If


		Try
			Using packageWriter As New ClkWriter(Me)
				' The writer is given this package's shared temp controller, so the temp files it
				' makes belong to the same controller that Dispose releases.
				If hdlCtrlTmpFile Is Nothing Then
					hdlCtrlTmpFile = New CvTempFileController
				End If

				packageWriter.IncludingCachedFiles = includingCachedFiles
				packageWriter.DesignatedTempFileController = hdlCtrlTmpFile

				packageWriter.BuildPackage(hdlExportPathInfo.FullName)
			End Using

		Catch ex As Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while building package. File: {0}", destFilePath), "{66EADC76-C302-4053-A988-F1CBF8F24F5E}")
			Throw
		End Try
	End Sub

	Public Sub SaveToLibrary(categoryID As Integer, ByVal clkFilePath As String, ByVal databaseFilePath As String, ByVal binaryDirPath As String, localCacheDataPath As String)

		Try
			'Read the detail information from the clk file
			If clkFilePath IsNot Nothing AndAlso Me.ClkFileInfo Is Nothing Then
				ReadClk(clkFilePath, binaryDirPath)
			End If

			' Fills missing sizes, checksums and durations before the record is written, so the
			' database receives complete values.
			GetMissingInfo()

			' Stored on the record before AddRecordToLibrary, so the new database row gets this
			' category.
			Me.CategoryID = categoryID
			'Add info. to ElvaRia Library
			Using ElvaRiaDatabase As New CvdbWriter(databaseFilePath)
				ElvaRiaDatabase.AddRecordToLibrary(categoryID, Me)
			End Using

			' Runs after the record is added; the moved files are named by each item's ID.
			MoveFilesToLibrary(databaseFilePath, binaryDirPath, localCacheDataPath)

			' Completion is signalled only after every step above has returned.
			FireSaveToLibraryCompletedEvent()

		Catch ex As Exception
			' Each failure is logged, reported through ImportError with the package path and an
			' empty custom message, and then rethrown.
			LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while saving clk package to library. Source: {0}", clkFilePath), "{7B996CBF-8CB8-4f6b-AC7C-FCE4C5A1C877}")
			Dim errorArgs As ElvaRiaPackageImportErrorEventArgs = New ElvaRiaPackageImportErrorEventArgs()
			errorArgs.Exception = ex
			errorArgs.Filename = clkFilePath
			errorArgs.CustomMessage = String.Empty

			FireImportErrorEvent(errorArgs)

			Throw
		End Try
	End Sub

	''' <summary>
	''' Add clk package to ElvaRia Library
	''' </summary>
	''' <param name="intCateID">Category Id for classification</param>
	''' <param name="lpStrClkPath">Clk package file path</param>
	Public Sub SaveToLibrary(intCateID As Integer, ByVal lpStrClkPath As String, ByVal lpStrDbPath As String, ByVal lpStrBiPath As String, ByVal blAllowDurationCalculation As Boolean, localCacheDataPath As String)

		' The flag stays on the instance, so it also affects later extractions and GetMissingInfo
		' calls.
		Me.blAllowDurationCalculation = blAllowDurationCalculation
		Me.SaveToLibrary(intCateID, lpStrClkPath, lpStrDbPath, lpStrBiPath, localCacheDataPath)
	End Sub

	''' <summary>
	''' Remove existing video from ElvaRia Library
	''' </summary>
	''' <param name="intCntVideoID">Record id</param>
	''' <param name="lpDbPath">Database file path</param>
	''' <param name="lpBiPath">Binary file path</param>
	Public Sub RemoveFromLibrary(intCntVideoID As Integer, ByVal lpDbPath As String, ByVal lpBiPath As String)
		Dim mtvWriter As CvdbWriter = Nothing
		' Files are deleted before the record is flagged in the database.
		' RemoveFilesFromLibrary rethrows on any chapter, resource or image file it cannot delete,
		' and the database is then left unchanged.
		Try
			' A non-positive ID, an ID that leaves Me.ID non-positive after the read, and a record
			' backed by a package file all return without changes.
			If intCntVideoID <= 0 Then Exit Sub

			'Read the record information
			ReadLibraryRecord(intCntVideoID, lpDbPath, lpBiPath)

			If Me.ID <= 0 Then Exit Sub

			' A record read from a package file has no library files of its own to delete.
			If Me.ClkFileInfo IsNot Nothing Then
				Exit Sub
			End If

			'Connect to the database
			mtvWriter = New CvdbWriter(Me.hdlDbFileInfo.FullName)

			'Remove the temp files
			RemoveFilesFromLibrary()

			'Flag status of record within database as delete
			mtvWriter.RemoveVideoFromLibrary(Me)


		Catch ex As Exception
			' The writer is disposed in Finally, whether removal succeeded, failed or returned
			' early.
			LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while removing video from library. ID: " & Me.ID & ", Title: " & Me.Title, "{9556C7DC-6D07-4445-8978-DE16DB9D8D05}")
			Throw
		Finally
			If mtvWriter IsNot Nothing Then
				mtvWriter.Dispose()
			End If
		End Try

	End Sub
#Region "Class Utility Function"
	''' <summary>
	''' File clk medata into temp data object
	''' </summary>
	''' <param name="clkFilePath">Clk file path</param>
	Private Sub ReadClk(clkFilePath As String, extractContent As Boolean, tempDataDirPath As CvTempFileController)
		' Skipped by default, since the constructor sets IgnoreExtension. When it runs, the
		' comparison ignores case, so "A.CLK" passes and "A.zip" throws.
		If Not m_bIgnoreExtension AndAlso String.Compare(Path.GetExtension(clkFilePath), ".clk", True) <> 0 Then
			Throw New FileLoadException(String.Format("Provided file is not a valid clk file. File: {0}", clkFilePath))
		End If

		If Not File.Exists(clkFilePath) Then
			Throw New FileNotFoundException(String.Format("Cannot find package file. File: {0}", clkFilePath))
		End If

		' Must be set before ClkReader runs. It switches this instance to package mode, which
		' AttachedFile.CopyTo uses to read each item from the package at its Location.
		Me.ClkFileInfo = New FileInfo(clkFilePath)

		Using ccIO As New ClkReader(Me)
			' Fills the record details and the attached file lists from the package.
			ccIO.ReadClkFileDetails()
		End Using

		If extractContent Then
			' Extraction needs a controller; the public overloads always supply one when
			' extractContent is True.
			If tempDataDirPath Is Nothing Then
				Throw New ArgumentException("Designated temp file controller is missing.")
			End If


			Using packageWriter As New ClkWriter(Me)
				' Progress from extraction is relayed to this package's ProgressChanged event.
				AddHandler packageWriter.ProgressChanged, AddressOf extractorProgressChanged
				packageWriter.DesignatedTempFileController = tempDataDirPath
				' Duration calculation during extraction follows the same flag that
				' GetMissingChapterInfo uses.
				packageWriter.AllowDurationCalculation = Me.blAllowDurationCalculation
				packageWriter.ExtractClkFile()
			End Using
		End If

	End Sub

	''' <summary>
	''' Move all related files to specific folders in ElvaRia Library
	''' </summary>
	''' <param name="databaseFilePath">ElvaRia Library database file path</param>
	''' <param name="binaryDirPath">ElvaRia Library binary file folder path</param>
	Public Sub MoveFilesToLibrary(ByVal databaseFilePath As String, ByVal binaryDirPath As String, localCacheDataPath As String)
		' Moves run in this order: cover image, chapter files, image files (image collections
		' only), subtitles, resources, then cached data (videos only). Each helper catches and
		' logs failures for single files, so one bad file does not stop the rest.
		Dim moveAction As Action = Sub()
			CreateDirectoryIfNotExists(binaryDirPath)
			MoveCoverImageFilesToLibrary(binaryDirPath)
			MoveChapterFilesToLibrary(binaryDirPath)

			' Package_Type is compared by value, so any alias of 4, such as Image or Resource,
			' also moves images.
			If Me.Package_Type = ObjectType.ImageCollection Then
				MoveImageFilesToLibrary(binaryDirPath)
			End If

			MoveSubtitleFilesToLibrary(binaryDirPath)
			MoveResourceFilesToLibrary(binaryDirPath)

			If Me.Package_Type = ObjectType.Video Then
				Try
					' A failure while moving cached data is logged and not rethrown, so the save
					' still completes.
					Using cacheWriter As New FenviNor.CvCache.CvdbCacheWriter(databaseFilePath, binaryDirPath)
						cacheWriter.LocalCacheDataPath = localCacheDataPath
						cacheWriter.MoveCachedData(Me)
					End Using
				Catch ex As Exception
					LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while moving cached data to library.", "{3214265C-060D-4F6E-A514-7F583F2A9AFD}")
				End Try
			End If
		End Sub
		moveAction.TryToDo()
	End Sub

	''' <summary>
	''' Move cover image to Library Server's image folder
	''' </summary>
	''' <param name="binaryDirPath">Library Server's binary folder path</param>
	''' <remarks></remarks>
	Private Sub MoveCoverImageFilesToLibrary(ByVal binaryDirPath As String)
		' The destination is binary folder + "CoverImages\" + record ID + extension. For
		' example, "D:\Lib\", ID 42 and ".jpg" give "D:\Lib\CoverImages\42.jpg". Path.Combine
		' supplies the separator when binaryDirPath lacks one.
		Try
			Const CoverImagesFolderName As String = "CoverImages"
			Dim coverImageFile As ClkPackage.AttachedFile = Me.CoverImage
			' Nothing is moved when there is no cover image, no path, or no file, for example
			' after an earlier move cleared Path.
			If coverImageFile Is Nothing _
			 OrElse String.IsNullOrEmpty(coverImageFile.Path) _
			 OrElse Not File.Exists(coverImageFile.Path) Then
				Exit Sub
			End If

			Dim desFolderPath As String = Nothing
			Dim desFilePath As String = Nothing

			desFolderPath = IO.Path.Combine(binaryDirPath, CoverImagesFolderName & "\")
			CreateDirectoryIfNotExists(desFolderPath)
			' The folder path ends with "\", so Format can append the ID and extension directly;
			' ID 42 with ".jpg" gives "...\CoverImages\42.jpg".
			desFilePath = String.Format("{0}{1}{2}", desFolderPath, Me.ID, coverImageFile.Extension)
			' File.Move throws if the destination exists, so an old file with the same name is
			' deleted first.
			If File.Exists(desFilePath) Then
				File.Delete(desFilePath)
			End If
			File.Move(coverImageFile.Path, desFilePath)
			' Clearing Path marks the file as moved; a second call then exits at the check above.
			coverImageFile.Path = String.Empty

		Catch ex As Exception
			' Failures are logged and not rethrown, so the rest of MoveFilesToLibrary still runs.
			LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("An error occurred while moving the cover image file to the ElvaRia Publisher. Record ID: {0}", Me.ID), "{2D3C19AA-5738-469C-AABA-3F5BB9587E9D}")
		End Try

	End Sub

	''' <summary>
	''' Move chapter files to Library Server's file folder
	''' </summary>
	''' <param name="binaryDirPath">Library Server's binary folder path</param>
	''' <remarks></remarks>
	Private Sub MoveChapterFilesToLibrary(ByVal binaryDirPath As String)
		Dim binaryFilesDirPath As String = Nothing
		Dim encryptor As CvCrypto = Nothing

		Try
			Const FileFolderName As String = "Files"

			'make the directory if it does not exist
			binaryFilesDirPath = IO.Path.Combine(binaryDirPath, FileFolderName & "\")
			CreateDirectoryIfNotExists(binaryFilesDirPath)

			' One encryptor is reused for all chapters and disposed in Finally.
			encryptor = New CvCrypto

			For Each currentChapter As ClkPackage.Chapter In Me.Chapters
				Try
					' Chapters with no local file are skipped, so chapters already moved (Path
					' cleared) are not moved twice.
					If currentChapter Is Nothing _
					 OrElse String.IsNullOrEmpty(currentChapter.Path) _
					 OrElse Not File.Exists(currentChapter.Path) Then
						Continue For
					End If

					' The destination is Files\<chapter ID><extension>; ID 12 with ".mp4" gives
					' "<binary folder>\Files\12.mp4".
					Dim desFilePath As String = IO.Path.Combine(binaryFilesDirPath, String.Format("{0}{1}", currentChapter.ID, currentChapter.Extension))
					If File.Exists(desFilePath) Then
						File.Delete(desFilePath)
					End If

					File.Move(currentChapter.Path, desFilePath)
					' The file is encrypted in place after the move; Chapter.CopyTo decrypts such
					' files when a chapter whose Record has no package file is copied out.
					encryptor.EncryptFile(desFilePath)
					' Path is cleared only after both the move and the encryption succeed.
					currentChapter.Path = String.Empty

				Catch ex As Exception
					' A failure on one chapter is logged, and the loop goes on with the next.
					LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("An error occurred while moving a chapter file to the ElvaRia Publisher. Chapter ID: {0}", currentChapter.ID), "{5128B35F-2EF5-42FF-8900-69402918E1A3}")
				End Try
			Next

		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, "An error occurred while moving chapter files to the ElvaRia Publisher.", "{7EFF839B-1B9E-4FDF-98B0-6475F930B241}")
		Finally
			If encryptor IsNot Nothing Then
				encryptor.Dispose()
			End If
		End Try

	End Sub

	''' <summary>
	''' Move image collection files to Library Server's image folder
	''' </summary>
	Private Sub MoveImageFilesToLibrary(ByVal binaryDirPath As String)
		Const ImagesFolderName As String = "Images"

		Dim binaryImagesDirPath As String = Nothing
		Dim encryptor As CvCrypto = Nothing

		Try

			'Make the directory if there is none
			binaryImagesDirPath = IO.Path.Combine(binaryDirPath, ImagesFolderName & "\")
			CreateDirectoryIfNotExists(binaryImagesDirPath)

			encryptor = New CvCrypto

			' Images are stored as Images\<image ID><extension> and encrypted like chapters;
			' Image.CopyTo decrypts them in the same way when they are copied out.
			For Each img As ClkPackage.Image In Me.Images
				Try
					If img Is Nothing _
					 OrElse String.IsNullOrEmpty(img.Path) _
					 OrElse Not File.Exists(img.Path) Then
						Continue For
					End If

					Dim desFilePath As String = String.Format("{0}{1}{2}", binaryImagesDirPath, img.ID, img.Extension)
					If File.Exists(desFilePath) Then
						File.Delete(desFilePath)
					End If

					File.Move(img.Path, desFilePath)
					encryptor.EncryptFile(desFilePath)
					img.Path = String.Empty
				Catch ex As Exception
					LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("An error occurred while moving an image file to the ElvaRia Publisher. Image Chapter ID: {0}", img.ID), "{DEDDA16B-BD43-4BF0-A476-A57A87F60B5A}")
				End Try
			Next

		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, "An error occurred while moving image files to the ElvaRia Publisher.", "{21455690-6EE7-443D-B27D-0BA5886E884E}")

		Finally
			If encryptor IsNot Nothing Then
				encryptor.Dispose()
			End If
		End Try
	End Sub

	''' <summary>
	''' Move subtitle files to Library Server's subtitle folder
	''' </summary>
	''' <param name="binaryDirPath"></param>
	''' <remarks></remarks>
	Private Sub MoveSubtitleFilesToLibrary(ByVal binaryDirPath As String)
		Const SubtitlesFolderName As String = "Subtitles"

		Dim binarySubtitlesDirPath As String = Nothing

		' As in MoveResourceFilesToLibrary, a failure to create this folder is not caught here and
		' propagates out of the move.
		binarySubtitlesDirPath = IO.Path.Combine(binaryDirPath, SubtitlesFolderName & "\")
		CreateDirectoryIfNotExists(binarySubtitlesDirPath)

		For Each currentChapter As ClkPackage.Chapter In Me.Chapters
			Try
				Dim subtitleDestFilePath As String = Nothing

				' Subtitles are copied, not moved. SubtitleFile.CopyTo reads from its Path for a
				' loose file, or from the package at its Location otherwise, so both sources work
				' and the source stays where it was.
				If currentChapter.SubtitleFile IsNot Nothing Then
					' Named by the chapter ID with the subtitle's own extension; chapter 12 with
					' ".srt" gives Subtitles\12.srt.
					subtitleDestFilePath = IO.Path.Combine(binarySubtitlesDirPath, String.Format("{0}{1}", currentChapter.ID, currentChapter.SubtitleFile.Extension))
					' Any existing copy is deleted so CopyTo writes a fresh file.
					If IO.File.Exists(subtitleDestFilePath) Then
						IO.File.Delete(subtitleDestFilePath)
					End If
					currentChapter.SubtitleFile.CopyTo(subtitleDestFilePath)
				End If


			Catch ex As Exception
				LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("An error occurred while moving a chapter subtitle file to the ElvaRia Publisher. Chapter ID: {0}", currentChapter.ID), "{2E883880-02D0-464B-B1C6-FA6464FD800A}")
			End Try
		Next

	End Sub

	''' <summary>
	''' Move resource files to Library Server's resource folder
	''' </summary>
	''' <remarks></remarks>
	Private Sub MoveResourceFilesToLibrary(ByVal binaryDirPath As String)
		Const ResourcesFolderName As String = "Resources"

		' Resources are moved without encryption, unlike chapters and images.
		Dim binaryResourcesDirPath As String = IO.Path.Combine(binaryDirPath, ResourcesFolderName & "\")
		CreateDirectoryIfNotExists(binaryResourcesDirPath)

		For Each currentResource As ClkPackage.Resource In Me.Resources
			Try

				If currentResource Is Nothing _
				 OrElse String.IsNullOrEmpty(currentResource.Path) _
				 OrElse Not File.Exists(currentResource.Path) Then Continue For

				' The destination is Resources\<resource ID><extension>.
				Dim desFilePath As String = IO.Path.Combine(binaryResourcesDirPath, String.Format("{0}{1}", currentResource.ID, currentResource.Extension))

				If IO.File.Exists(desFilePath) Then
					IO.File.Delete(desFilePath)
				End If
				IO.File.Move(currentResource.Path, desFilePath)
				' A cleared Path marks the resource as moved, so it is skipped next time.
				currentResource.Path = String.Empty
			Catch ex As Exception
				LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("An error occurred while moving a resource file to the ElvaRia Publisher. Resource ID: {0}", currentResource.ID), "{EB72AA61-1411-4782-A86C-ABDAA2F4D8DA}")
			End Try
		Next
	End Sub

	''' <summary>
	''' Remove files from the ElvaRia Library
	''' </summary>
	Private Sub RemoveFilesFromLibrary()

		' Unlike the move methods, any chapter, resource or image file that cannot be deleted
		' rethrows and stops the whole removal. Only cover image failures are swallowed.
		Try
			Const strFilesFolder As String = "Files"
			Const strSubtitlesFolder As String = "Subtitles"

			' Each chapter's file and its .srt subtitle are found by chapter ID under the binary
			' folder, not through the chapter's stored Path.
			For Each objCkChpt As ClkPackage.Chapter In Me.lstClkChapters

				Try
					Dim strFilePath As String = Path.Combine(Path.Combine(Me.hdlBiDirInfo.FullName, strFilesFolder & "\"), String.Format("{0}{1}", objCkChpt.ID, objCkChpt.Extension))
					If Not String.IsNullOrEmpty(strFilePath) AndAlso File.Exists(strFilePath) Then
						' The Normal attribute clears read-only, so Delete does not fail on such
						' files.
						Dim hdlFileInfo As New FileInfo(strFilePath) With {.Attributes = FileAttributes.Normal}
						hdlFileInfo.Delete()
					End If

					strFilePath = Path.Combine(Path.Combine(Me.hdlBiDirInfo.FullName, strSubtitlesFolder & "\"), String.Format("{0}{1}", objCkChpt.ID, SUBTITLE_EXTENSION))
					If Not String.IsNullOrEmpty(strFilePath) AndAlso File.Exists(strFilePath) Then
						File.SetAttributes(strFilePath, FileAttributes.Normal)
						File.Delete(strFilePath)
					End If

				Catch ex As Threading.ThreadAbortException
					Throw
				Catch ex As Exception
					LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while deleting chapter file. Chapter ID: {0}, Chapter Title: {1}", objCkChpt.ID, objCkChpt.Title), "{14633790-4D46-4ecd-9B66-7534D463CECE}")
					' The rethrow stops the loop, leaving later files and the database record as
					' they were.
					Throw
				End Try
			Next

			For Each cvResource As ClkPackage.Resource In Me.lstClkResources
				Try
					Const ResourcesFolder As String = "Resources"
					Dim strFilePath As String = IO.Path.Combine(IO.Path.Combine(Me.hdlBiDirInfo.FullName, ResourcesFolder & "\"), String.Format("{0}{1}", cvResource.ID, cvResource.Extension))
					If Not String.IsNullOrEmpty(strFilePath) AndAlso File.Exists(strFilePath) Then
						Dim hdlFileInfo As New FileInfo(strFilePath) With {.Attributes = FileAttributes.Normal}
						hdlFileInfo.Delete()
					End If

				Catch ex As Threading.ThreadAbortException
					Throw
				Catch ex As Exception
					LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while deleting resource file. Resource ID: {0}, Resource Title: {1}", cvResource.ID, cvResource.Title), "{9B10FEEE-AB2D-414c-B6B5-0D82E97AD8B3}")
					Throw
				End Try
			Next

			For Each cvImage As ClkPackage.Image In Me.lstImages
				Try
					Const ImagesFolder As String = "Images"
					Dim strFilePath As String = IO.Path.Combine(IO.Path.Combine(Me.hdlBiDirInfo.FullName, ImagesFolder & "\"), String.Format("{0}{1}", cvImage.ID, cvImage.Extension))
					If Not String.IsNullOrEmpty(strFilePath) AndAlso File.Exists(strFilePath) Then
						Dim hdlFileInfo As New FileInfo(strFilePath) With {.Attributes = FileAttributes.Normal}
						hdlFileInfo.Delete()
					End If

				Catch ex As Threading.ThreadAbortException
					Throw
				Catch ex As Exception
					LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while deleting image file. Image ID: {0}", cvImage.ID), "{6A1F3C52-9D47-4B8E-A2C1-58E7D3B04F96}")
					Throw
				End Try
			Next

			' The cover image is deleted at its Path, which the BinaryPath setter points into
			' CoverImages for library records.
			If Not Me.hdlClkCoverImage Is Nothing Then
				If Not String.IsNullOrEmpty(Me.hdlClkCoverImage.Path) AndAlso File.Exists(Me.hdlClkCoverImage.Path) Then
					Try
						Dim hdlFileInfo As New FileInfo(Me.hdlClkCoverImage.Path) With {.Attributes = FileAttributes.Normal}
						hdlFileInfo.Delete()
					Catch ex As Exception
						LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("An error occurred while deleting cover image file. Cover Image Path: {0}", Me.hdlClkCoverImage.Path), "{059D71F2-E390-47F8-8642-F3523714B21C}")
					End Try
				End If
			End If

		Catch ex As Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, "An error occurred while removing files from ElvaRia Publisher.", "{387F4642-3C4B-42d3-85E4-3CEF4E786319}")
			Throw
		End Try
	End Sub

	''' <summary>
	''' Filter illegal characters from the string
	''' </summary>
	''' <param name="content">String to be filtered</param>
	''' <remarks></remarks>
	Protected Function FilterIllegalCharacters(ByVal content As String) As String
		Dim iCount As Integer = 0
		Dim varOneChar As Char() = Nothing

		Try
			' Each of these characters becomes a space, commas are removed, and double quotes
			' become spaces after the loop; "Part 1/2, Intro" becomes "Part 1 2 Intro".
			varOneChar = "\/:*?<>|".ToCharArray
			While iCount < varOneChar.Length
				content = content.Replace(varOneChar(iCount), " ")
				content = content.Replace(",", "")
				iCount += 1
			End While

			Return content.Replace("""", " ")

		Catch ex As Exception
			' On failure, for example with Nothing as input, the error is logged and an empty
			' string is returned.
			LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while filtering the illegal characters. String: " & content, "{BE698F3F-405C-4865-92D9-82C6542589E0}")
			Return ""
		End Try
	End Function

	''' <summary>
	''' Check if the directory is existed, if no, then create one
	''' </summary>
	''' <param name="lpStrDesDirPath">Folder given</param>
	''' <returns>If success, return True. Otherwise return False</returns>
	Protected Function CreateDirectoryIfNotExists(ByVal lpStrDesDirPath As String) As Boolean
		Try
			' Returns True on success; every failure, including an empty path, is logged and
			' rethrown.
			If String.IsNullOrEmpty(lpStrDesDirPath) Then
				Throw New NullReferenceException("no directory is provided.")
			End If

			If Not Directory.Exists(lpStrDesDirPath) Then
				'Save the files
				Directory.CreateDirectory(lpStrDesDirPath)
			End If

			Return True

		Catch ex As Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while trying to create directory if not exists. Directory: {0}", lpStrDesDirPath), "{1DB483CF-8C30-471e-8256-7C5014661503}")
			Throw
		End Try
	End Function

	''' <summary>
	''' Trims the path, reduces trailing separators to exactly one, and resolves the result against
	''' the current directory; " Data\\ " becomes "&lt;current directory&gt;\Data\".
	''' </summary>
	Protected Function FormatDirectoryPath(ByVal targetDirPath As String) As String
		Dim formattedPath As String = targetDirPath

		If formattedPath Is Nothing Then
			formattedPath = String.Empty
		Else
			formattedPath = formattedPath.Trim
			formattedPath = formattedPath.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
		End If

		formattedPath = Path.GetFullPath(formattedPath)
		Return formattedPath
	End Function

	''' <summary>
	''' Get the missing information of the record
	''' </summary>
	Private Sub GetMissingInfo()

		'Get missing chapter info
		Me.GetMissingChapterInfo()

		'Get missing resource info
		Me.GetMissingResourceInfo()

		'Get missing cover image info
		Me.GetMissingCoverImageInfo()

		'Get missing total duration info
		Me.GetMissingTotalDurationInfo()

	End Sub

	''' <summary>
	''' Get the missing information of chapters
	''' </summary>
	Private Sub GetMissingChapterInfo()

		' One calculator is created only when some chapter needs work, and it is disposed after
		' the loop.
		Dim hdlCalculator As CvCalculator = Nothing

		For Each hdlCkChapter As ClkPackage.Chapter In Me.lstClkChapters
			Dim strFilePath As String = String.Empty
			Dim hdlFileInfo As FileInfo = Nothing

			Try

				'If the time, checksum / size of the content is empty  or less than 1
				If hdlCkChapter.Time <= 0 OrElse String.IsNullOrEmpty(hdlCkChapter.Checksum) OrElse hdlCkChapter.Size <= 0 Then

					' Only chapters that lack a duration, checksum or size, and that have a Path,
					' are processed.
					If Not String.IsNullOrEmpty(hdlCkChapter.Path) Then
						'If calculator has not initialized, initialize it
						If hdlCalculator Is Nothing Then
							hdlCalculator = New CvCalculator
						End If

						'Initialize a temp file contoller
						If hdlCtrlTmpFile Is Nothing Then
							hdlCtrlTmpFile = New CvTempFileController
						End If

						' For a library record, the stored file is encrypted, so it is copied
						' through Chapter.CopyTo into a temp file, which decrypts it when the
						' chapter's Record is set, before it is measured. A record read from a
						' package uses the extracted file at Path directly.
						If Me.ClkFileInfo Is Nothing And File.Exists(hdlCkChapter.Path) Then
							strFilePath = hdlCtrlTmpFile.GetTempFile(Path.GetExtension(hdlCkChapter.Path), True)
							hdlCkChapter.CopyTo(strFilePath)
						ElseIf File.Exists(hdlCkChapter.Path) Then
							strFilePath = hdlCkChapter.Path
						End If

						If Not String.IsNullOrEmpty(strFilePath) AndAlso File.Exists(strFilePath) Then
							' Duration is calculated only when allowed; CInt rounds any fractional
							' result to a whole number of seconds.
							If hdlCkChapter.Time <= 0 And Me.blAllowDurationCalculation Then
								hdlCkChapter.Time = CInt(hdlCalculator.CalculateVideoDuration(strFilePath))
							End If

							If String.IsNullOrEmpty(hdlCkChapter.Checksum) Then
								' The checksum is an MD5 of the copy just prepared, so it matches
								' the content as extracted.
								hdlCkChapter.Checksum = hdlCalculator.MD5CalcFile(strFilePath)
							End If

							If hdlCkChapter.Size <= 0 Then
								hdlFileInfo = New FileInfo(strFilePath)
								' Size also comes from that same copy.
								hdlCkChapter.Size = hdlFileInfo.Length
							End If

						End If
					End If

				End If

			Catch ex As Threading.ThreadAbortException
				Throw
			Catch ex As Exception
				' A failure on one chapter is logged, and the remaining chapters are still
				' processed.
				LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while getting missing chapter info. Chapter: " & hdlCkChapter.ID, "{CFB376AA-E58A-4c9e-9D5B-4A98AA17B041}")
			End Try
		Next

		If hdlCalculator IsNot Nothing Then
			hdlCalculator.Dispose()
		End If
	End Sub

	''' <summary>
	''' Get the missing information of resource and image
	''' </summary>
	Private Sub GetMissingResourceInfo()

		' Same pattern as for chapters, except that resources are read straight from Path with no
		' temp copy.
		Dim hdlCalculator As CvCalculator = Nothing

		For Each hdlCkRes As ClkPackage.Resource In Me.lstClkResources
			Dim hdlFileInfo As FileInfo = Nothing
			Try
				' Resources have no duration; only a missing checksum or size is filled in.
				If String.IsNullOrEmpty(hdlCkRes.Checksum) OrElse hdlCkRes.Size <= 0 Then

					If Not String.IsNullOrEmpty(hdlCkRes.Path) Then
						'If calculator has not initialized, initialize it
						If hdlCalculator Is Nothing Then
							hdlCalculator = New CvCalculator
						End If

						If File.Exists(hdlCkRes.Path) Then
							If String.IsNullOrEmpty(hdlCkRes.Checksum) Then
								hdlCkRes.Checksum = hdlCalculator.MD5CalcFile(hdlCkRes.Path)
							End If

							If hdlCkRes.Size <= 0 Then
								hdlFileInfo = New FileInfo(hdlCkRes.Path)
								hdlCkRes.Size = hdlFileInfo.Length
							End If
						End If
					End If
				End If

			Catch ex As Threading.ThreadAbortException
				Throw
			Catch ex As Exception
				LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while getting missing resource info. Resource: " & hdlCkRes.ID, "{EC1DC819-24CE-4817-921C-6FC609F622C6}")
			End Try
		Next

		If hdlCalculator IsNot Nothing Then
			hdlCalculator.Dispose()
		End If
	End Sub

	''' <summary>
	''' Get missing cover image information
	''' </summary>
	''' <remarks></remarks>
	Private Sub GetMissingCoverImageInfo()
		' Only the size is filled in for the cover image, and only when its file exists.
		If Not Me.hdlClkCoverImage Is Nothing AndAlso Me.hdlClkCoverImage.Size <= 0 AndAlso Not String.IsNullOrEmpty(Me.hdlClkCoverImage.Path) AndAlso File.Exists(Me.hdlClkCoverImage.Path) Then
			Dim hdlFileInfo As FileInfo = New FileInfo(Me.hdlClkCoverImage.Path)
			Me.hdlClkCoverImage.Size = hdlFileInfo.Length
		End If
	End Sub

	''' <summary>
	''' Get missing total duration 
	''' </summary>
	''' <remarks></remarks>
	Private Sub GetMissingTotalDurationInfo()

		Dim nTotalDuration As Integer = 0
		Dim nMinutes As Integer = 0

		' A Nothing duration, and "0 minute" in any letter case, count as unset and are
		' recomputed.
		If Me.Duration Is Nothing Then Me.Duration = String.Empty
		If Me.Duration.ToLower = "0 minute" Then
			Me.Duration = String.Empty
		End If

		If String.IsNullOrEmpty(Me.Duration) Then

			For Each CkChapter As ClkPackage.Chapter In Me.lstClkChapters
				' Chapters with a negative Time (-1 when never set) are left out of the sum.
				If CkChapter.Time >= 0 Then
					nTotalDuration += CkChapter.Time
				End If
			Next

			'Calculating minutes
			If nTotalDuration > 0 AndAlso nTotalDuration < 60 Then
				' Any positive total under a minute is raised so it shows as one minute: 30
				' seconds becomes 90, and 90 \ 60 = 1 gives "1 Minute".
				nTotalDuration += 60
			End If

			' Integer division drops the remainder, so 150 seconds gives 2 and "2 Minutes". A
			' total of 0 gives "0 Minute", which a later call treats as unset.
			nMinutes = nTotalDuration \ 60

			If nMinutes > 1 Then
				Me.Duration = String.Format("{0} Minutes", nMinutes)
			Else
				Me.Duration = String.Format("{0} Minute", nMinutes)
			End If

		End If

	End Sub

#End Region

#Region "Class Property implemenation"

	''' <summary>
	''' Package file extension used by the parameterless WriteClk; Nothing is stored as empty, and
	''' other values are trimmed.
	''' </summary>
	Public Property Extension() As String
		Set(value As String)

			If value Is Nothing Then
				Me.strFileExtension = String.Empty
			Else
				Me.strFileExtension = value.Trim
			End If
		End Set
		Get
			If Me.strFileExtension Is Nothing Then Me.strFileExtension = String.Empty
			Return Me.strFileExtension

		End Get
	End Property

	''' <summary>
	''' Nothing is stored as empty, and other values are trimmed; the constructor sets a default.
	''' </summary>
	Public Property Country() As String
		Set(value As String)

			If value Is Nothing Then
				Me.strReleaseCountry = String.Empty
			Else
				Me.strReleaseCountry = value.Trim
			End If

		End Set
		Get
			If Me.strReleaseCountry Is Nothing Then Me.strReleaseCountry = String.Empty
			Return Me.strReleaseCountry

		End Get
	End Property

	Public Property CoverImage() As ClkPackage.AttachedFile
		Set(value As ClkPackage.AttachedFile)
			' Assigning also points the image's Record back at this package, so its CopyTo can
			' reach the package file.
			Me.hdlClkCoverImage = value
			Me.hdlClkCoverImage.Record = Me
		End Set
		Get
			Return Me.hdlClkCoverImage
		End Get
	End Property

	Public Property Chapters() As List(Of Chapter)
		Get
			' The list is created on demand, so callers always get a list.
			If lstClkChapters Is Nothing Then lstClkChapters = New List(Of Chapter)
			Return Me.lstClkChapters
		End Get
		Set(value As List(Of Chapter))
			' The setter copies the given list, so later changes to the caller's list do not
			' affect this package; the List constructor rejects Nothing.
			lstClkChapters = New List(Of Chapter)(value)
		End Set
	End Property

	Public Property Images() As List(Of Image)
		Get
			Return Me.lstImages
		End Get
		Set(value As List(Of Image))
			' Copies the list like Chapters does, but the getter does not create a list on demand.
			lstImages = New List(Of Image)(value)
		End Set
	End Property

	Public Property Audios() As List(Of Audio)
		Get
			Return Me.lstAudio
		End Get
		Set(value As List(Of Audio))
			lstAudio = New List(Of Audio)(value)
		End Set
	End Property

	Public Property LearningObjects() As List(Of LearningObject)
		Get
			Return Me.lstLearningObject
		End Get
		Set(value As List(Of LearningObject))
			' Unlike the other list setters, this one accepts Nothing and turns it into an empty
			' list.
			If value Is Nothing Then
				lstLearningObject = New List(Of LearningObject)
			Else
				lstLearningObject = New List(Of LearningObject)(value)
			End If
		End Set
	End Property

	Public Property Resources() As List(Of Resource)
		Get
			Return Me.lstClkResources
		End Get
		Set(value As List(Of Resource))
			lstClkResources = New List(Of Resource)(value)
		End Set
	End Property

	Public Property DatabasePath() As String
		Set(value As String)
			' Stored as a FileInfo; the getter returns its full path, or an empty string when none
			' is set.
			hdlDbFileInfo = New FileInfo(value)
		End Set
		Get
			If hdlDbFileInfo IsNot Nothing Then
				Return hdlDbFileInfo.FullName
			End If

			Return String.Empty
		End Get
	End Property

	Public Property BinaryPath() As String
		Set(value As String)
			If value Is Nothing Then
				Throw New NullReferenceException("Data path cannot be null.")
			End If

			value = value.Trim()
			' Trailing separators are reduced to exactly one, so "D:\Lib\\" and "D:\Lib" both
			' become "D:\Lib\".
			value = value.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
			hdlBiDirInfo = New DirectoryInfo(value)

			'changed data directory path for package as well
			If Me.ClkFileInfo Is Nothing Then
				' Only for library records: each attached file already loaded is re-pointed into
				' its matching subfolder, keeping its file name. For example, chapter path
				' "X:\old\12.mp4" becomes "D:\Lib\Files\12.mp4".
				If Not Me.hdlClkCoverImage Is Nothing Then
					' Assigning Path may read the file size, as every Path assignment does when
					' AttachedFile.GetMissingFileInfo is True and Size is not positive.
					If Me.hdlClkCoverImage.Path.Length > 0 Then Me.hdlClkCoverImage.Path = hdlBiDirInfo.FullName & "CoverImages\" & Path.GetFileName(Me.hdlClkCoverImage.Path)
				End If

				For Each objCkChpt As ClkPackage.Chapter In lstClkChapters
					objCkChpt.Path = hdlBiDirInfo.FullName + "Files\" + Path.GetFileName(objCkChpt.Path)
					If objCkChpt.SubtitleFile IsNot Nothing Then
						objCkChpt.SubtitleFile.Path = hdlBiDirInfo.FullName & "Subtitles\" & Path.GetFileName(objCkChpt.SubtitleFile.Path)
					End If
				Next

				' Core Image
				For Each objImage As Image In lstImages
					objImage.Path = hdlBiDirInfo.FullName & "Images\" & Path.GetFileName(objImage.Path)
				Next

				' Core Audio
				For Each objAudio As Audio In lstAudio
					objAudio.Path = hdlBiDirInfo.FullName & "Audio\" & Path.GetFileName(objAudio.Path)
				Next

				' Core Resources
				For Each objResource As Resource In lstClkResources
					objResource.Path = hdlBiDirInfo.FullName & "Resources\" & Path.GetFileName(objResource.Path)
				Next
			End If
		End Set
		Get
			If hdlBiDirInfo IsNot Nothing Then
				Return hdlBiDirInfo.FullName
			End If

			Return String.Empty
		End Get
	End Property

	Public Property LocalCacheDirPath As String
		Get
			If Me.localCacheDirInfo Is Nothing Then
				Return String.Empty
			Else
				Return Me.localCacheDirInfo.FullName
			End If

		End Get
		Set(value As String)
			' An empty value clears the cache folder; any other value is made absolute and given
			' exactly one trailing separator.
			If String.IsNullOrEmpty(value) Then
				Me.localCacheDirInfo = Nothing
			Else
				Dim fullDirPath As String = System.IO.Path.GetFullPath(value)
				fullDirPath = fullDirPath.TrimEnd(System.IO.Path.DirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
				Me.localCacheDirInfo = New System.IO.DirectoryInfo(fullDirPath)
			End If
		End Set
	End Property

	''' <summary>
	''' Set by ReadClk. While it is not Nothing, the record is treated as coming from a package
	''' file, which changes the behaviour of WriteClk, RemoveFromLibrary, BinaryPath,
	''' GetMissingChapterInfo and the attached files' CopyTo.
	''' </summary>
	Public Property ClkFileInfo() As FileInfo

	Public Property ExportPath() As String
		Set(value As String)
			If value Is Nothing Then
				Throw New NullReferenceException("Export path cannot be NULL.")
			End If

			' Replaces the default name that the parameterless WriteClk would choose; each
			' WriteClk call also replaces it.
			hdlExportPathInfo = New FileInfo(value)
		End Set
		Get
			If hdlExportPathInfo Is Nothing Then
				Return String.Empty
			Else
				Return hdlExportPathInfo.FullName
			End If
		End Get
	End Property


	Public Overrides ReadOnly Property IsDiscoveryEducationContent() As Boolean
		Get
			' A record read from a non-empty package file always reports False; otherwise the base
			' class decides.
			If Me.ClkFileInfo IsNot Nothing AndAlso Me.ClkFileInfo.Length > 0 Then
				Return False
			End If

			Return MyBase.IsDiscoveryEducationContent
		End Get
	End Property

	Public Property Series() As CvSeries
		Get
			Return Me.hdlSeries
		End Get
		Set(value As CvSeries)
			Me.hdlSeries = value
		End Set
	End Property

	Public ReadOnly Property Tags() As List(Of CvTag)
		Get
			' The list is created in the constructor and can be changed through this reference,
			' although the property itself cannot be reassigned.
			Return Me.lstTags
		End Get
	End Property

	Public ReadOnly Property MetaValue() As String
		Get
			' Recomputed on each read, including any database lookup that GetMetaSeed needs.
			Return Me.GetMetaValue()
		End Get
	End Property

	Private _XmlMetaInfo As Xml

	Public Property XmlMetaInfo() As Xml
		Get
			Return Me._XmlMetaInfo
		End Get
		Set(value As Xml)
			Me._XmlMetaInfo = value
		End Set
	End Property

	Public Property ContentCacheRequired() As Boolean
		Get
			Return Me._contentCacheRequired
		End Get
		Set(value As Boolean)
			Me._contentCacheRequired = value
		End Set
	End Property

	Private _LocalCacheResolution As String
	Public Property LocalCacheResolution() As String
		Get
			Return Me._LocalCacheResolution
		End Get
		Set(value As String)
			Me._LocalCacheResolution = value
		End Set
	End Property

#End Region

#Region "Class Contructor/Destructor"
	''' <summary>
	''' Class initialization
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()

		' Defaults: plain data, ".clk" extension, empty lists and no package file, so a new
		' instance starts as a library record.
		PackageDataEncrypted = False
		'Initialize the file extension
		strFileExtension = ".clk"
		'Initialize content release country
		strReleaseCountry = "Australia"
		'Initialize video cover image
		hdlClkCoverImage = New ClkPackage.AttachedFile
		' AttachedFile.CopyTo needs this back-pointer to reach the package.
		hdlClkCoverImage.Record = Me
		lstClkChapters = New List(Of ClkPackage.Chapter)
		lstClkResources = New List(Of Resource)
		lstImages = New List(Of ClkPackage.Image)
		lstAudio = New List(Of Audio)
		lstLearningObject = New List(Of LearningObject)
		PodcastEpisodes = New List(Of PodcastEpisode)
		hdlSeries = Nothing
		lstTags = New List(Of CvTag)

		ClkFileInfo = Nothing
		hdlExportPathInfo = Nothing

		' The extension check is off by default; set IgnoreExtension to False to require ".clk".
		Me.m_bIgnoreExtension = True

		Me.hdlCtrlTmpFile = Nothing
	End Sub

	''' <summary>
	''' Dispose the class instance
	''' </summary>
	''' <remarks></remarks>
	Overloads Sub Dispose() Implements IDisposable.Dispose
		' Runs the full cleanup and then stops the finalizer from running it again.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' The same cleanup runs whatever the value of disposing. Each child's Dispose is wrapped, so
	''' an exception from one does not stop the rest.
	''' </summary>
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		'clean the memory of chapters
		If lstClkChapters IsNot Nothing Then
			For Each objCkChpt As ClkPackage.Chapter In lstClkChapters
				Try
					' Chapter.Dispose also disposes the chapter's subtitle and thumbnail.
					objCkChpt.Dispose()
				Catch ex As Exception
					' Do nothing
				End Try
			Next
		End If

		'clean the memory of image
		If lstImages IsNot Nothing Then
			For Each objImage As Image In lstImages
				Try
					objImage.Dispose()
				Catch ex As Exception
				End Try
			Next
		End If

		'clean the memory of audio
		If lstAudio IsNot Nothing Then
			For Each objAudio As Audio In lstAudio
				Try
					objAudio.Dispose()
				Catch ex As Exception
				End Try
			Next
		End If

		'clean the memory of learning object
		If lstLearningObject IsNot Nothing Then
			For Each objLearningObject As LearningObject In lstLearningObject
				Try
					objLearningObject.Dispose()
				Catch ex As Exception
				End Try
			Next
		End If

		If Me.PodcastEpisodes IsNot Nothing Then
			For Each episode As PodcastEpisode In Me.PodcastEpisodes
				Try
					episode.Dispose()
				Catch ex As Exception
				End Try
			Next
		End If

		'clean the memory of clk resources
		If lstClkResources IsNot Nothing Then
			For Each objResource As Resource In lstClkResources
				Try
					objResource.Dispose()
				Catch ex As Exception
				End Try
			Next
		End If

		'clean the memory of tags
		If Me.Tags IsNot Nothing Then
			For Each tag As CvTag In Me.Tags
				Try
					tag.Dispose()
				Catch ex As Exception

				End Try
			Next
		End If

		If Me.hdlSeries IsNot Nothing Then
			Me.hdlSeries.Dispose()
		End If

		'release the memory of cover image
		If hdlClkCoverImage IsNot Nothing Then
			hdlClkCoverImage.Dispose()
		End If

		'release the memory of Xml meta data
		If Me.XmlMetaInfo IsNot Nothing Then
			Me.XmlMetaInfo.Dispose()
		End If

		' References are dropped after disposal, so later use of the package sees Nothing rather
		' than disposed items.
		lstAudio = Nothing
		lstImages = Nothing
		lstLearningObject = Nothing
		lstClkResources = Nothing
		lstClkChapters = Nothing
		lstTags = Nothing
		hdlSeries = Nothing
		hdlClkCoverImage = Nothing
		Me.XmlMetaInfo = Nothing

		'Dispose the temp data;
		If Me.hdlCtrlTmpFile IsNot Nothing Then
			' Released last, after every attached file.
			Me.hdlCtrlTmpFile.Dispose()
		End If

	End Sub
#End Region

#Region "Class Event Handler"
	' Relay onProgress Event to other code
	Private Sub extractorProgressChanged(ByVal sender As Object, ByVal e As ElvaRiaPackageImportProgressChangedEventArgs)
		' Relays extraction progress as this package's ProgressChanged event.
		FireSaveToLibraryProgressEvent(e)
	End Sub

#End Region

	''' <summary>
	''' When True, which is the constructor's default, ReadClk skips the ".clk" extension check.
	''' </summary>
	Public Property IgnoreExtension() As Boolean
		Set(value As Boolean)
			m_bIgnoreExtension = value
		End Set
		Get
			Return m_bIgnoreExtension
		End Get
	End Property

#Region "Class Event Triggers"
	Private Sub FireSaveToLibraryProgressEvent(ByVal ev As ElvaRiaPackageImportProgressChangedEventArgs)

		OnProgressChanged(ev)

	End Sub
	Private Sub FireSaveToLibraryCompletedEvent()

		Dim e As ElvaRiaPackageImportCompletedEventArgs = New ElvaRiaPackageImportCompletedEventArgs
		' Progress 1 marks the import as complete.
		e.Progress = 1

		OnImportCompleted(e)

	End Sub
#End Region

	''' <summary>
	''' Builds the error arguments itself; the other overload takes them ready-made, as
	''' SaveToLibrary uses it.
	''' </summary>
	Private Sub FireImportErrorEvent(ByVal ex As Exception, ByVal filename As String, ByVal customMessage As String)
		Dim ie As ElvaRiaPackageImportErrorEventArgs = New ElvaRiaPackageImportErrorEventArgs

		ie.Exception = ex
		ie.Filename = filename
		ie.CustomMessage = customMessage
		OnImportError(ie)

	End Sub

	Private Sub FireImportErrorEvent(ByVal err As ElvaRiaPackageImportErrorEventArgs)
		OnImportError(err)

	End Sub

	''' <summary>
	''' Event when progress has changed
	''' </summary>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Protected Sub OnProgressChanged(ByVal e As ElvaRiaPackageImportProgressChangedEventArgs)
		RaiseEvent ProgressChanged(Me, e)
	End Sub

	''' <summary>
	''' Event when save to library has completed
	''' </summary>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Protected Sub OnImportCompleted(ByVal e As ElvaRiaPackageImportCompletedEventArgs)
		RaiseEvent ImportCompleted(Me, e)
	End Sub

	''' <summary>
	''' Event when import has error
	''' </summary>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Protected Sub OnImportError(ByVal e As ElvaRiaPackageImportErrorEventArgs)
		RaiseEvent ImportError(Me, e)
	End Sub

	''' <summary>
	''' Needs at least one chapter, since Chapters(0) is read. The result is True when all chapters
	''' share the first chapter's Time, or when all but the last do.
	''' </summary>
	Public Function IsAutoSegmented() As Boolean

		' Counts the chapters whose Time equals the first chapter's; times 300, 300, 300, 120 give
		' 3.
		Dim sameTimeCount As Integer = Chapters.FindAll(Function(p1) p1.Time = Chapters(0).Time).Count
		' A count equal to Count or Count - 1 passes this first test, as 3 of 4 does.
		Dim autoSegmented As Boolean = sameTimeCount = Chapters.Count OrElse sameTimeCount = Chapters.Count - 1

		If autoSegmented Then
			' Checks every chapter except the last, so only the last may differ. Times 300, 120,
			' 300 also give 2 of 3 but fail here at index 1. A single chapter gives True, because
			' the loop runs zero times.
			For index As Integer = 0 To Chapters.Count - 2
				If Chapters(index).Time <> Chapters(0).Time Then
					autoSegmented = False
					Exit For
				End If
			Next
		End If

		Return autoSegmented

	End Function

End Class

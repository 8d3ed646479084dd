' Checks which files named by the library metadata are present under the server's data directory,
' and tallies what it finds. Run reads the server paths, then loads categories, records, chapters
' and resources into Result through LibraryDataReader. It then walks the four record types and
' asks DataManagementController for the expected path of each cover image, chapter, subtitle,
' cached file and resource. A found file gets its Exists flag set and adds to the counts and the
' size, while missing ones are listed per record in Result. An IDataVerificationProgressDisplayer
' is updated at every step.
Imports System.IO
Imports FenviNor


Namespace DataManagement

Friend Class VerificationController
    Inherits ProcedureControllerBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor, so components and Result exist before the
        ' container takes ownership of the controller.
        MyClass.New()

        If (container IsNot Nothing) Then
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        Result = New VerificationResult()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally lets the base class dispose even when disposing the designer components
        ' throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' These are set by InitializeAttributes and must be filled before any file path is built from
    ''' binaryDataDirPath.
    ''' </summary>
    Private databaseFilePath As String
    Private binaryDataDirPath As String

    ''' <summary>
    ''' Result is the state shared by one run: loading fills its category, record, chapter and
    ''' resource lists, and verification reads them and writes the missing lists, counts and total
    ''' size.
    ''' </summary>
    Public Property Result() As VerificationResult = New VerificationResult()

    Private Sub InitializeAttributes()
        ' Reads the database path and the data path from CvNetEx, which is disposed when the Using
        ' block ends.
        Using CvNet As New CvNetEx()
            databaseFilePath = CvNet.GetLibraryServerDatabasePath()
            binaryDataDirPath = CvNet.GetLibraryServerDataPath()
        End Using
    End Sub

    ''' <summary>
    ''' Runs the check in a fixed order: reset, zero the displayer, read paths, load, verify. Any
    ''' exception stops the run and is passed to OnProcedureAborted instead of being rethrown. In
    ''' that case neither Progress 100 nor DataVerified is set.
    ''' </summary>
    Protected Overrides Sub Run()
        Dim displayer As IDataVerificationProgressDisplayer = Nothing

        Try
            OnProcedureStarted(EventArgs.Empty)

            Result.Reset()
            displayer = GetDisplayer(Of IDataVerificationProgressDisplayer)()
            ' The counters are zeroed before any work, so a rerun does not show figures left over
            ' from the previous run.
            displayer.NumberOfExistingCoverImageFiles = 0
            displayer.NumberOfExistingVideoChapters = 0
            displayer.NumberOfExistingAudioChapters = 0
            displayer.NumberOfExistingImageCollectionFiles = 0
            displayer.NumberOfExistingLearningObjects = 0
            displayer.NumberOfExistingResourceFiles = 0
            displayer.NumberOfExistingSubtitleFiles = 0
            displayer.ExistingDataSize = 0
            displayer.Progress = 0

            ' The paths must be read before VerifyLibraryData builds file paths from
            ' binaryDataDirPath.
            InitializeAttributes()
            ' The reader is disposed as soon as loading ends; verification works only on the lists
            ' held by Result.
            Using reader As New LibraryDataReader()
                LoadLibraryData(reader)
            End Using
            VerifyLibraryData()

            displayer.Progress = 100
            Result.DataVerified = True
            OnProcedureFinished(EventArgs.Empty)
        Catch ex As Exception
            OnProcedureAborted(New CvEventArgs() With {.Exception = ex})
        End Try
    End Sub

    ''' <summary>
    ''' Loads in dependency order: the records need the category list, and each chapter load needs
    ''' the record group of its type. Each displayer total is set as soon as its list is available.
    ''' </summary>
    Private Sub LoadLibraryData(ByVal reader As LibraryDataReader)
        Dim displayer As IDataVerificationProgressDisplayer = GetDisplayer(Of IDataVerificationProgressDisplayer)()
        displayer.Message = "Loading ElvaRia data..."

        'Load category list
        displayer.Message = "Loading ElvaRia category data..."
        Result.CategoryList = reader.GetLibraryCategoryList(Of CvCategory)()

        'Load record list
        displayer.Message = "Loading ElvaRia record data..."
        ' Fills Result.RecordList, grouped by object type, from the categories just loaded.
        reader.LoadRecordListInTypeGroup(Result.CategoryList, Result.RecordList)

        ' Counted here because cover images hang off the records loaded just above.
        displayer.TotalNumberOfCoverImageFiles = GetTotalNumberOfCoverImages()

        'Load chapter list in each type group
        displayer.Message = "Loading video chapter data..."
        Dim videoChapterList As Dictionary(Of Integer, CvdvAttachedFile)
        ' Result.RecordList(Video) throws KeyNotFoundException if no video group was loaded.
        ' videoChapterList is read right after this call, so the call must assign it, or Count
        ' throws NullReferenceException.
        reader.LoadChapterList(ClkPackage.ObjectType.Video, Result.RecordList(ClkPackage.ObjectType.Video), videoChapterList)
        ' Dictionary.Add throws ArgumentException if ChapterList already holds a Video entry, so
        ' this relies on that entry being absent at this point.
        Result.ChapterList.Add(ClkPackage.ObjectType.Video, videoChapterList)
        displayer.TotalNumberOfVideoChapters = videoChapterList.Count

        ' This must follow the Add above, because GetTotalNumberOfSubtitles looks up the Video
        ' group in Result.ChapterList and returns 0 when it is missing.
        displayer.TotalNumberOfSubtitleFiles = GetTotalNumberOfSubtitles()

        displayer.Message = "Loading audio chapter data..."
        ' The same load, store and count steps repeat below for audio, image collections and
        ' learning objects, each keyed by its own type.
        Dim audioChapterList As Dictionary(Of Integer, CvdvAttachedFile)
        reader.LoadChapterList(ClkPackage.ObjectType.Audio, Result.RecordList(ClkPackage.ObjectType.Audio), audioChapterList)
        Result.ChapterList.Add(ClkPackage.ObjectType.Audio, audioChapterList)
        displayer.TotalNumberOfAudioChapters = audioChapterList.Count

        displayer.Message = "Loading image collection data..."
        Dim imageCollectionChapterList As Dictionary(Of Integer, CvdvAttachedFile)
        reader.LoadChapterList(ClkPackage.ObjectType.ImageCollection, Result.RecordList(ClkPackage.ObjectType.ImageCollection), imageCollectionChapterList)
        Result.ChapterList.Add(ClkPackage.ObjectType.ImageCollection, imageCollectionChapterList)
        displayer.TotalNumberOfImageCollectionFiles = imageCollectionChapterList.Count

        displayer.Message = "Loading learning object data..."
        Dim learningObjectChapterList As Dictionary(Of Integer, CvdvAttachedFile)
        reader.LoadChapterList(ClkPackage.ObjectType.LearningObject, Result.RecordList(ClkPackage.ObjectType.LearningObject), learningObjectChapterList)
        Result.ChapterList.Add(ClkPackage.ObjectType.LearningObject, learningObjectChapterList)
        displayer.TotalNumberOfLearningObjects = learningObjectChapterList.Count

        displayer.Message = "Loading resource data..."
        ' Resources for all record types are loaded in one call into Result.ResourceList, and
        ' their total is that list's Count.
        reader.LoadResourceList(Result.RecordList, Result.ResourceList)
        displayer.TotalNumberOfResourceFiles = GetTotalNumberOfResources()
        displayer.Message = "ElvaRia data loaded."
    End Sub

    ''' <summary>
    ''' Counts the records of every type whose CoverImage is set; the files themselves are not
    ''' checked here.
    ''' </summary>
    Private Function GetTotalNumberOfCoverImages() As Integer
        Dim totalNumberOfCoverImages As Integer = 0
        For Each recordList As KeyValuePair(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvRecord)) In Result.RecordList
            For Each record As KeyValuePair(Of Integer, CvdvRecord) In recordList.Value
                If (record.Value.CoverImage IsNot Nothing) Then
                    totalNumberOfCoverImages += 1
                End If
            Next
        Next
        Return totalNumberOfCoverImages
    End Function

    ''' <summary>
    ''' Sums the entry counts of all chapter groups, one expected file per chapter.
    ''' </summary>
    Private Function GetTotalNumberOfChapters() As Integer
        Dim totalNumberOfChapters As Integer = 0
        For Each chapterList As KeyValuePair(Of ClkPackage.ObjectType, Dictionary(Of Integer, CvdvAttachedFile)) In Result.ChapterList
            totalNumberOfChapters += chapterList.Value.Count
        Next
        Return totalNumberOfChapters
    End Function

    ''' <summary>
    ''' Only chapters in the Video group that are CvdvVideoChapter instances with a Subtitle are
    ''' counted. Without a Video group the result is 0.
    ''' </summary>
    Private Function GetTotalNumberOfSubtitles() As Integer
        Dim totalNumberOfSubtitles As Integer = 0
        Dim chapterList As Dictionary(Of Integer, CvdvAttachedFile) = Nothing
        If (Result.ChapterList.ContainsKey(ClkPackage.ObjectType.Video)) Then
            chapterList = Result.ChapterList(ClkPackage.ObjectType.Video)
            For Each chapterItem As KeyValuePair(Of Integer, CvdvAttachedFile) In chapterList
                If (TypeOf (chapterItem.Value) Is CvdvVideoChapter) Then
                    Dim chapter As CvdvVideoChapter = CType(chapterItem.Value, CvdvVideoChapter)
                    If (chapter.Subtitle IsNot Nothing) Then
                        totalNumberOfSubtitles += 1
                    End If
                End If
            Next
        End If
        Return totalNumberOfSubtitles
    End Function

    ''' <summary>
    ''' Walks the chapters the same way as GetTotalNumberOfSubtitles, but counts those whose
    ''' CachedFile is set.
    ''' </summary>
    Private Function GetTotalNumberOfCachedFiles() As Integer
        Dim totalNumberOfCachedFiles As Integer = 0
        Dim chapterList As Dictionary(Of Integer, CvdvAttachedFile) = Nothing
        If (Result.ChapterList.ContainsKey(ClkPackage.ObjectType.Video)) Then
            chapterList = Result.ChapterList(ClkPackage.ObjectType.Video)
            For Each chapterItem As KeyValuePair(Of Integer, CvdvAttachedFile) In chapterList
                If (TypeOf (chapterItem.Value) Is CvdvVideoChapter) Then
                    Dim chapter As CvdvVideoChapter = CType(chapterItem.Value, CvdvVideoChapter)
                    If (chapter.CachedFile IsNot Nothing) Then
                        totalNumberOfCachedFiles += 1
                    End If
                End If
            Next
        End If
        Return totalNumberOfCachedFiles
    End Function


    Private Function GetTotalNumberOfResources() As Integer
        Return Result.ResourceList.Count
    End Function


    ''' <summary>
    ''' Computes the expected file total first, because it is the denominator of every Progress
    ''' update, then verifies the four record types in turn. For example, 3 cover images, 10
    ''' chapters, 2 subtitles, 1 cached file and 4 resources give 20, so after 5 checked files
    ''' Progress is 5 * 100 / 20 = 25.
    ''' </summary>
    Private Sub VerifyLibraryData()
        'verify metadata using these parsed lists
        Dim displayer As IDataVerificationProgressDisplayer = GetDisplayer(Of IDataVerificationProgressDisplayer)()
        displayer.Message = "Verifying ElvaRia data..."

        ' These counters and intTotalNumberOfFilesVerified are passed ByRef to each VerifyRecords
        ' call. They therefore keep growing across record types, and the displayer shows
        ' library-wide running totals for cover images, subtitles and resources.
        Dim intNumberOfExistingCoverImages As Integer = 0
        Dim intNumberOfExistingSubtitles As Integer = 0
        Dim intNumberOfExistingResources As Integer = 0

        'Count total number of files
        Result.TotalNumberOfFiles = 0
        Result.TotalNumberOfFiles += GetTotalNumberOfCoverImages()
        Result.TotalNumberOfFiles += GetTotalNumberOfChapters()
        Result.TotalNumberOfFiles += GetTotalNumberOfSubtitles()
        Result.TotalNumberOfFiles += GetTotalNumberOfCachedFiles()
        Result.TotalNumberOfFiles += GetTotalNumberOfResources()
        Result.TotalNumberOfExistingFiles = 0

        Dim intTotalNumberOfFilesVerified As Integer = 0
        ' Each record type reports its chapter count to a different displayer property, so each
        ' call gets its own lambda that writes that property.
        Dim SetNumberOfExistingChapterDelegate As Action(Of Integer) = Nothing

        'Verify video
        displayer.Message = "Verifying video data..."
        ' The lambda captures displayer and receives the running count of existing chapters for
        ' this type.
        SetNumberOfExistingChapterDelegate = Sub(ByVal numberOfMissingChapters As Integer)
                                                 displayer.NumberOfExistingVideoChapters = numberOfMissingChapters
                                             End Sub
        VerifyRecords(ClkPackage.ObjectType.Video, SetNumberOfExistingChapterDelegate, intTotalNumberOfFilesVerified, intNumberOfExistingCoverImages, intNumberOfExistingSubtitles, intNumberOfExistingResources)

        'Verify audio
        displayer.Message = "Verifying audio data..."
        SetNumberOfExistingChapterDelegate = Sub(ByVal numberOfMissingChapters As Integer)
                                                 displayer.NumberOfExistingAudioChapters = numberOfMissingChapters
                                             End Sub
        VerifyRecords(ClkPackage.ObjectType.Audio, SetNumberOfExistingChapterDelegate, intTotalNumberOfFilesVerified, intNumberOfExistingCoverImages, intNumberOfExistingSubtitles, intNumberOfExistingResources)

        'Verify image collection
        displayer.Message = "Verifying image collection data..."
        SetNumberOfExistingChapterDelegate = Sub(ByVal numberOfMissingChapters As Integer)
                                                 displayer.NumberOfExistingImageCollectionFiles = numberOfMissingChapters
                                             End Sub
        VerifyRecords(ClkPackage.ObjectType.ImageCollection, SetNumberOfExistingChapterDelegate, intTotalNumberOfFilesVerified, intNumberOfExistingCoverImages, intNumberOfExistingSubtitles, intNumberOfExistingResources)

        'Verify learning object
        displayer.Message = "Verifying learning object data..."
        SetNumberOfExistingChapterDelegate = Sub(ByVal numberOfMissingChapters As Integer)
                                                 displayer.NumberOfExistingLearningObjects = numberOfMissingChapters
                                             End Sub
        VerifyRecords(ClkPackage.ObjectType.LearningObject, SetNumberOfExistingChapterDelegate, intTotalNumberOfFilesVerified, intNumberOfExistingCoverImages, intNumberOfExistingSubtitles, intNumberOfExistingResources)

        displayer.Message = "ElvaRia data verified."
    End Sub

    ''' <summary>
    ''' Checks the cover image, chapters, subtitles, cached files and resources of every record of
    ''' one type against the disk. A type absent from RecordList is skipped entirely, and its
    ''' missing lists are left untouched. Every file checked raises intTotalNumberOfFilesVerified by
    ''' one and recomputes Progress, whether or not the file was found.
    ''' </summary>
    Private Sub VerifyRecords(ByVal recordType As ClkPackage.ObjectType, _
                           ByVal setNumberOfExistingChapterDelegate As Action(Of Integer), _
                           ByRef intTotalNumberOfFilesVerified As Integer, _
                           ByRef intNumberOfExistingCoverImages As Integer, _
                           ByRef intNumberOfExistingSubtitles As Integer, _
                           ByRef intNumberOfExistingResources As Integer)
        Dim displayer As IDataVerificationProgressDisplayer = GetDisplayer(Of IDataVerificationProgressDisplayer)()
        Dim records As Dictionary(Of Integer, CvdvRecord) = Nothing

        Dim missingCoverImages As Dictionary(Of Integer, CvdvRecord) = Nothing
        Dim missingChapters As Dictionary(Of Integer, List(Of Integer)) = Nothing
        Dim missingSubtitles As Dictionary(Of Integer, List(Of Integer)) = Nothing
        Dim missingResources As Dictionary(Of Integer, List(Of Integer)) = Nothing

        If (Result.RecordList.ContainsKey(recordType)) Then
            records = Result.RecordList.Item(recordType)

            'Clear last missing data
            If (Result.MissingCoverImageList.ContainsKey(recordType)) Then
                missingCoverImages = Result.MissingCoverImageList(recordType)
                missingCoverImages.Clear()
            Else
                missingCoverImages = New Dictionary(Of Integer, CvdvRecord)()
                Result.MissingCoverImageList.Add(recordType, missingCoverImages)
            End If

            If (Result.MissingChapterList.ContainsKey(recordType)) Then
                missingChapters = Result.MissingChapterList(recordType)
                missingChapters.Clear()
            Else
                missingChapters = New Dictionary(Of Integer, List(Of Integer))
                Result.MissingChapterList.Add(recordType, missingChapters)
            End If

            If (Result.MissingSubtitleList.ContainsKey(recordType)) Then
                missingSubtitles = Result.MissingSubtitleList(recordType)
                missingSubtitles.Clear()
            Else
                missingSubtitles = New Dictionary(Of Integer, List(Of Integer))
                Result.MissingSubtitleList.Add(recordType, missingSubtitles)
            End If

            If (Result.MissingResourceList.ContainsKey(recordType)) Then
                missingResources = Result.MissingResourceList(recordType)
                missingResources.Clear()
            Else
                missingResources = New Dictionary(Of Integer, List(Of Integer))
                Result.MissingResourceList.Add(recordType, missingResources)
            End If

            ' Declared outside the record loop, so it counts existing chapters across all records
            ' of this type, and the delegate always receives that running total.
            Dim intNumberOfExistingChapters As Integer = 0
            For Each recordItem As KeyValuePair(Of Integer, CvdvRecord) In records
                Dim record As CvdvRecord = recordItem.Value
                displayer.Message = String.Format("Verifying {0}...", recordItem.Value.Title)

                'Verify cover image
                If (record.CoverImage IsNot Nothing) Then
                    Dim coverImage As FileInfo = DataManagementController.GetCoverImageFileInfo(binaryDataDirPath, record.CoverImage)
                    If (Not (coverImage.Exists)) Then
                        ' Keyed by record ID: a record with ID 12 whose cover file is absent is
                        ' stored under 12, and a second record with the same ID would make Add
                        ' throw.
                        missingCoverImages.Add(record.ID, record)
                    Else
                        ' A found file sets Exists, raises the counters and adds its length to
                        ' Result.TotalFileSize, which the displayer shows as the existing data
                        ' size.
                        record.CoverImage.Exists = True
                        intNumberOfExistingCoverImages += 1
                        displayer.NumberOfExistingCoverImageFiles = intNumberOfExistingCoverImages
                        Result.TotalNumberOfExistingFiles += 1
                        Result.TotalFileSize += coverImage.Length
                        displayer.ExistingDataSize = Result.TotalFileSize
                    End If
                    intTotalNumberOfFilesVerified += 1
                    ' This runs for found and missing files alike, so Progress is the share of
                    ' files checked, not the share of files present.
                    displayer.Progress = intTotalNumberOfFilesVerified * 100 / Result.TotalNumberOfFiles
                End If

                'Verify chapters
                If (record.Chapters IsNot Nothing) Then
                    For Each chapterItem As KeyValuePair(Of Integer, CvdvAttachedFile) In record.Chapters
                        ' recordType chooses the subfolder. The chapters come from
                        ' record.Chapters, not from Result.ChapterList, which only fed the totals.
                        Dim chapter As FileInfo = DataManagementController.GetChapterFileInfo(binaryDataDirPath, recordType, chapterItem.Value)
                        If (Not (chapter.Exists)) Then
                            Dim missingChapterList As List(Of Integer) = Nothing
                            ' A record's list of missing chapter IDs is created at its first miss,
                            ' so records with no missing chapters have no key in missingChapters.
                            If (Not (missingChapters.ContainsKey(record.ID))) Then
                                missingChapterList = New List(Of Integer)
                                missingChapters.Add(record.ID, missingChapterList)
                            Else
                                missingChapterList = missingChapters.Item(record.ID)
                            End If
                            missingChapterList.Add(chapterItem.Value.ID)
                        Else
                            chapterItem.Value.Exists = True
                            intNumberOfExistingChapters += 1
                            ' The count is passed to the per-type delegate when one was given; a
                            ' Nothing delegate just skips the displayer update.
                            If setNumberOfExistingChapterDelegate IsNot Nothing Then setNumberOfExistingChapterDelegate(intNumberOfExistingChapters)
                            Result.TotalNumberOfExistingFiles += 1
                            Result.TotalFileSize += chapter.Length
                            displayer.ExistingDataSize = Result.TotalFileSize
                        End If
                        intTotalNumberOfFilesVerified += 1
                        displayer.Progress = intTotalNumberOfFilesVerified * 100 / Result.TotalNumberOfFiles

                        'Verify subtitle
                        If (TypeOf (chapterItem.Value) Is CvdvVideoChapter) Then
                            Dim chapter_ As CvdvVideoChapter = CType(chapterItem.Value, CvdvVideoChapter)
                            If (chapter_.Subtitle IsNot Nothing) Then
                                Dim subtitle As FileInfo = DataManagementController.GetSubtitleFileInfo(binaryDataDirPath, chapter_.Subtitle)
                                If (Not (subtitle.Exists)) Then
                                    Dim missingSubtitleList As List(Of Integer) = Nothing
                                    If (Not (missingSubtitles.ContainsKey(record.ID))) Then
                                        missingSubtitleList = New List(Of Integer)
                                        missingSubtitles.Add(record.ID, missingSubtitleList)
                                    Else
                                        missingSubtitleList = missingSubtitles.Item(record.ID)
                                    End If
                                    ' A missing subtitle is recorded by its chapter's ID, under
                                    ' the record's ID.
                                    missingSubtitleList.Add(chapter_.ID)
                                Else
                                    chapter_.Subtitle.Exists = True
                                    intNumberOfExistingSubtitles += 1
                                    displayer.NumberOfExistingSubtitleFiles = intNumberOfExistingSubtitles
                                    Result.TotalNumberOfExistingFiles += 1
                                    Result.TotalFileSize += subtitle.Length
                                    displayer.ExistingDataSize = Result.TotalFileSize
                                End If
                                intTotalNumberOfFilesVerified += 1
                                displayer.Progress = intTotalNumberOfFilesVerified * 100 / Result.TotalNumberOfFiles
                            End If

                            'Verify cached file
                            If (chapter_.CachedFile IsNot Nothing) Then
                                Dim cachedFile As FileInfo = DataManagementController.GetCachedFileInfo(binaryDataDirPath, chapter_.CachedFile)
                                If (cachedFile.Exists) Then
                                    chapter_.CachedFile.Exists = True
                                    Result.TotalFileSize += cachedFile.Length
                                    displayer.ExistingDataSize = Result.TotalFileSize
                                    Result.TotalNumberOfExistingFiles += 1
                                Else
                                    Result.TotalNumberOfExistingFiles += 1
                                End If
                                intTotalNumberOfFilesVerified += 1
                                displayer.Progress = intTotalNumberOfFilesVerified * 100 / Result.TotalNumberOfFiles
                            End If
                        End If
                    Next
                End If

                'Verify resource
                If (record.Resources IsNot Nothing) Then
                    ' Resources come from record.Resources. A missing one is recorded by its
                    ' resource ID under the record's ID, the same way as chapters.
                    For Each resourceItem As KeyValuePair(Of Integer, CvdvAttachedFile) In record.Resources
                        Dim resource As FileInfo = DataManagementController.GetResourceFileInfo(binaryDataDirPath, resourceItem.Value)
                        If (Not (resource.Exists)) Then
                            Dim missingResourceList As List(Of Integer) = Nothing
                            If (Not (missingResources.ContainsKey(record.ID))) Then
                                missingResourceList = New List(Of Integer)
                                missingResources.Add(record.ID, missingResourceList)
                            Else
                                missingResourceList = missingResources.Item(record.ID)
                            End If
                            missingResourceList.Add(resourceItem.Value.ID)
                        Else
                            resourceItem.Value.Exists = True
                            intNumberOfExistingResources += 1
                            displayer.NumberOfExistingResourceFiles = intNumberOfExistingResources
                            Result.TotalNumberOfExistingFiles += 1
                            Result.TotalFileSize += resource.Length
                            displayer.ExistingDataSize = Result.TotalFileSize
                        End If
                        ' Every resource checked advances the progress, with the same denominator
                        ' as the other file kinds.
                        intTotalNumberOfFilesVerified += 1
                        displayer.Progress = intTotalNumberOfFilesVerified * 100 / Result.TotalNumberOfFiles
                    Next
                End If
            Next
        End If
    End Sub

End Class

End Namespace

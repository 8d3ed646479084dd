' Manages the source video and subtitle files for one editing session. It takes its paths from
' CommandLineInfo, reads SRT text into a caller-supplied CvSubtitleSet, writes it back, and
' auto-saves it on a timer. The constructor runs Initialize, which resolves the video path, the
' subtitle path and the auto-save path. When the binary data flag is set, the video is first
' copied and decrypted into a temp file. Callers assign SubtitleData, then call
' LoadCurrentSubtitleData, which fills the set and records an MD5 stamp that SubtitleDataChanged
' later compares against. Every write goes through SaveSubtitleData, which stages the SRT in a
' temp file before copying it to the destination, and updates the library chapter row when the
' destination is the record's library path. Dispose stops the thread-pool auto-save wait, deletes
' the auto-save file and releases the temp-file controller.
Imports System.Threading
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

Imports ElvaRia.Components.CommonFolder
Imports FenviNor

Friend Class FileController
    Implements IDisposable

#Region " Fields "
    ''' <summary>
    ''' Set only in LoadVideoFile's plain-file branch; library and CLK records leave it at 0.
    ''' </summary>
    Private cntSrcVideoSeekingPosition As Int64 = 0
    ''' <summary>
    ''' Like the seeking position, this is filled only when the record has neither a chapter ID nor
    ''' a CLK source.
    ''' </summary>
    Private cntParentFormHandle As Int64 = 0
    ''' <summary>
    ''' Set by Dispose(Boolean); it lets the auto-save file be deleted only on the first explicit
    ''' dispose.
    ''' </summary>
    Private blDisposed As Boolean = False
    Private cntSrcVideoFilePath As String = String.Empty
    Private cntSrcSubtitleFilePath As String = String.Empty
    ''' <summary>
    ''' MD5 stamp of the subtitle rows taken at the last load or save; it is empty after
    ''' ClearSubtitleData or when the set had no rows. SubtitleDataChanged compares the live stamp
    ''' against this value.
    ''' </summary>
    Private cntSrcSubtitleDataStamp As String = String.Empty
    ''' <summary>
    ''' Built once by SetAutoSavedFilePath during construction; stays empty if that step failed,
    ''' which disables auto-save writes.
    ''' </summary>
    Private cntAutoSavedFilePath As String = String.Empty
    ''' <summary>
    ''' Passed as the state object of the registered wait; WaitForAutoSaveSignalOrTimeout ignores
    ''' it.
    ''' </summary>
    Private cntAutoSaveState As Object = New Object
    ''' <summary>
    ''' Created unsignaled and never set by this class, so the registered wait only ever completes
    ''' by timing out.
    ''' </summary>
    Private cntAutoSaveSignalHandle As AutoResetEvent = New AutoResetEvent(False)
    ''' <summary>
    ''' Nothing until StartAutoSaveProcess runs; each start replaces it after unregistering the
    ''' previous one.
    ''' </summary>
    Private cntAutoSaveRegWaitHandle As RegisteredWaitHandle = Nothing
    ''' <summary>
    ''' Shared with the caller by reference; loads refill this same instance instead of replacing
    ''' it, so it must be assigned before LoadCurrentSubtitleData can do anything.
    ''' </summary>
    Private cntDsSubtitleData As CvSubtitleSet = Nothing
    ''' <summary>
    ''' Supplies the decrypted video copy and the SRT staging files; it is disposed in Dispose,
    ''' after auto-save has been stopped.
    ''' </summary>
    Private ctrlTempFile As CvTempFileController = New CvTempFileController

#End Region

#Region " Properties "
    ''' <summary>
    ''' The getter turns a Nothing field into an empty string. The setter stores Path.GetFullPath of
    ''' the value, so a relative "clip.mp4" resolves against the current directory. Nothing or
    ''' whitespace-only values become empty, and an invalid path makes GetFullPath throw out of the
    ''' setter.
    ''' </summary>
    Friend Property SourceVideoPath() As String
        Get
            If cntSrcVideoFilePath Is Nothing Then
                cntSrcVideoFilePath = String.Empty
            End If
            Return cntSrcVideoFilePath
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                cntSrcVideoFilePath = String.Empty
            ElseIf Value.Trim.Length = 0 Then
                cntSrcVideoFilePath = String.Empty
            Else
                cntSrcVideoFilePath = Path.GetFullPath(Value)
            End If
        End Set
    End Property

    Public ReadOnly Property SourceVideoStartSeekingPostion() As Int64
        Get
            Return cntSrcVideoSeekingPosition
        End Get
    End Property

    Public ReadOnly Property ParentFormHandle() As Int64
        Get
            Return cntParentFormHandle
        End Get
    End Property

    ''' <summary>
    ''' The reference is stored as is; later loads and merges change the caller's object directly.
    ''' </summary>
    Friend Property SubtitleData() As CvSubtitleSet
        Get
            Return cntDsSubtitleData
        End Get
        Set(ByVal Value As CvSubtitleSet)
            cntDsSubtitleData = Value
        End Set
    End Property

    ''' <summary>
    ''' Same normalisation as SourceVideoPath: Nothing or blank becomes empty, and anything else
    ''' becomes a full path.
    ''' </summary>
    Friend Property SourceSubtitleFilePath() As String
        Get
            If cntSrcSubtitleFilePath Is Nothing Then
                cntSrcSubtitleFilePath = String.Empty
            End If
            Return cntSrcSubtitleFilePath
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                cntSrcSubtitleFilePath = String.Empty
            ElseIf Value.Trim.Length = 0 Then
                cntSrcSubtitleFilePath = String.Empty
            Else
                cntSrcSubtitleFilePath = Path.GetFullPath(Value)
            End If
        End Set
    End Property

    Friend ReadOnly Property AutoSavedFilePath() As String
        Get
            Return cntAutoSavedFilePath
        End Get
    End Property

    ''' <summary>
    ''' Return current record's subtitle path in library
    ''' </summary>
    Friend ReadOnly Property RecordSubtitleDataLibraryPath() As String
        Get
            ' A path is returned only for library records (ChapterID > 0). CLK records and lookup
            ' failures yield an empty string, which keeps SaveSubtitleData's delete and
            ' library-update branches from matching any real destination.
            Dim lpRecordSubtitleDataLibraryPath As String = String.Empty
            Dim lpCurrentCmdInfo As CommandLineInfo = Nothing
            Try
                lpCurrentCmdInfo = CommandLineInfo.GetCommandLineInfo()
                If lpCurrentCmdInfo.ChapterID > 0 Then
                    lpRecordSubtitleDataLibraryPath = lpCurrentCmdInfo.LibrarySubtitleFilePath
                End If
                Return lpRecordSubtitleDataLibraryPath
            Catch ex As System.Threading.ThreadAbortException
                ' Thread aborts are rethrown so they are not logged as ordinary errors; every
                ' method below repeats this pattern.
                Throw ex
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Error occurred while getting record subtitle data path in library.", "{C8132E1D-C226-4f99-9875-EE8136E7BCC5}")
                Return String.Empty
            End Try
        End Get
    End Property

#End Region

#Region " Methods "

#Region " Private Methods "

    ''' <summary>
    ''' Initialize runs here, so CommandLineInfo must already hold the session's arguments when the
    ''' controller is constructed.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Initialize()
    End Sub

    ''' <summary>
    ''' The auto-save file is deleted only on the first call with disposing True. Stopping the
    ''' auto-save wait and disposing the temp-file controller run on every call.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.blDisposed Then
            If disposing Then
                ' Deletion happens only here, so if Dispose never runs, the auto-save file stays
                ' at AutoSavedFilePath.
                Me.DeleteAutoSaveFile()
            End If
        End If
        ' Stops further timer callbacks before the temp-file controller that staged their output
        ' is disposed.
        Me.StopAutoSaveProcess()
        If Me.ctrlTempFile IsNot Nothing Then
            Me.ctrlTempFile.Dispose()
        End If
        Me.blDisposed = True
    End Sub 'Dispose

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub 'Dispose

    ''' <summary>
    ''' Each step catches and logs its own errors, so a failed video load does not stop the subtitle
    ''' path or auto-save path from being set.
    ''' </summary>
    Private Sub Initialize()
        Try
            Me.LoadVideoFile()
            Me.LoadSubtitleFilePath()
            Me.SetAutoSavedFilePath()
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while initializing file controller.", "{149215E9-FFF6-4f92-ABAE-066FEEA19D43}")
        End Try
    End Sub

    ''' <summary>
    ''' Three cases. A library or CLK record with binary data gets a temp copy carrying the source's
    ''' extension, decrypted in place, and the temp path is used. A library or CLK record without
    ''' binary data uses SourceFilePath directly. A plain file also takes the seek position and
    ''' parent form handle. The field is written directly, so GetFullPath is not applied.
    ''' </summary>
    Private Sub LoadVideoFile()
        Dim lpTmpVidePath As String = String.Empty
        Dim lpCurrentCmdInfo As CommandLineInfo = Nothing
        Dim ctrlFileCopier As CvFileCopier = Nothing
        Dim ctrlCrypto As CvCrypto = Nothing

        'Find video file path
        Try
            lpCurrentCmdInfo = CommandLineInfo.GetCommandLineInfo()
            ' A record counts as library or CLK if it has a chapter ID or a CLK source; both
            ' conditions are evaluated.
            If lpCurrentCmdInfo.ChapterID > 0 Or lpCurrentCmdInfo.SourceCLK IsNot Nothing Then
                If lpCurrentCmdInfo.BinaryDataAvailable Then
                    ctrlFileCopier = New CvFileCopier
                    ctrlCrypto = New CvCrypto
                    lpTmpVidePath = Me.ctrlTempFile.GetTempFile(Path.GetExtension(lpCurrentCmdInfo.SourceFilePath), True)
                    If File.Exists(lpCurrentCmdInfo.SourceFilePath) Then
                        ctrlFileCopier.CopyFile(lpCurrentCmdInfo.SourceFilePath, lpTmpVidePath, True)
                        ' Decryption works on the temp copy only, so the source file is never
                        ' modified.
                        ctrlCrypto.DecryptFile(lpTmpVidePath)
                        Me.cntSrcVideoFilePath = lpTmpVidePath
                    Else
                        ' Thrown into the catch below and only logged, so cntSrcVideoFilePath
                        ' stays empty and the session opens without a video path.
                        Throw New FileNotFoundException(lpCurrentCmdInfo.SourceFilePath)
                    End If
                Else
                    Me.cntSrcVideoFilePath = lpCurrentCmdInfo.SourceFilePath
                End If
            Else
                Me.cntSrcVideoFilePath = lpCurrentCmdInfo.SourceFilePath
                Me.cntSrcVideoSeekingPosition = lpCurrentCmdInfo.StartSeekingPosition
                Me.cntParentFormHandle = lpCurrentCmdInfo.ParentFormHandle
            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while loading the source video file.", "{6AFDB326-8FB5-47a2-AC9E-C7C7E8CF8D59}")
        Finally
            ' Helpers are disposed on every path, including the missing-file case.
            If ctrlCrypto IsNot Nothing Then ctrlCrypto.Dispose()
            If ctrlFileCopier IsNot Nothing Then ctrlFileCopier.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Library and CLK records take LibrarySubtitleFilePath; plain files take SubtitleFilePath. A
    ''' CLK record with no chapter ID therefore loads the library path here, even though
    ''' RecordSubtitleDataLibraryPath reports empty for it.
    ''' </summary>
    Private Sub LoadSubtitleFilePath()
        Dim lpSrcSubtitleFilePath As String = String.Empty
        Dim lpCurrentCmdInfo As CommandLineInfo = Nothing
        Dim lpForceToLoadSubtitleFilePath As String = String.Empty
        Try
            lpCurrentCmdInfo = CommandLineInfo.GetCommandLineInfo()
            If lpCurrentCmdInfo.ChapterID > 0 Or lpCurrentCmdInfo.SourceCLK IsNot Nothing Then
                Me.cntSrcSubtitleFilePath = lpCurrentCmdInfo.LibrarySubtitleFilePath
            Else
                Me.cntSrcSubtitleFilePath = lpCurrentCmdInfo.SubtitleFilePath
            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while loading subtitle file path.", "{FF1299A5-DDDF-4593-ADBC-A513747733FC}")
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing, and leaves the stamp untouched, when the path is empty, SubtitleData is
    ''' Nothing or the file is missing. After a load, the stamp matches the new rows, so
    ''' SubtitleDataChanged returns False until the user edits them.
    ''' </summary>
    Friend Sub LoadCurrentSubtitleData()
        Try
            If Not Me.cntSrcSubtitleFilePath Is Nothing Then
                If Me.cntSrcSubtitleFilePath.Length > 0 Then
                    If Not Me.cntDsSubtitleData Is Nothing Then
                        If File.Exists(Me.cntSrcSubtitleFilePath) Then
                            ' The set is passed by value, but it is a reference type, so
                            ' LoadSubtitleData clears and refills the caller's own instance.
                            Me.LoadSubtitleData(Me.cntDsSubtitleData, Me.cntSrcSubtitleFilePath)
                            Me.cntSrcSubtitleDataStamp = Me.GetSubtitleDataStamp(Me.cntDsSubtitleData)
                        End If
                    End If
                End If
            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while loading current subtitle data." + vbCrLf + "File: " + Me.cntSrcSubtitleFilePath, "{186A4B99-238C-45ac-A3D0-52755F758DFE}")
        End Try
    End Sub

    ''' <summary>
    ''' With an empty source path, the overload below returns without writing, for example after
    ''' ClearSubtitleData.
    ''' </summary>
    Friend Sub SaveCurrentSubtitleData()
        Try
            Me.SaveCurrentSubtitleData(Me.cntSrcSubtitleFilePath)
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while saving current subtitle data.", "{00F4C2DB-F2DB-46aa-8431-86AFDBC51AE1}")
        End Try
    End Sub

    ''' <summary>
    ''' On success the stamp is refreshed for any destination, so after saving to another file
    ''' SubtitleDataChanged reports False while SourceSubtitleFilePath still names the old file. If
    ''' SaveSubtitleData throws, it logs once there and once here, and the stamp stays old.
    ''' </summary>
    Friend Sub SaveCurrentSubtitleData(ByVal lpDesFilePath As String)
        Try
            If lpDesFilePath Is Nothing Then Exit Sub
            If lpDesFilePath.Length = 0 Then Exit Sub
            Me.SaveSubtitleData(Me.cntDsSubtitleData, lpDesFilePath)
            Me.cntSrcSubtitleDataStamp = Me.GetSubtitleDataStamp(Me.cntDsSubtitleData)
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while saving current subtitle data." + vbCrLf + "Destination Path: " + lpDesFilePath, "{B5BA99B7-5C43-46f1-B531-4B7AA01396D4}")
        End Try
    End Sub

    ''' <summary>
    ''' Parses the given SRT and merges its rows into the current set without refreshing the stamp,
    ''' so added rows make SubtitleDataChanged return True. A missing path, a missing file or a
    ''' Nothing SubtitleData is only logged, and the set is left as it was.
    ''' </summary>
    Friend Sub AppendSubtitleData(ByVal lpNewSubtitleFilePath As String)
        Dim dsSubtitleData As CvSubtitleSet = Nothing
        Try
            If lpNewSubtitleFilePath Is Nothing Then Throw New NullReferenceException("Subtitle data file is not provided.")
            If lpNewSubtitleFilePath.Length = 0 Then Throw New NullReferenceException("Subtitle data path is not provided.")
            If Not File.Exists(lpNewSubtitleFilePath) Then Throw New FileNotFoundException("Cannot find subtitle data file." + lpNewSubtitleFilePath)
            dsSubtitleData = Me.GetSubtitleFileData(lpNewSubtitleFilePath)
            Me.cntDsSubtitleData.Merge(dsSubtitleData)
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while appending new subtitle data.", "{BD4822D5-57B8-4f0a-B7C1-3335179BC66E}")
        End Try
    End Sub

    ''' <summary>
    ''' Both the stamp and the stamp of an empty set are empty, so SubtitleDataChanged returns False
    ''' right after clearing. Because the path is emptied too, a following SaveCurrentSubtitleData()
    ''' writes nothing.
    ''' </summary>
    Friend Sub ClearSubtitleData()
        Try
            If Me.cntDsSubtitleData IsNot Nothing Then
                Me.cntDsSubtitleData.Clear()
            End If
            Me.cntSrcSubtitleDataStamp = String.Empty
            Me.cntSrcSubtitleFilePath = String.Empty
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while clearing subtitle data.", "{9BAB75BB-5E03-4f66-9F26-453D3DF20E76}")
        End Try
    End Sub

    ''' <summary>
    ''' Export current subtitle data to record's subtitle data path in library
    ''' </summary>
    Friend Sub ExportCurrentSubtitleDataToLibrary()
        ' Writes only for library records. An empty set deletes the library file, via
        ' SaveSubtitleData's zero-row branch, and marks the chapter as having no subtitle. The
        ' stamp is not refreshed here, unlike SaveCurrentSubtitleData.
        Dim lpLibrarySubtitleFilePath As String = String.Empty
        Try
            lpLibrarySubtitleFilePath = Me.RecordSubtitleDataLibraryPath
            If lpLibrarySubtitleFilePath.Length > 0 Then
                Me.SaveSubtitleData(Me.cntDsSubtitleData, lpLibrarySubtitleFilePath)
            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while saving current subtitle data to library." + vbCrLf + "Subtitle File Path in Library: " + lpLibrarySubtitleFilePath, "{2284245E-021F-41ee-A6CD-38ED240895A5}")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the library subtitle file as it currently is on disk, not the in-memory rows, so any
    ''' unsaved edits are not part of the backup. A Nothing backup path fails at its Length check
    ''' and is logged.
    ''' </summary>
    Friend Sub BackupCurrentRecordLibrarySubtitleData(ByVal lpFileBackupPath As String)
        Dim lpRecordSubtitleDataLibraryPath As String = String.Empty
        Dim ctrlFileCopier As CvFileCopier = Nothing
        Try
            lpRecordSubtitleDataLibraryPath = Me.RecordSubtitleDataLibraryPath
            ' Both preconditions are logged with a Nothing exception and end the call without
            ' copying.
            If lpFileBackupPath.Length = 0 Then
                CvLog.RecordMessage(Nothing, "File backup path is not provided.", "{CE0E861F-9797-462b-8329-94497FF74E4D}")
                Exit Sub
            End If
            If lpRecordSubtitleDataLibraryPath.Length = 0 Then
                CvLog.RecordMessage(Nothing, "Cannot find record's library subtitle data path.", "{4CEF2DC7-5E3F-439c-9775-B1A976C1D8D0}")
                Exit Sub
            End If
            ctrlFileCopier = New CvFileCopier
            ctrlFileCopier.CopyFile(lpRecordSubtitleDataLibraryPath, lpFileBackupPath, True)
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while saving current record library subtitle data to another location." + vbCrLf + _
                    "New Location: " + lpFileBackupPath + vbCrLf + _
                    "Library Subtitle Data Path: " + lpRecordSubtitleDataLibraryPath, "{46835C76-9746-4d84-AEA5-C43DD28E5CA6}")
        Finally
            If ctrlFileCopier IsNot Nothing Then ctrlFileCopier.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the stamp and compares it case-sensitively with the saved one. For example,
    ''' editing one cue's text changes the MD5, so the result is True. Any failure also returns
    ''' True, so callers treat an unknown state as unsaved.
    ''' </summary>
    Friend Function SubtitleDataChanged() As Boolean
        Dim blResult As Boolean = False
        Dim lpCurrentSubtitleDataStamp As String = String.Empty
        Try
            lpCurrentSubtitleDataStamp = Me.GetSubtitleDataStamp(Me.cntDsSubtitleData)
            If String.Compare(Me.cntSrcSubtitleDataStamp, lpCurrentSubtitleDataStamp, False) = 0 Then
                blResult = False
            Else
                blResult = True
            End If
            Return blResult
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while the subtitle data is changed or not.", "{16BFEA2C-FC3F-4545-8D6E-0649DF8F2A00}")
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Only a positive chapter ID counts; a CLK record returns False here.
    ''' </summary>
    Friend Function RecordFromLibrary() As Boolean
        Dim blResult As Boolean = False
        Dim lpCurrentCmdInfo As CommandLineInfo = Nothing
        Try
            lpCurrentCmdInfo = CommandLineInfo.GetCommandLineInfo()
            If lpCurrentCmdInfo.ChapterID > 0 Then
                blResult = True
            End If
            Return blResult
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while checking whether or not the record is from library.", "{59BC5361-02F3-458d-867F-CC5C69ECEB36}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Return whether or not record is from working folder
    ''' </summary>
    Friend Function IsRecordFromCLK() As Boolean
        ' Tests only SourceCLK, so a record can report True here and True from RecordFromLibrary
        ' at the same time; a missing command-line object gives False.
        Dim blResult As Boolean = False
        Dim lpCurrentCmdInfo As CommandLineInfo = Nothing
        Try
            lpCurrentCmdInfo = CommandLineInfo.GetCommandLineInfo()
            If Not lpCurrentCmdInfo Is Nothing Then
                If lpCurrentCmdInfo.SourceCLK IsNot Nothing Then
                    blResult = True
                End If
            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while checking whether or not the record is from working folder.", "{3C355E33-25E6-4817-B9DC-286D5985F48C}")
        End Try
        Return blResult
    End Function

    ''' <summary>
    ''' Get the record title
    ''' </summary>
    ''' <remarks>{Main Title, Sub Title, SubTitle}</remarks>
    Friend Function GetRecordTitle() As List(Of String)
        ' Returns {category, title, chapter} or fewer entries. CLK records take their titles from
        ' the CLK object without touching the database. Library records walk chapter ID to video
        ' ID to category ID, and a value of 0 or less at either lookup returns an empty list. An
        ' exception part-way returns whatever titles were already added.
        Dim lpRecordMainTitle As String = Nothing
        Dim lpRecordSubTitle As String = Nothing
        Dim lpRecordTheSubTitle As String = Nothing
        Dim intCategoryID As Integer = 0
        Dim intVideoID As Integer = 0
        Dim lpCurrentCmdLine As CommandLineInfo = Nothing
        Dim ctrlElvaRia As ElvaRiaVideo = Nothing
        Dim recordChapter As ElvaRiaVideo.CV_VideoChaptersRow = Nothing
        Dim ctrlDatabase As Database = Nothing
        Dim lpResult As List(Of String) = Nothing
        Dim lpCommand As String = String.Empty
        Try
            lpResult = New List(Of String)
            lpCurrentCmdLine = CommandLineInfo.GetCommandLineInfo()
            ' The CLK branch is checked first, so a record carrying both a CLK source and a
            ' chapter ID gets CLK titles.
            If lpCurrentCmdLine.SourceCLK IsNot Nothing Then
                lpResult.Add(Me.ParseCategoryName(lpCurrentCmdLine.SourceCLK.BaseUrl))
                lpResult.Add(lpCurrentCmdLine.SourceCLK.Title)
                lpResult.Add(Me.GetCLKChapterTitle(lpCurrentCmdLine.SourceCLK, lpCurrentCmdLine.CLKChapterChecksum))
                Return lpResult
            End If
            If lpCurrentCmdLine.ChapterID <= 0 Then
                Return lpResult
            End If
            ctrlElvaRia = New ElvaRiaVideo
            ' Only single rows of each table are filled, so constraints are turned off to keep
            ' partial tables from raising errors.
            ctrlElvaRia.EnforceConstraints = False
            ctrlDatabase = New Database(lpCurrentCmdLine.LibraryDatabaseFilePath)
            lpCommand = "SELECT VideoID From {0} WHERE ID = {1}"
            lpCommand = String.Format(lpCommand, ctrlElvaRia.CV_VideoChapters.TableName, lpCurrentCmdLine.ChapterID)
            intVideoID = ctrlDatabase.ExecuteScalar(lpCommand)
            If intVideoID <= 0 Then
                Return lpResult
            End If
            lpCommand = "SELECT CategoryID From {0} WHERE ID = {1}"
            lpCommand = String.Format(lpCommand, ctrlElvaRia.CV_Videos.TableName, intVideoID)
            intCategoryID = ctrlDatabase.ExecuteScalar(lpCommand)
            If intCategoryID <= 0 Then
                Return lpResult
            End If
            lpCommand = "SELECT * FROM {0} WHERE ID = " & intCategoryID
            lpCommand = String.Format(lpCommand, ctrlElvaRia.CV_Categories.TableName, intCategoryID)
            ' Categories, videos and chapters are filled into one dataset so the chapter row's
            ' typed parent accessors reach the video and category rows used below.
            ctrlDatabase.Fill(ctrlElvaRia, ctrlElvaRia.CV_Categories.TableName, lpCommand)
            lpCommand = "SELECT * FROM {0} WHERE ID = " & intVideoID
            lpCommand = String.Format(lpCommand, ctrlElvaRia.CV_Videos.TableName, lpCommand)
            ctrlDatabase.Fill(ctrlElvaRia, ctrlElvaRia.CV_Videos.TableName, lpCommand)
            lpCommand = "SELECT * FROM {0} WHERE ID = " & lpCurrentCmdLine.ChapterID
            lpCommand = String.Format(lpCommand, ctrlElvaRia.CV_VideoChapters.TableName, lpCommand)
            ctrlDatabase.Fill(ctrlElvaRia, ctrlElvaRia.CV_VideoChapters.TableName, lpCommand)
            ' A chapter ID that matches no row leaves the list empty.
            If ctrlElvaRia.CV_VideoChapters.Rows.Count > 0 Then
                recordChapter = ctrlElvaRia.CV_VideoChapters.Rows(0)
                With recordChapter
                    lpResult.Add(.CV_VideosRow.CV_CategoriesRow.CategoryTitle)
                    lpResult.Add(.CV_VideosRow.VideoTitle)
                    lpResult.Add(.ChapterTitle)
                End With
            End If
            Return lpResult
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while getting record title.", "{0D31FFC2-1105-45aa-918D-CDA69C693292}")
            Return lpResult
        Finally
            ' Both helpers are disposed on every return path, including the early empty-list
            ' returns.
            If ctrlDatabase IsNot Nothing Then ctrlDatabase.Dispose()
            If ctrlElvaRia IsNot Nothing Then ctrlElvaRia.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes the directory part of the base URL and matches its last backslash-separated segment
    ''' case-insensitively. For example, "C:\Data\DVR\item.clk" gives directory "C:\Data\DVR",
    ''' segment "DVR", and the label "Digital Video Recorder". Unmatched segments, or a failure such
    ''' as a Nothing URL, return "Unknown".
    ''' </summary>
    Private Function ParseCategoryName(ByVal clkBaseUrl As String) As String
        Dim lpResult As String = "Unknown"
        Dim lpTmp As String = String.Empty
        Dim lpLastSpt As String = String.Empty
        Dim intSpt As Integer
        Try
            lpTmp = Path.GetDirectoryName(clkBaseUrl)
            intSpt = lpTmp.LastIndexOf("\")
            If intSpt >= 0 Then
                lpLastSpt = lpTmp.Substring(intSpt + 1)
            End If
            Select Case lpLastSpt.ToLower
                Case "247"
                    lpResult = "ElvaRia 24-7"
                    Exit Select
                Case "dvr"
                    lpResult = "Digital Video Recorder"
                    Exit Select
                Case "mediastore"
                    lpResult = "Curriculum Library Updates"
                    Exit Select
                Case "exchange"
                    lpResult = "ElvaRia Exchange"
                    Exit Select
                Case "workspace"
                    lpResult = "ElvaRia Workspaces"
                    Exit Select
            End Select
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while parsing working folder name.", "{C7AF9D41-FC29-4723-A492-B4E065A0517D}")
        End Try
        Return lpResult
    End Function

    ''' <summary>
    ''' Linear search by checksum with case ignored; the first match wins, and no match returns
    ''' "Unknown".
    ''' </summary>
    Private Function GetCLKChapterTitle(ByRef clk As CLK, ByVal clkChapterChecksum As String) As String
        Dim lpResult As String = "Unknown"
        Try
            For Each eachChapter As CLKChapter In clk.Chapters
                If String.Compare(eachChapter.Checksum, clkChapterChecksum, True) = 0 Then
                    lpResult = eachChapter.Title
                    Exit For
                End If
            Next
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while parsing chapter title.", "{7257678F-502F-41DF-AF99-AAEEFDA2539E}")
        End Try
        Return lpResult
    End Function

    ''' <summary>
    ''' A Nothing parse result, which GetSubtitleFileData returns on a missing path or file, leaves
    ''' the destination untouched. Otherwise the file's rows replace the destination's rows inside a
    ''' BeginInit/EndInit bracket.
    ''' </summary>
    Private Sub LoadSubtitleData(ByVal lpDsDesSubtile As CvSubtitleSet, ByVal lpSrcFilePath As String)
        Dim lpTmpSubtitleSet As CvSubtitleSet = Nothing
        Try

            'Get subtitle file data
            lpTmpSubtitleSet = Me.GetSubtitleFileData(lpSrcFilePath)
            If lpTmpSubtitleSet Is Nothing Then
                Exit Sub
            End If

            'Fill the data to destination data set
            If lpDsDesSubtile Is Nothing Then
                lpDsDesSubtile = New CvSubtitleSet
            Else
                lpDsDesSubtile.BeginInit()
                ' Clearing first makes a load replace the existing rows; AppendSubtitleData is the
                ' path that adds to them.
                lpDsDesSubtile.Clear()
                lpDsDesSubtile.CvSubtitleItem.Merge(lpTmpSubtitleSet.CvSubtitleItem)
                ' Loaded rows are marked Unchanged, so later change tracking starts from the
                ' file's content.
                lpDsDesSubtile.AcceptChanges()
                lpDsDesSubtile.EndInit()
            End If

        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while loading subtitle file data.", "{EA58B463-FF95-488b-9BEF-9A7D648FFAF7}")
        End Try
    End Sub

    ''' <summary>
    ''' Writes SRT text to a temp file, then copies it to the destination; failures are logged and
    ''' rethrown, so callers decide whether to stop. For example, a row with start "00:00:01.500",
    ''' end "00:00:03.000" and content "Hi" is written as "1", "00:00:01,500 --&gt; 00:00:03,000",
    ''' "Hi", and then a blank line.
    ''' </summary>
    Private Sub SaveSubtitleData(ByVal lpDsSrcSubtitle As CvSubtitleSet, ByVal lpDesFilePath As String)
        Dim blOnlyOneCharFound As Boolean = False
        Dim ctrlFileCopier As CvFileCopier = Nothing
        Dim lpTmpFilePath As String = String.Empty
        Dim strmSrcSubData As FileStream = Nothing
        Dim strwSrcSubData As StreamWriter = Nothing
        Try

            'Check the source subtitle data
            If lpDsSrcSubtitle Is Nothing Then Throw New NullReferenceException("Source data is empty")
            ' AcceptChanges removes rows marked Deleted from Rows; reading fields from those rows
            ' would otherwise throw during the loop.
            lpDsSrcSubtitle.AcceptChanges()

            'Check the destination subtitle file path
            If lpDesFilePath.Length = 0 Then Throw New NullReferenceException("Destination subtitle file path is not provided.")

            'Save to temp file
            Try
                ' Staging in a temp file means a failure while writing leaves the destination
                ' untouched.
                lpTmpFilePath = ctrlTempFile.GetTempFile()
                strmSrcSubData = New FileStream(lpTmpFilePath, FileMode.Create)
                strwSrcSubData = New StreamWriter(strmSrcSubData)
                Dim i As Integer
                For i = 0 To lpDsSrcSubtitle.CvSubtitleItem.Rows.Count - 1
                    Dim tmpRow As CvSubtitleSet.CvSubtitleItemRow = Nothing
                    Dim strSplit() As String = Nothing
                    Dim j As Integer
                    tmpRow = lpDsSrcSubtitle.CvSubtitleItem.Rows(i)
                    ' Cues are renumbered by position from 1; any stored numbering is ignored.
                    strwSrcSubData.WriteLine(i + 1)

                    strwSrcSubData.WriteLine(tmpRow.StartTimeString.Replace(".", ",") + " --> " + tmpRow.EndTimeString.Replace(".", ","))
                    ' Content lines are trimmed and empty ones dropped. A blank line inside a cue
                    ' would end that cue early when GetSubtitleFileData reads the file back.
                    strSplit = tmpRow.Content.Split(vbCrLf)
                    For j = 0 To strSplit.Length - 1
                        Dim tmpChar As String = String.Empty
                        tmpChar = strSplit(j).Trim()
                        If tmpChar.Length > 0 Then strwSrcSubData.WriteLine(tmpChar)
                    Next
                    ' The blank line that closes each cue is what the reader uses to commit a row.
                    strwSrcSubData.WriteLine(String.Empty)
                Next
            Catch ex As System.Threading.ThreadAbortException
                Throw ex
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Error occurred while saving subtitle info to a tmp file", "{5D34B48D-E2F0-4b39-8306-58D5E8538BB9}")
                Throw
            Finally
                ' Closing here flushes the writer before the temp file is copied below.
                If strwSrcSubData IsNot Nothing Then strwSrcSubData.Close()
                If strmSrcSubData IsNot Nothing Then strmSrcSubData.Close()
            End Try

            'Copy temp file to destination file path
            If lpDsSrcSubtitle Is Nothing Then
            ElseIf lpDsSrcSubtitle.CvSubtitleItem.Rows.Count = 0 Then
                ' An empty set deletes the destination only when it is the library path; other
                ' destinations, such as the auto-save file, are left as they were. Attributes are
                ' reset first so a read-only file can still be deleted.
                If String.Compare(Me.RecordSubtitleDataLibraryPath, lpDesFilePath, True) = 0 And File.Exists(lpDesFilePath) Then
                    File.SetAttributes(lpDesFilePath, FileAttributes.Normal)
                    File.Delete(lpDesFilePath)
                End If
            ElseIf File.Exists(lpTmpFilePath) Then
                ctrlFileCopier = New CvFileCopier
                ctrlFileCopier.CopyFile(lpTmpFilePath, lpDesFilePath, True)
            End If

            'Update library data(if the path is in library)
            If String.Compare(Me.RecordSubtitleDataLibraryPath, lpDesFilePath, True) = 0 Then
                Me.UpdateLibraryDataInfo()
            End If

        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while saving subtitle file.", "{614358E9-AAC0-402e-90C9-26DFBAF8CF1B}")
            Throw
        Finally
            If ctrlFileCopier IsNot Nothing Then ctrlFileCopier.Dispose()
            If strwSrcSubData IsNot Nothing Then strwSrcSubData.Close()
            If strmSrcSubData IsNot Nothing Then strmSrcSubData.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads trimmed lines as a small state machine. The first non-blank line starts a new row and
    ''' its text is dropped; the next is the time line; further non-blank lines are content; and a
    ''' blank line commits the row. Precondition failures return Nothing. A failure while reading is
    ''' logged and the rows parsed so far are still returned.
    ''' </summary>
    Private Function GetSubtitleFileData(ByVal lpSubtitleFilePath As String) As CvSubtitleSet
        Dim dsSrcSubData As CvSubtitleSet = Nothing
        Dim strmSrcSubData As FileStream = Nothing
        Dim strrSrcSubData As StreamReader = Nothing
        Dim blTitleLineFound As Boolean = False
        Dim blTimeLineFound As Boolean = False
        Dim blContentLineFound As Boolean = False
        Dim rwSubItem As CvSubtitleSet.CvSubtitleItemRow = Nothing
        Try
            dsSrcSubData = New CvSubtitleSet
            If lpSubtitleFilePath Is Nothing Then Throw New NullReferenceException("Subtitle file path is empty.")
            If lpSubtitleFilePath.Length = 0 Then Throw New NullReferenceException("Subtitle file path is not provided.")
            If Not File.Exists(lpSubtitleFilePath) Then Throw New FileNotFoundException(lpSubtitleFilePath)

            'Read the data from the sub file
            Try
                dsSrcSubData = New CvSubtitleSet
                ' Rows are added with constraints off, so incomplete or duplicate values do not
                ' abort the parse.
                dsSrcSubData.EnforceConstraints = False
                strmSrcSubData = New FileStream(lpSubtitleFilePath, FileMode.Open)
                strrSrcSubData = New StreamReader(strmSrcSubData)
                While Not strrSrcSubData.EndOfStream
                    Dim strLine As String = String.Empty
                    Dim strSplit() As String = Nothing
                    Dim tsTS As TimeSpan = Nothing
                    Try
                        strLine = strrSrcSubData.ReadLine()
                        If Not strLine Is Nothing Then
                            strLine = strLine.Trim
                            If strLine.Length = 0 Then
                                ' A cue is committed on a blank line that follows both
                                ' its index line and its time line. Blank lines anywhere else
                                ' are skipped, so extra blank lines between cues do no harm.
                                If blTitleLineFound And blTimeLineFound And Not blContentLineFound Then
                                    blContentLineFound = True
                                    dsSrcSubData.CvSubtitleItem.AddCvSubtitleItemRow(rwSubItem)
                                    blTitleLineFound = False
                                    blTimeLineFound = False
                                    blContentLineFound = False
                                End If
                            ElseIf Not blTitleLineFound Then
                                blTitleLineFound = True
                                ' The index text is not stored; SaveSubtitleData renumbers the
                                ' cues when writing.
                                rwSubItem = dsSrcSubData.CvSubtitleItem.NewCvSubtitleItemRow
                            ElseIf Not blTimeLineFound Then
                                blTimeLineFound = True
                                ' For example, "00:00:01,500 --> 00:00:03,000" becomes
                                ' "00:00:01.500   00:00:03.000". After splitting on spaces, the
                                ' empty pieces are skipped, the first time goes to StartTime and
                                ' the second to EndTime, both as ticks. This relies on a new row's
                                ' time strings reading as empty until set, and any further tokens
                                ' are ignored.
                                strLine = strLine.Replace("-->", " ")
                                'Sometimes subtitle file may use "." and "," to seperate the hour/minute/s/ms
                                strLine = strLine.Replace(",", ".")
                                strSplit = strLine.Split(" ")
                                For i As Int32 = 0 To strSplit.Length - 1
                                    Dim tmpSatr As String = String.Empty
                                    tmpSatr = strSplit(i).Trim
                                    If tmpSatr.Length = 0 Then
                                    ElseIf rwSubItem.StartTimeString.Length = 0 Then
                                        tsTS = CvConverter.ConvertToTimeSpan(tmpSatr)
                                        rwSubItem.StartTime = tsTS.Ticks
                                    ElseIf rwSubItem.EndTimeString.Length = 0 Then
                                        tsTS = CvConverter.ConvertToTimeSpan(tmpSatr)
                                        rwSubItem.EndTime = tsTS.Ticks
                                    End If
                                Next
                            ElseIf Not blContentLineFound Then
                                ' Multi-line cue text is joined with CRLF, which SaveSubtitleData
                                ' splits again when writing.
                                If rwSubItem.Content.Length > 0 Then
                                    rwSubItem.Content += vbCrLf + strLine
                                Else
                                    rwSubItem.Content = strLine
                                End If
                            End If
                        End If
                    Catch ex As System.Threading.ThreadAbortException
                        Throw ex
                    Catch ex As Exception
                        ' A bad line is logged and skipped. For example, an unparseable time
                        ' leaves that time unset, and the row is still committed at the next blank
                        ' line.
                        CvLog.RecordMessage(ex, "Error occurred while parsing the srt file.", "{316C3FDF-8E13-4eec-BA06-B5544D98A678}")
                    End Try
                End While
                ' The cue still being read at the end of the file is added too: often no blank line follows it.
                If blTitleLineFound And blTimeLineFound Then dsSrcSubData.CvSubtitleItem.AddCvSubtitleItemRow(rwSubItem)
                ' Parsed rows are marked Unchanged before the set is returned.
                dsSrcSubData.AcceptChanges()
            Catch ex As System.Threading.ThreadAbortException
                Throw ex
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Error occurred while parsing SRT file." + vbCrLf + "File: " + lpSubtitleFilePath, "{F4BACA88-CA96-41ad-934A-C92827195C07}")
            Finally
                If strrSrcSubData IsNot Nothing Then strrSrcSubData.Close()
                If strmSrcSubData IsNot Nothing Then strmSrcSubData.Close()
            End Try

            Return dsSrcSubData
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while getting subtitle file data." + vbCrLf + "Path: " + lpSubtitleFilePath, "{8EE01DDB-3803-4c4c-822E-87CB6A59C435}")
            Return Nothing
        Finally
            If strrSrcSubData IsNot Nothing Then strrSrcSubData.Close()
            If strmSrcSubData IsNot Nothing Then strmSrcSubData.Close()
        End Try
    End Function

    ''' <summary>
    ''' Concatenates StartTime, EndTime and Content of each row in table order, then hashes the
    ''' result with Md5CalcStr. For example, rows (10000000, 30000000, "Hi") produce the seed
    ''' "1000000030000000Hi". Reordering rows changes the stamp. A Nothing or empty set returns an
    ''' empty string, and so does any failure.
    ''' </summary>
    Private Function GetSubtitleDataStamp(ByVal lpDsSubtitle As CvSubtitleSet) As String
        Dim lpResult As String = String.Empty
        Dim lpStampSeeds As String = String.Empty
        Dim ctrlCalculator As CvCalculator = Nothing
        Try
            'Check the subtitle set variables
            If lpDsSubtitle Is Nothing Then
                lpResult = String.Empty
                Return lpResult
            ElseIf lpDsSubtitle.CvSubtitleItem.Rows.Count = 0 Then
                lpResult = String.Empty
                Return lpResult
            End If

            'Generate the seeds
            ctrlCalculator = New CvCalculator
            For Each eachRow As CvSubtitleSet.CvSubtitleItemRow In lpDsSubtitle.CvSubtitleItem.Rows
                Try
                    ' A row whose fields throw is logged and left out of the seed, while the other
                    ' rows still count.
                    lpStampSeeds &= eachRow.StartTime
                    lpStampSeeds &= eachRow.EndTime
                    lpStampSeeds += eachRow.Content
                Catch ex As System.Threading.ThreadAbortException
                    Throw ex
                Catch ex As Exception
                    CvLog.RecordMessage(ex, "Error occurred while getting subtitle stamp seed.", "{2B341166-C192-4ec4-940B-78175F5D7718}")
                End Try
            Next

            'Do subtitle Md5 sum
            If lpStampSeeds.Length > 0 Then
                lpResult = ctrlCalculator.Md5CalcStr(lpStampSeeds)
            End If
            Return lpResult
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while setting subtitle file stamp.", "{24359099-C26D-4177-9812-B598D98BF42A}")
            Return String.Empty
        Finally
            If ctrlCalculator IsNot Nothing Then ctrlCalculator.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Loads the chapter row for the current ChapterID and sets SubtitleAvailable to 0 or 1 from
    ''' the live set's row count, then writes it back with Update. It reads cntDsSubtitleData rather
    ''' than the set passed to SaveSubtitleData; every call site shown passes that same field. If
    ''' the set is Nothing, the row is left unmodified.
    ''' </summary>
    Private Sub UpdateLibraryDataInfo()
        Dim lpCommand As String = String.Empty
        Dim lpCurrentCtrlInfo As CommandLineInfo = Nothing
        Dim ctrlElvaRia As ElvaRiaVideo = Nothing
        Dim ctrlDatabase As Database = Nothing
        Dim rwChapter As ElvaRiaVideo.CV_VideoChaptersRow = Nothing
        Try
            lpCurrentCtrlInfo = CommandLineInfo.GetCommandLineInfo()
            ctrlElvaRia = New ElvaRiaVideo
            ctrlElvaRia.EnforceConstraints = False
            ctrlDatabase = New Database(lpCurrentCtrlInfo.LibraryDatabaseFilePath)
            lpCommand = "SELECT * FROM {0} WHERE ID = {1} "
            lpCommand = String.Format(lpCommand, ctrlElvaRia.CV_VideoChapters.TableName, lpCurrentCtrlInfo.ChapterID)
            ctrlDatabase.Fill(ctrlElvaRia, ctrlElvaRia.CV_VideoChapters.TableName, lpCommand)
            If ctrlElvaRia.CV_VideoChapters.Rows.Count > 0 Then
                rwChapter = ctrlElvaRia.CV_VideoChapters.Rows(0)
                If Me.cntDsSubtitleData Is Nothing Then
                ElseIf Me.cntDsSubtitleData.CvSubtitleItem.Rows.Count = 0 Then
                    rwChapter.SubtitleAvailable = 0
                Else
                    rwChapter.SubtitleAvailable = 1
                End If
                ctrlDatabase.Update(ctrlElvaRia, ctrlElvaRia.CV_VideoChapters.TableName)
            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating the library record info." + vbCrLf + "Subtitle File Path: " + Me.cntSrcSubtitleFilePath, "{640112A7-E537-4a52-819F-5E0960670145}")
        Finally
            If ctrlDatabase IsNot Nothing Then ctrlDatabase.Dispose()
            If ctrlElvaRia IsNot Nothing Then ctrlElvaRia.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Start a 60 seconds routine to see whether or not we should save the data
    ''' </summary>
    Friend Sub StartAutoSaveProcess()
        ' Unregistering first keeps at most one registration active. With executeOnlyOnce False,
        ' the callback repeats every CvConstants.DEFAULT_AUTO_SAVE_INTERVAL on a thread-pool
        ' thread until StopAutoSaveProcess runs.
        Try
            Me.StopAutoSaveProcess()
            Me.cntAutoSaveRegWaitHandle = _
                System.Threading.ThreadPool.RegisterWaitForSingleObject(Me.cntAutoSaveSignalHandle, _
                New System.Threading.WaitOrTimerCallback(AddressOf Me.WaitForAutoSaveSignalOrTimeout), _
                Me.cntAutoSaveState, CvConstants.DEFAULT_AUTO_SAVE_INTERVAL, False)          'Autosave every 60 seconds
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while starting auto save process.", "{217FAEA5-88B4-422c-A9E8-FAE91AE539FE}")
        End Try
    End Sub

    ''' <summary>
    ''' Stop the routine to see whether or not should save the data
    ''' </summary>
    Friend Sub StopAutoSaveProcess()
        ' Unregister(Nothing) returns without waiting for a callback that is already running; the
        ' handle field is kept, so calling stop again is harmless.
        Try
            If Me.cntAutoSaveRegWaitHandle IsNot Nothing Then
                Me.cntAutoSaveRegWaitHandle.Unregister(Nothing)
            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while stopping auto save process.", "{5F9116A9-00E9-4c0e-86BE-6BFF203D072F}")
        End Try
    End Sub

    ''' <summary>
    ''' The attributes are reset to Normal first so a read-only auto-save file can still be deleted.
    ''' </summary>
    Private Sub DeleteAutoSaveFile()
        Try
            If File.Exists(Me.cntAutoSavedFilePath) Then
                File.SetAttributes(Me.cntAutoSavedFilePath, FileAttributes.Normal)
                File.Delete(Me.cntAutoSavedFilePath)
            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while deleting auto save file.", "{F2CD423F-D190-446d-8B9B-CDE714E4418B}")
        End Try
    End Sub

    Private Sub SetAutoSavedFilePath()
        Try
            ' The current directory is captured once at construction, so later directory changes
            ' do not move the file. TrimEnd prevents a doubled separator, for example "C:\Work\"
            ' plus the fixed name gives "C:\Work\~Auto Saved ... .srt".
            Me.cntAutoSavedFilePath = Environment.CurrentDirectory.TrimEnd(System.IO.Path.DirectorySeparatorChar) & _
                        System.IO.Path.DirectorySeparatorChar & "~Auto Saved ElvaRia Subtitle Editor Data.srt"
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while getting auto saved file path.", "{6415022D-52D9-4d16-AF8A-490320064A97}")
        End Try
    End Sub

    ''' <summary>
    ''' Saves only on timeout, with a non-Nothing set and a non-empty path. Because it goes through
    ''' SaveSubtitleData, an empty set writes nothing to the auto-save file. The stamp is not
    ''' refreshed, so SubtitleDataChanged is unaffected. Exceptions rethrown by SaveSubtitleData are
    ''' logged here.
    ''' </summary>
    Private Sub WaitForAutoSaveSignalOrTimeout(ByVal lpState As Object, ByVal blTimeout As Boolean)
        Try
            If blTimeout AndAlso (Not Me.cntDsSubtitleData Is Nothing And Me.cntAutoSavedFilePath.Length > 0) Then
                Me.SaveSubtitleData(Me.cntDsSubtitleData, Me.cntAutoSavedFilePath)
            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling WaitForAutoSaveSignalOrTimeout.", "{3C9D954C-8AB3-4bd1-BADA-6E243C59A3AE}")
        End Try
    End Sub

#End Region

#End Region

End Class

' Loads library records into the form's video grid and merges chapters back into the library, all
' as part of MainForm. RefreshVideos walks the category tree through AddVideos to rebuild
' VideoBindingList, then UpdateDataGridViewVideos rebinds the grid to it. Record counts come
' either straight from the database over OleDb or from a DirectLibraryDataSource, and
' InvalidVideos is subtracted from the video count in both paths. After a merge, AddVideoChapters
' stores and encrypts the merged file, rebuilds the remaining chapter records and marks the grid
' row. Merged rows are then dropped through RemoveAVideo, which marshals to the UI thread first.
Imports CaptureAndConvert
Imports DigitalVideoRecorder
Imports ElvaRia.Data.Local
Imports ElvaRia.Exchange.Components
Imports ElvaRia.Library.Components.Client.CvLibraryService
Imports ElvaRia.Library.Components.Client
Imports ElvaRia.Library.Components.Client.CvLibraryService.ServiceHandler
Imports System.IO

Imports ElvaRia.Components.MediaEditor.Driver
Imports ElvaRia.Components.MediaEditor.Srt
Imports ElvaRia.Components.MediaEditor.VideoPreProcessor
Imports ZalroNex
Imports ElvaRia.Components.MediaEditor
Imports CalbeVex
Imports ElvaRia.Base

Partial Public Class MainForm
    Inherits Form
    Implements IServiceProvider
    Implements ElvaRia.Components.MediaEditor.IProgressMonitor

    ' Data Path

    Protected VideoBindingList As List(Of CVVideoBinding)

    ''' <summary>
    ''' Running count of videos merged in this session. AddVideoChapters increments it and shows it
    ''' in lblVideoNumberMergedValue.
    ''' </summary>
    Protected numberOfVideoMerged As Integer

    ''' <summary>
    ''' Returns Nothing only if the exception happens before the package is created, for example
    ''' when GetService fails. If ReadLibraryRecord throws, the partly read package is still
    ''' returned, so callers cannot rely on a non-Nothing result being fully loaded.
    ''' </summary>
    Private Function LoadClkPackageData(recordId As Integer) As FenviNor.ClkPackage
        Dim newPackage As FenviNor.ClkPackage = Nothing

        Try
            Dim ds As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()

            newPackage = New FenviNor.ClkPackage
            newPackage.ReadLibraryRecord(recordId, ds)

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while loading the CLK package.", "{D482DD19-3B9C-4057-9957-5A9302812089}")
        End Try

        Return newPackage
    End Function

    ''' <summary>
    ''' Returns chapter IDs for a video and audio numbers for an audio object. Any other type
    ''' gives an empty list.
    ''' </summary>
    Private Function GetSelectedChapterIds(clkPkg As FenviNor.ClkPackage) As List(Of Integer)
        Dim selectedChapterIds As New List(Of Integer)()
        ' Default is all.
        If clkPkg.Package_Type = FenviNor.ClkPackage.ObjectType.Video Then
            ' IDs are added in the order of the package's Chapters list.
            clkPkg.Chapters.ForEach(
                Sub(chapter)
                    selectedChapterIds.Add(chapter.ID)
                End Sub
            )
        ElseIf clkPkg.Package_Type = FenviNor.ClkPackage.ObjectType.AudioObject Then
            ' For audio objects the list holds Number values, not IDs, so callers must know which
            ' package type they passed.
            clkPkg.Audios.ForEach(
                Sub(audio)
                    selectedChapterIds.Add(audio.Number)
                End Sub
            )
        End If

        Return selectedChapterIds
    End Function

    ''' <summary>
    ''' Safe to call from a worker thread: the call re-enters itself on the UI thread through Invoke
    ''' before the list and grid are touched.
    ''' </summary>
    Public Sub RemoveAVideo(ByVal item As CVVideoBinding)

        If (Me.InvokeRequired) Then
            Me.Invoke(New MethodInvoker(Of CVVideoBinding)(AddressOf RemoveAVideo), item)
        Else

            VideoBindingList.Remove(item)

            ' Rebinding rebuilds the grid rows, so the checked state has to be reapplied
            ' afterwards; calling the two in the other order would lose it.
            UpdateDataGridViewVideos()

            SyncDataGridViewItemsCheckedState()
        End If
    End Sub

    ''' <summary>
    ''' Rebinds the grid to VideoBindingList and maps the title column to the VideoTitle property.
    ''' </summary>
    Private Sub UpdateDataGridViewVideos()
        dgvVideos.SuspendLayout()

        Dim propertyNameVideoTitle As String = "VideoTitle"
        Dim propertyNameVideoObj As String = "VideoObj"

        ' A List(Of T) raises no change events, and assigning the same list again would not
        ' refresh the grid. Clearing DataSource first forces a full rebind after items are added
        ' or removed.
        dgvVideos.DataSource = Nothing
        dgvVideos.DataSource = VideoBindingList

        dgvVideos.Columns("videoTitleColumn").DataPropertyName = propertyNameVideoTitle

        dgvVideos.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Rebuilds the whole video list from the root category "0" and then refreshes the video and
    ''' image-collection counts. When called off the UI thread, the log line at the top is written
    ''' once by the caller's thread and once more inside the invoked call.
    ''' </summary>
    Public Sub RefreshVideos(datasource As DirectLibraryDataSource)
        FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "RefreshVideos...", "")
        If (Me.InvokeRequired) Then
            Me.Invoke(New MethodInvoker(Of DirectLibraryDataSource)(AddressOf RefreshVideos), datasource)

        Else
            Try
                ' The old node list is cleared before reloading. DoEvents lets the form repaint
                ' during what can be a long category walk.
                contentNodeList.Clear()
                Application.DoEvents()

                Dim categoryList As Dictionary(Of Integer, FenviNor.CvCategory) = datasource.GetLibraryCategoryList(Of FenviNor.CvCategory)()
                ' InvalidVideos entries are already filtered out by AddVideos. The count below
                ' comes from GetRecordCount and is not reduced by InvalidVideos, unlike the
                ' counting methods further down.
                VideoBindingList = AddVideos("0", datasource, categoryList)

                UpdateDataGridViewVideos()

                CvUiUtil.UpdateControlEnableStatus(RdButtonSelectAll, True)
                CvUiUtil.UpdateControlEnableStatus(RdButtonSelectNone, True)

                availableVideos = datasource.GetRecordCount(categoryList, FenviNor.ClkPackage.ObjectType.Video)
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "availableVideos: " + availableVideos.ToString(), "")
                availableImageCollections = datasource.GetRecordCount(categoryList, FenviNor.ClkPackage.ObjectType.ImageCollection)
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "availableImageCollections: " + availableImageCollections.ToString(), "")

            Catch ex As Exception
                ' Any failure leaves the previous counts and whatever the list held at that point.
                ' The error is only logged, not shown.
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{5BD5ED55-3A37-4040-AC19-92498A91A1A2}")
            End Try
        End If
    End Sub

    ' Verify compatibility mode setting
    Private Function GetCompatibilityModeText()

        ' Checks whether Windows has an AppCompat layer recorded under the current user for this
        ' executable's full path. It returns the suffix " (Compatibility Mode)" when it finds one,
        ' and an empty string otherwise or when the key is missing.
        Dim bWasModeSet As Boolean = False

        Dim oAppCompatLayersKey As Microsoft.Win32.RegistryKey =
            Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion\AppCompatFlags\Layers")
        If (oAppCompatLayersKey IsNot Nothing) Then
            bWasModeSet =
                Not String.IsNullOrEmpty(CStr(oAppCompatLayersKey.GetValue(Application.ExecutablePath)))
            oAppCompatLayersKey.Close()
        End If

        Return IIf(bWasModeSet, " (Compatibility Mode)", String.Empty)
    End Function

    ''' <summary>
    ''' Refreshes the record counts.
    ''' </summary>
    Private Sub CountVideos(ds As DirectLibraryDataSource)
        ' A Nothing data source selects the direct OleDb queries; otherwise the counts come
        ' through the data source's category list. Failures are shown to the user in a message
        ' box.
        Try
            If (ds Is Nothing) Then
                RefreshRecordCount_Direct()
            Else
                RefreshRecordCount_Cache(ds)
            End If


        Catch ex As Exception
            MsgBox2(ex.ToString(), MsgBoxStyle.OkOnly, "ElvaRia Chapter Concatenator")
        End Try

    End Sub

    ''' <summary>
    ''' Runs three separate COUNT queries over one open connection. Each query has its own Try, so
    ''' one failing query is logged and leaves its counter at the old value while the others still
    ''' run. The connection is closed in Finally even if Open or a query throws.
    ''' </summary>
    Private Sub RefreshRecordCount_Direct()
        Dim connection As OleDb.OleDbConnection
        Dim oleDbDatabase As Database = Nothing
        connection = Nothing

        Try
            oleDbDatabase = New Database()
            connection = oleDbDatabase.GetConnection()

            connection.Open()

            ' Videos
            Try
                Dim selectCountSql As String = "SELECT COUNT(ID) FROM CV_Videos WHERE ObjectTypeID=1;"
                Using Command As New OleDb.OleDbCommand(selectCountSql, connection)
                    Command.CommandTimeout = 30 ' seconds

                    Dim newRecordCount As Integer = 0
                    Dim resultCountObj As Object = Command.ExecuteScalar()
                    If (resultCountObj IsNot Nothing) Then
                        ' A result that cannot be parsed leaves availableVideos unchanged.
                        ' Otherwise invalid videos are subtracted; for example, 40 rows with 2
                        ' entries in InvalidVideos gives 38.
                        If (Integer.TryParse(resultCountObj.ToString(), newRecordCount)) Then
                            availableVideos = newRecordCount - InvalidVideos.Count
                        End If
                    End If
                End Using
            Catch ex2 As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex2, Nothing, "{0174C982-051E-4576-A089-EC5771FE05A9}")
            End Try

            'Audio objects
            Try
                Dim selectCountSql As String = "SELECT COUNT(ID) FROM CV_Videos WHERE ObjectTypeID=3;"
                Using Command As New OleDb.OleDbCommand(selectCountSql, connection)
                    Command.CommandTimeout = 30 ' seconds

                    Dim newRecordCount As Integer = 0
                    Dim resultCountObj As Object = Command.ExecuteScalar()
                    If (resultCountObj IsNot Nothing) Then
                        If (Integer.TryParse(resultCountObj.ToString(), newRecordCount)) Then
                            availableAudioObjects = newRecordCount
                        End If
                    End If
                End Using
            Catch ex3 As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex3, Nothing, "{75F2DF20-41BA-4B71-8918-9D0B63A61431}")
            End Try
            'Image Collections
            Try
                Dim selectCountSql As String = "SELECT COUNT(ID) FROM CV_Videos WHERE ObjectTypeID=4;"
                Using Command As New OleDb.OleDbCommand(selectCountSql, connection)
                    Command.CommandTimeout = 30 ' seconds

                    Dim newRecordCount As Integer = 0
                    Dim resultCountObj As Object = Command.ExecuteScalar()
                    If (resultCountObj IsNot Nothing) Then
                        If (Integer.TryParse(resultCountObj.ToString(), newRecordCount)) Then
                            availableImageCollections = newRecordCount
                        End If
                    End If
                End Using
            Catch ex4 As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex4, Nothing, "{32F35BFA-2444-4CC4-8FD2-5F338A509532}")
            End Try

        Finally
            If connection IsNot Nothing Then
                connection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Stores a merged chapter file as a new chapter of recordId and, when ignoreReplace is set,
    ''' re-creates the source chapters that were not merged, renumbered around it. It then marks the
    ''' grid row, updates the counters and removes the row. An empty selectedChaptersForMerging
    ''' makes First() throw, which the outer Catch logs; no record is added in that case.
    ''' </summary>
    Private Sub AddVideoChapters(recordId As Integer, oldVideoClkPkg As FenviNor.ClkPackage, mergedVideo As ExternalVideoFile, selectedChaptersForMerging As List(Of FenviNor.ClkPackage.Chapter), ignoreReplace As Boolean)
        Dim ds As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
        Dim cvCalculator As New FenviNor.CvCalculator()
        Dim cvFileCopier As New FenviNor.CvFileCopier()
        Dim cvCrypto As New FenviNor.CvCrypto()

        Dim clkPkg As New FenviNor.ClkPackage
        Dim num As Integer = 1
        Dim name As String = "Merged Chapter"
        Dim newRecordId As Integer = 0
        Dim md5checkSum As String = Nothing
        Dim permission As Integer = 0
        Dim subtitleAvailable As Boolean = False
        Dim mergedFileStored As Boolean = False

        Try
            ' The merged chapter takes the position of the first chapter in the selection list, so
            ' that list must be ordered by Number for the renumbering below to be right.
            num = selectedChaptersForMerging.First().Number
            ' Keeps the source video's permission value. Without a source package, it falls back
            ' to the default of the new, empty ClkPackage.
            permission = If(oldVideoClkPkg IsNot Nothing, oldVideoClkPkg.PermissionValue, clkPkg.PermissionValue)
            md5checkSum = cvCalculator.MD5CalcFile(mergedVideo.FullFilePath)
            ' The record is created before the file exists so that its new ID can name the stored
            ' file; the zeros are passed for the subtitle and file-status arguments.
            newRecordId = ds.AddVideoChapter(CInt(recordId), num, mergedVideo.VideoDuration, name, mergedVideo.FileExtension, mergedVideo.FileSize, permission, md5checkSum, 0, 0)

            Try
                Dim dstFilePath As String = String.Format("{0}Files\{1}{2}", DataPath, newRecordId, mergedVideo.FileExtension)
                ' The file is encrypted in place only after the copy is confirmed.
                ' mergedFileStored is set only on that path, so every caught error below leads to
                ' the rollback that follows.
                cvFileCopier.CopyFile(mergedVideo.FullFilePath, dstFilePath, True)
                If File.Exists(dstFilePath) Then
                    cvCrypto.EncryptFile(dstFilePath)
                    mergedFileStored = True
                Else
                    Throw New IOException(String.Concat("Cannot copy file to ElvaRia: ", dstFilePath))
                End If

            Catch authexc As UnauthorizedAccessException
                MsgBox2(String.Concat("The current user account does not have permission to write to ElvaRia video folder:" & vbNewLine & vbNewLine, DataPath, "Files\" & vbNewLine & vbNewLine, "Please ensure that the current user can read and write to this folder and then try again."), MsgBoxStyle.Exclamation, Text)

            Catch dnfexc As DirectoryNotFoundException
                MsgBox2(String.Concat("ElvaRia binary data directory could not be located at the following path:" & vbNewLine & vbNewLine, DataPath, "Files\" & vbNewLine & vbNewLine, "Please ensure that this folder can be accessed and then try again."), MsgBoxStyle.Exclamation, Text)

            Catch FileNotFoundex As FileNotFoundException
                MsgBox2(String.Concat("An error has occurred whilst trying to locate the following video file:" & vbNewLine & vbNewLine, FileNotFoundex.FileName), MsgBoxStyle.Exclamation, Text)

            Catch ioex As IOException
                MsgBox2(String.Concat("An I/O error has occurred whilst transferring the compressed video to ElvaRia file system. Error: -1511" & vbCr & vbCr & "Please try again." & vbCr & vbCr & "For more information please visit http://", Resources.LocalWebSite, "/support/"), MsgBoxStyle.Critical, Text)

            Catch ex As Exception
                MsgBox2(String.Concat("An error has occurred whilst copying the video chapter to your file system. Error: -1511" & vbCr & vbCr, String.Format("Please restart {0} and try again.", "ElvaRia Chapter Concatenator"), vbCr & vbCr & "For more information please visit http://", Resources.LocalWebSite, ""), MsgBoxStyle.Critical, Text)

            Finally
                Application.DoEvents()
            End Try

            ' A merged chapter whose file was not stored loses its record again, and its video is
            ' marked failed, not merged; the message above tells the user why.
            If Not mergedFileStored Then
                ds.RemoveVideoChapter(newRecordId)
                ' Finds the grid row by the source video's ID; this requires oldVideoClkPkg to be
                ' non-Nothing and its row to still be bound.
                DirectCast(dgvVideos.Rows.Cast(Of DataGridViewRow)().First(Function(row) DirectCast(row.DataBoundItem, CVVideoBinding).VideoObj.ID = oldVideoClkPkg.ID).DataBoundItem, CVVideoBinding).MergeStatus = MergeStates.MergeFailure
                Return
            End If

            If ignoreReplace Then
                If oldVideoClkPkg IsNot Nothing AndAlso oldVideoClkPkg.Chapters IsNot Nothing Then
                    ' Selects source-file chapters that were not part of the merge; these are the
                    ' ones re-added as new records under recordId.
                    Dim oldVideoChapters = From itm As FenviNor.ClkPackage.Chapter In oldVideoClkPkg.Chapters
                                     Where itm.FileStatus And FenviNor.ClkPackage.FileStates.Source
                                     Where Not selectedChaptersForMerging.Any(Function(c) c.Number = itm.Number)
                                     Select itm

                    If oldVideoChapters IsNot Nothing Then
                        Dim orderNumber As Integer = 1
                        Dim QMSubDirectory As String = Path.Combine(DataPath, "Subtitles\")

                        For Each referenceChapter In oldVideoChapters
                            Try
                                ' Chapters before the merged one keep their number, and later ones
                                ' close the gap. For example, merging chapters 3, 4 and 5 gives
                                ' num 3 and Count 3, so chapter 2 stays 2 while chapter 6 becomes
                                ' 6 - 3 + 1 = 4.
                                If referenceChapter.Number < num Then
                                    orderNumber = referenceChapter.Number
                                Else
                                    orderNumber = referenceChapter.Number - selectedChaptersForMerging.Count + 1
                                End If

                                Dim newRecId As Integer = ds.AddVideoChapter(CInt(recordId), orderNumber, referenceChapter.Time, referenceChapter.Title, referenceChapter.Extension, referenceChapter.Size, referenceChapter.Permission,
                                    referenceChapter.Checksum, Convert.ToInt32(referenceChapter.SubtitleAvailable), referenceChapter.FileStatus)

                                ' The chapter file is copied under the new record ID only when
                                ' FileStatus is zero or has its 16 bit clear. Otherwise only the
                                ' record is added.
                                If referenceChapter.FileStatus = 0 OrElse (referenceChapter.FileStatus And 16) = 0 Then
                                    Dim dstFilePath As String = String.Format("{0}Files\{1}{2}", DataPath, newRecId, referenceChapter.Extension)
                                    cvFileCopier.CopyFile(referenceChapter.Path, dstFilePath, True)

                                End If

                                'Copy QM file to ElvaRia subtitles folder
                                If referenceChapter.SubtitleAvailable Then
                                    ' Subtitles are stored as <new record ID>.srt in the Subtitles
                                    ' folder, so each copy follows its re-created record.
                                    Dim qmFileName As String = String.Format("{0}.srt", newRecId.ToString())
                                    Dim qmFilePath As String = Path.Combine(QMSubDirectory, qmFileName)
                                    cvFileCopier.CopyFile(referenceChapter.SubtitleFile.Path, qmFilePath, True)
                                    subtitleAvailable = True
                                End If

                            Catch authexc As UnauthorizedAccessException
                                MsgBox2(String.Concat("The current user account does not have permission to write to ElvaRia video folder:" & vbNewLine & vbNewLine, DataPath, "Files\" & vbNewLine & vbNewLine, "Please ensure that the current user can read and write to this folder and then try again."), MsgBoxStyle.Exclamation, Text)
                                ' Any file error shows its message and stops re-adding the
                                ' remaining chapters. Chapters already added stay in place, and
                                ' execution continues after the loop.
                                Exit For

                            Catch dnfexc As DirectoryNotFoundException
                                MsgBox2(String.Concat("ElvaRia binary data directory could not be located at the following path:" & vbNewLine & vbNewLine, DataPath, "Files\" & vbNewLine & vbNewLine, "Please ensure that this folder can be accessed and then try again."), MsgBoxStyle.Exclamation, Text)
                                Exit For

                            Catch FileNotFoundex As FileNotFoundException
                                MsgBox2(String.Concat("An error has occurred whilst trying to locate the following video file:" & vbNewLine & vbNewLine, FileNotFoundex.FileName), MsgBoxStyle.Exclamation, Text)
                                Exit For

                            Catch ioex As IOException
                                MsgBox2(String.Concat("An I/O error has occurred whilst transferring the compressed video to ElvaRia file system. Error: -1511" & vbCr & vbCr & "Please try again." & vbCr & vbCr & "For more information please visit http://", Resources.LocalWebSite, "/support/"), MsgBoxStyle.Critical, Text)
                                Exit For

                            Catch ex As Exception
                                MsgBox2(String.Concat("An error has occurred whilst copying the video chapter to your file system. Error: -1511" & vbCr & vbCr, String.Format("Please restart {0} and try again.", "ElvaRia Chapter Concatenator"), vbCr & vbCr & "For more information please visit http://", Resources.LocalWebSite, ""), MsgBoxStyle.Critical, Text)
                                Exit For

                            Finally
                                Application.DoEvents()
                            End Try
                        Next
                    End If
                End If


            ElseIf ds.DoesNeedToSortVideoChapterOrder(CInt(recordId)) Then
                ' Without ignoreReplace, no chapters are re-created here; the existing chapter
                ' order is only re-sorted when the data source reports it is needed.
                ds.SortVideoChapterOrder(CInt(recordId))
            End If

            ' The merged video's row is the one holding the source video (oldVideoClkPkg).
            Dim currentVideoRecordInGrid As CVVideoBinding = DirectCast(dgvVideos.Rows.Cast(Of DataGridViewRow)().First(Function(row) DirectCast(row.DataBoundItem, CVVideoBinding).VideoObj.ID = oldVideoClkPkg.ID).DataBoundItem, CVVideoBinding)
            currentVideoRecordInGrid.MergeStatus = MergeStates.MergeSuccess

            ' Reloads the record after the changes. The counter, row removal and count label are
            ' updated only when the reloaded package has a chapter list.
            clkPkg.ReadLibraryRecord(CInt(recordId), ds)
            Dim videoRecord As New FenviNor.CvdbRecord()
            ds.LoadRecordMainInfo(recordId, videoRecord)

            If clkPkg IsNot Nothing AndAlso clkPkg.Chapters IsNot Nothing Then

                numberOfVideoMerged = numberOfVideoMerged + 1
                CvUiUtil.UpdateControlText(lblVideoNumberMergedValue, numberOfVideoMerged.ToString())
                ' RemoveAVideo rebinds the grid, so currentVideoRecordInGrid is no longer shown
                ' after this line.
                RemoveAVideo(currentVideoRecordInGrid)

                CvUiUtil.UpdateControlText(lblVideoNumberToMergeValue, GetNumberOfVideosToConvert().ToString())
                CalbeVex.Instance.UpdateComponentRefresh(Me)
            End If

        Catch tex As System.Threading.ThreadAbortException
            ' Thread aborts are rethrown rather than logged like other errors, so an aborting
            ' worker is not treated as a failed merge.
            Throw tex

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while adding video chapters.", "{4FCE8A81-AA1E-457A-A08C-C1BD40D9B428}")

        Finally
            ' The helpers are disposed on every exit path, including the early Return after a
            ' failed copy.
            If clkPkg IsNot Nothing Then
                clkPkg.Dispose()

            End If
            If cvCalculator IsNot Nothing Then
                cvCalculator.Dispose()
            End If
            If cvFileCopier IsNot Nothing Then
                cvFileCopier.Dispose()
            End If
            If cvCrypto IsNot Nothing Then
                cvCrypto.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Recursive depth-first walk: videos from all child categories are added before the videos of
    ''' parentID itself, so a category's own videos follow those of its descendants. IDs in
    ''' InvalidVideos are skipped.
    ''' </summary>
    Private Function AddVideos(ByVal parentID As String, ByVal datasource As ILibraryDataSource, ByVal categoryList As Dictionary(Of Integer, FenviNor.CvCategory)) As List(Of CVVideoBinding)

        Dim VideoBindings As New List(Of CVVideoBinding)
        datasource.GetChildCategories(categoryList, CInt(parentID)).ForEach(
            Sub(childCategory)
                VideoBindings.AddRange(AddVideos(childCategory.ID.ToString(), datasource, categoryList))
            End Sub)

        ' Get all Videos from this ID
        Dim gotRecords = datasource.GetRecordList(CInt(parentID), FenviNor.ClkPackage.ObjectType.Video)

        If (Not IsNothing(gotRecords)) Then


            gotRecords.ForEach(Sub(videoRecord As FenviNor.CvdbRecord)
                                   If Not InvalidVideos.Contains(videoRecord.ID) Then VideoBindings.Add(New CVVideoBinding(videoRecord.Title, videoRecord))
                               End Sub)
            ' Yields to the UI once per category that returned records, keeping the form
            ' responsive during large walks.
            Application.DoEvents()
        End If

        Return VideoBindings
    End Function

    Private Sub RefreshRecordCount_Cache(ds As DirectLibraryDataSource)
        Dim categoryList As Dictionary(Of Integer, FenviNor.CvCategory) = ds.GetLibraryCategoryList(Of FenviNor.CvCategory)()
        ' Same correction as the direct query path: invalid videos are excluded from the shown
        ' video count, but audio objects and image collections are not adjusted.
        availableVideos = ds.GetRecordCount(categoryList, FenviNor.ClkPackage.ObjectType.Video) - InvalidVideos.Count
        availableAudioObjects = ds.GetRecordCount(categoryList, FenviNor.ClkPackage.ObjectType.AudioObject)
        availableImageCollections = ds.GetRecordCount(categoryList, FenviNor.ClkPackage.ObjectType.ImageCollection)
    End Sub

    ''' <summary>
    ''' Copies each selected chapter's subtitle into a VideoEditor folder under the common
    ''' application data folder. For every non-Nothing chapter, it queues one ChapterSrtInfo in
    ''' selection order with its duration. The result is True if at least one subtitle was copied.
    ''' </summary>
    Private Function LoadSrtFiles(selectedChapters As List(Of FenviNor.ClkPackage.Chapter), ByRef srtInfoList As Queue(Of ChapterSrtInfo)) As Boolean

        Dim subtitleAvailable As Boolean = False
        If selectedChapters IsNot Nothing Then
            Using cvFileCopier As New FenviNor.CvFileCopier()
            Dim appDataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            Dim tempPath As String = Path.Combine(appDataPath, "ElvaRia\VideoEditor")
            ' Creates the temporary folder on first use so the copies below do not fail for a
            ' missing directory.
            If Not Directory.Exists(tempPath) Then
                Directory.CreateDirectory(tempPath)
            End If

            Dim tempSrtFilePath As String = Nothing

            For Each selectedChapter In selectedChapters
                ' Nothing entries get no queue entry, so the queue can be shorter than the
                ' selection list.
                If selectedChapter Is Nothing Then
                    Continue For
                End If
                ' If there is no srt, queue the selected chapter without any srt object.
                Dim chapterSrtInfo As New ChapterSrtInfo()
                chapterSrtInfo.ChapterDuration = selectedChapter.Time
                chapterSrtInfo.SrtAvailable = selectedChapter.SubtitleAvailable

                ' A chapter without a subtitle path is still queued with SrtAvailable False, so
                ' its duration keeps later subtitle times in step.
                If selectedChapter.SubtitleFile Is Nothing Or (selectedChapter.SubtitleFile IsNot Nothing AndAlso String.IsNullOrEmpty(selectedChapter.SubtitleFile.Path)) Then
                    chapterSrtInfo.SrtAvailable = False
                    If srtInfoList IsNot Nothing Then
                        srtInfoList.Enqueue(chapterSrtInfo)
                    End If

                ElseIf cvFileCopier IsNot Nothing Then
                    Dim chapterSrtFileName = Path.GetFileName(selectedChapter.SubtitleFile.Path)
                    tempSrtFilePath = Path.Combine(tempPath, chapterSrtFileName)
                    Try
                        ' Overwrite is enabled, so a file left there from an earlier run with the
                        ' same name is replaced. A failed copy is logged and the chapter is queued
                        ' without a subtitle.
                        cvFileCopier.CopyFile(selectedChapter.SubtitleFile.Path, tempSrtFilePath, True)
                        chapterSrtInfo.SrtAvailable = True
                        chapterSrtInfo.SrtFilePath = tempSrtFilePath
                        subtitleAvailable = True
                    Catch ex As Exception
                        FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{0D6A68D3-B739-4A3E-B172-87D15CCA7CB6}")
                        chapterSrtInfo.SrtAvailable = False
                    End Try

                    ' When srtInfoList is Nothing the copies still happen, but nothing is queued;
                    ' only the return value reports the result.
                    If srtInfoList IsNot Nothing Then
                        srtInfoList.Enqueue(chapterSrtInfo)
                    End If
                End If
            Next
            End Using

        End If

        Return subtitleAvailable
    End Function

End Class

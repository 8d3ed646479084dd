' Merges selected chapters of a library video into one new video and registers it as a new library
' record. ValidateVideoChapters checks that the chosen chapters share one accepted extension and
' one deleted state, and collects a file name or checksum for each. LoadSelectedChapters copies
' repository files into a working folder and decrypts them. PerformVideoMerging stitches those
' copies, converting MP4 to transport streams first, merges any subtitles, and deletes the working
' copies. CreateNewVideoWithMergedChapter clones the old package's metadata into a new record. All
' of them share the isStopped cancel flag, the Value/Maximum progress bar and UpdateMessage.
Imports ElvaRia.ChapterConcatenator.VideoExtension
Imports ZalroNex

Imports FenviNor
Imports ElvaRia.Options
Imports System.IO


Imports ZalroNex.ConcatenatorProxyImp

Imports ElvaRia.Components.MediaEditor.Srt

Imports System.IO.Compression
Imports DigitalVideoRecorder
Imports ElvaRia.Base.LibraryClient.MediaStore

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the new record's ID, or 0 when anything fails; every exception is logged here rather
    ''' than thrown. Chapters are attached through AddVideoChapters only after the database write
    ''' has produced a positive ID.
    ''' </summary>
    Private Function CreateNewVideoWithMergedChapter(ByVal oldVideoClkPkg As ClkPackage, ByVal mergedVideo As ExternalVideoFile, ByVal selectedChaptersForMerging As List(Of ClkPackage.Chapter), ByVal parentNode As TreeNode) As Integer
        Dim newVideoId As Integer = 0
        Dim newVideoClkPkg As ClkPackage = Nothing
        ' Stays Nothing if the service lookup finds nothing; the later RawData access then throws
        ' into the outer Catch, so the method returns 0.
        Dim dataSource As Data.Local.DirectLibraryDataSource = Nothing
        Try


            newVideoClkPkg = New ClkPackage()
            dataSource = Me.GetService(Of ElvaRia.Data.Local.DirectLibraryDataSource)()

            ' The title is the old one plus a suffix, e.g. "Lesson 4" becomes "Lesson 4 (Merged)".
            newVideoClkPkg.Title = oldVideoClkPkg.Title & " (Merged)"
            newVideoClkPkg.SeriesID = oldVideoClkPkg.SeriesID
            newVideoClkPkg.Series = oldVideoClkPkg.Series
            ' AddRange copies the entries into the new package's own list, so later edits to
            ' either package's Tags list do not affect the other.
            newVideoClkPkg.Tags.AddRange(oldVideoClkPkg.Tags)
            newVideoClkPkg.CategoryID = oldVideoClkPkg.CategoryID
            newVideoClkPkg.Category = oldVideoClkPkg.Category
            ' The new record starts with no home links, and HomeStatus is set from the old
            ' package's Synchronized flag: 1 when synchronized, 0 otherwise.
            newVideoClkPkg.HomeDirectLink = String.Empty
            newVideoClkPkg.HomeHtmlLink = String.Empty
            If oldVideoClkPkg.Synchronized Then
                newVideoClkPkg.HomeStatus = 1
            Else
                newVideoClkPkg.HomeStatus = 0
            End If

            newVideoClkPkg.Package_Type = oldVideoClkPkg.Package_Type
            newVideoClkPkg.Duration = oldVideoClkPkg.Duration
            newVideoClkPkg.Year = oldVideoClkPkg.Year
            newVideoClkPkg.Producer = oldVideoClkPkg.Producer
            newVideoClkPkg.Identifier = oldVideoClkPkg.Identifier
            newVideoClkPkg.Distributor = oldVideoClkPkg.Distributor
            newVideoClkPkg.Description = oldVideoClkPkg.Description
            newVideoClkPkg.IntendedAudienceValue = oldVideoClkPkg.IntendedAudienceValue
            newVideoClkPkg.AudienceRatingID = oldVideoClkPkg.AudienceRatingID
            newVideoClkPkg.Publisher = oldVideoClkPkg.Publisher
            newVideoClkPkg.Source = oldVideoClkPkg.Source
            newVideoClkPkg.GradeLevel = oldVideoClkPkg.GradeLevel
            newVideoClkPkg.PermissionValue = oldVideoClkPkg.PermissionValue
            newVideoClkPkg.Attributes = oldVideoClkPkg.Attributes
            newVideoClkPkg.ProtectedKey = oldVideoClkPkg.ProtectedKey
            newVideoClkPkg.ProtectedValue = oldVideoClkPkg.ProtectedValue
            newVideoClkPkg.IsExportable = oldVideoClkPkg.IsExportable

            ' Only the path of the cover image is reused, not the file itself, and only when that
            ' file still exists on disk. A failure here is logged and the record is still created
            ' without a cover.
            If oldVideoClkPkg.CoverImage IsNot Nothing AndAlso Not String.IsNullOrEmpty(oldVideoClkPkg.CoverImage.Path) Then
                Try
                    If System.IO.File.Exists(oldVideoClkPkg.CoverImage.Path) Then
                        If newVideoClkPkg.CoverImage Is Nothing Then
                            newVideoClkPkg.CoverImage = New ClkPackage.AttachedFile()
                        End If

                        newVideoClkPkg.CoverImage.Path = oldVideoClkPkg.CoverImage.Path
                    End If
                Catch ex As Exception

                    FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{416FCA38-56E6-411A-8717-8C1CFBA89C93}")
                End Try
            End If

            ' The Using block disposes the writer even if AddRecordToLibrary throws; that
            ' exception then reaches the outer Catch.
            Using cvDBWriter As New CvdbWriter(LibraryDatabasePath)

                cvDBWriter.BinaryDataPath = DataPath
                cvDBWriter.AddRecordToLibrary(newVideoClkPkg, dataSource.RawData)
            End Using

            ' The ID is read back from the package after the write, and a value of 0 or less is
            ' treated as a failed insert.
            If newVideoClkPkg.ID > 0 Then ' insertion successfully

                newVideoId = newVideoClkPkg.ID
                AddVideoChapters(newVideoClkPkg.ID, oldVideoClkPkg, mergedVideo, selectedChaptersForMerging, True)

            End If

        Catch ex As Exception

            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{21261B69-51E6-4719-9AA1-05DED4897393}")
        End Try

        Return newVideoId
    End Function
    ''' <summary>
    ''' Performs the video merge and the subsequent srt file merging.
    ''' </summary>
    ''' <param name="selectedChapterFilePaths">The file paths of the selected chapters for merging</param>
    ''' <param name="selectedChapterDetails">The metadatas of the selected chapters for merging</param>
    ''' <param name="mergedVideoFilePath">The file path of the merged video file</param>
    ''' <param name="mergedSubtitleFilePath">The file path of the merged subtitle file</param>
    ''' <returns>
    '''     Success - true
    '''     Fail - false
    ''' </returns>
    ''' <remarks></remarks>
    Private Function PerformVideoMerging(ByVal selectedChapterFilePaths As List(Of String), ByVal selectedChapterDetails As List(Of ClkPackage.Chapter), ByRef mergedVideoFilePath As String, ByRef mergedSubtitleFilePath As String) As Boolean
        ' Returns True only from the end of the main Try. Every handled failure returns False, and
        ' the closing Return blnResult also yields False, after the outer Catch logs an unexpected
        ' exception. The Finally deletes every input chapter file on all paths, success and
        ' failure alike, so the caller's copies are gone when this returns.
        FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "PerformVideoMerging...")
        Dim blnResult As Boolean = False

        Dim stitcher As VideoStitcher.VideoStitcher = Nothing
        Dim srtInfo As Queue(Of ElvaRia.Components.MediaEditor.Srt.ChapterSrtInfo) = Nothing
        Dim blnSrtLoaded = False

        Dim transportSteamFiles As List(Of String) = Nothing
        Try
            Try
                ' If FFMpeg cannot be started, the constructor throws; the message is shown and
                ' False is returned, but the Finally still deletes the chapter files.
                stitcher = New VideoStitcher.VideoStitcher()
            Catch ex As VideoStitcher.FFMpegProcessLoadException
                UpdateMessage(ex.Message)
                Return False
            End Try

            Try
                If stitcher IsNot Nothing Then
                    ' The output extension comes from the first chapter, e.g. ".wmv" gives a
                    ' ".wmv" output. An empty path list throws here and ends up in the generic
                    ' Catch as an unknown error.
                    mergedVideoFilePath = DigitalVideoRecorder.DVRVideoTranscoder.GenerateOutputFilePath(IO.Path.GetExtension(selectedChapterFilePaths(0)))

                    'check if the video is MP4 or WMV or AVI
                    If IsMP4Video(selectedChapterFilePaths(0)) Then


                        If transportSteamFiles Is Nothing Then
                            transportSteamFiles = New List(Of String)
                        End If
                        'convert mp4 to mpeg transport stream, due to mp4 merge algorithm does not work properly.
                        For Each filePath As String In selectedChapterFilePaths
                            ' Cancellation is checked only between files, so a conversion already
                            ' in progress runs to completion before the loop exits.
                            If Me.isStopped = True Then
                                Exit For
                            End If
                            UpdateMessage("Converting to mpeg transport streams...")
                            ' The bar is reset for each file, so it shows per-file conversion
                            ' progress rather than overall progress.
                            Value = 0

                            ' The .ts file is written beside its source, e.g. "C:\Work\12.mp4"
                            ' becomes "C:\Work\12.ts".
                            Dim tsFilePath As String = IO.Path.ChangeExtension(filePath, ".ts")
                            stitcher.ConvertMp4ToTs(filePath, tsFilePath)
                            Try
                                Dim progress As Integer = 0
                                ' Polls every 150 ms until the stitcher reports at least 100. The
                                ' only other way out is an OperationFailedException, which makes
                                ' the method return False.
                                Do While progress < 100
                                    progress = stitcher.GetProgress()
                                    Me.Value = progress
                                    Threading.Thread.Sleep(150)
                                Loop
                            Catch ex As ElvaRia.Components.MediaEditor.OperationFailedException
                                UpdateMessage(ex.Message)
                                Return False
                            End Try

                            transportSteamFiles.Add(tsFilePath)
                        Next

                        ' On cancel, the transport stream files created so far are removed before
                        ' returning False; each delete failure is logged and skipped.
                        If Me.isStopped = True Then
                            ' Clean up the mpeg transport stream files when user request to cancel the processing.
                            If transportSteamFiles IsNot Nothing Then

                                For Each tsFilePath As String In transportSteamFiles
                                    Try
                                        If IO.File.Exists(tsFilePath) Then
                                            IO.File.Delete(tsFilePath)
                                        End If
                                    Catch ex As Exception
                                        FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "An error occurred while cleaning up the temp mpeg transport stream files.", "{30BC97E0-A370-49C7-A0D5-9664882E987C}")
                                    End Try
                                Next

                            End If
                            Return False
                        End If

                        ' The stitch is given the converted transport streams, in the same order
                        ' as the input paths.
                        stitcher.Stitch(transportSteamFiles, mergedVideoFilePath, True)

                    Else

                        ' Non-MP4 chapters are stitched directly from the decrypted copies.
                        stitcher.Stitch(selectedChapterFilePaths, mergedVideoFilePath)

                    End If
                End If

            Catch ex As VideoStitcher.FFMpegProcessLoadException
                ' Each known stitcher failure maps to its own user message, and each returns
                ' False.
                UpdateMessage("Failed to load FFMpeg.exe or the process is not found.")
                Return False
            Catch ex As VideoStitcher.FileFormatException
                UpdateMessage(String.Format("Fail to merge the videos due to invalid file format exception.{0}Details: {1}", vbCrLf, ex.Message))
                Return False
            Catch ex As VideoStitcher.DifferentCodecsException
                UpdateMessage("Failed to merge the videos due to different codec among the selected chapters.")
                Return False
            Catch ex As VideoStitcher.DifferentFrameSizesException
                UpdateMessage("Failed to merge the videos due to different frame size among the selected chapters.")
                Return False
            Catch ex As VideoStitcher.DifferentAudioFormatException
                UpdateMessage("Failed to merge the videos due to different audio format among the selected chapters.")
                Return False
            Catch ex As Exception

                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{6FFBD950-A6FF-4381-9006-A8BFEE8F78E3}")

                UpdateMessage("Unknown error while merging the videos. Please refer to the log file for more details.")
                Return False
            End Try
            Try
                ' Stitch progress is polled the same way as the conversion, resetting the bar
                ' first so it counts from 0 to 100 again.
                Dim progress As Integer = 0
                UpdateMessage("Merging chapters...")
                Value = 0

                Do While progress < 100
                    progress = stitcher.GetProgress()
                    Me.Value = progress
                    Threading.Thread.Sleep(150)
                Loop
            Catch ex As ElvaRia.Components.MediaEditor.OperationFailedException
                UpdateMessage(ex.Message)
                Return False
            End Try

            'Perform srt stitching
            srtInfo = New Queue(Of ElvaRia.Components.MediaEditor.Srt.ChapterSrtInfo)
            ' Subtitle merging is optional: if no subtitles load, mergedSubtitleFilePath keeps
            ' whatever value the caller passed in. A subtitle exception is only logged and does
            ' not change the True result.
            blnSrtLoaded = LoadSrtFiles(selectedChapterDetails, srtInfo)
            Try
                If blnSrtLoaded Then
                    Dim srtStitcher As New ElvaRia.Components.MediaEditor.Srt.SrtStitcher
                    mergedSubtitleFilePath = DigitalVideoRecorder.DVRVideoTranscoder.GenerateOutputFilePath(".srt")
                    If Not srtStitcher.MergeSubtitles(srtInfo, mergedSubtitleFilePath) Then
                        ' A failed merge clears the output path so the caller does not attach a
                        ' subtitle file that was not written.
                        mergedSubtitleFilePath = Nothing
                    End If
                End If
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{2FD62CCF-8956-442C-A6B3-E9DAD694405D}")
            End Try

            ' The bar is forced to its maximum because the polled progress may stop short of it.
            Me.Value = Me.Maximum
            Return True
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{38BC1D3B-5DC0-4896-90AC-8A927D0ABD7F}")
        Finally
            ' These are the decrypted working copies produced by LoadSelectedChapters, not the
            ' repository originals.
            If selectedChapterFilePaths IsNot Nothing Then
                selectedChapterFilePaths.ForEach(Sub(filePath As String)
                                                     Try
                                                         If IO.File.Exists(filePath) Then
                                                             IO.File.Delete(filePath)
                                                         End If
                                                     Catch ex As Exception
                                                         FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{D103CA50-B376-4942-97D0-3CEDBA522821}")
                                                     End Try
                                                 End Sub)
            End If
            If srtInfo IsNot Nothing Then
                If blnSrtLoaded Then
                    ' The loaded subtitle files are removed only when LoadSrtFiles reported
                    ' success. After a failed first attempt, the Finally tries the delete a second
                    ' time.
                    ForEach(srtInfo, Sub(srt As ElvaRia.Components.MediaEditor.Srt.ChapterSrtInfo)
                                         Try
                                             If IO.File.Exists(srt.SrtFilePath) Then
                                                 IO.File.Delete(srt.SrtFilePath)
                                             End If
                                         Catch ex As Exception
                                             FenviNor.Log.LoggerManager(Of ElvaRia.ChapterConcatenator.GeneralLogger).RecordMessage(ex, )
                                         Finally
                                             If IO.File.Exists(srt.SrtFilePath) Then
                                                 File.Delete(srt.SrtFilePath)
                                             End If
                                         End Try
                                     End Sub)

                End If
                ' The queue is emptied and released whether or not subtitle files were loaded.
                srtInfo.Clear()
                srtInfo = Nothing
            End If
            stitcher = Nothing
        End Try

        Return blnResult
    End Function
    ''' <summary>
    ''' Returns the package's chapters whose IDs are in videoChapterIds, ordered by ToI rather than
    ''' by the order of the ID list. For example, IDs {7, 3} with ToI 50 and 10 give chapter 3 and
    ''' then chapter 7. Because Contains is used, a duplicate ID does not duplicate a chapter. The
    ''' result is Nothing when any input is Nothing or an exception occurs, and an empty list when
    ''' nothing matches.
    ''' </summary>
    Private Function GetSelectedChapterDetails(ByVal clkPkg As ClkPackage, ByVal videoChapterIds As List(Of Integer)) As List(Of ClkPackage.Chapter)
        Dim selectedChapters As List(Of ClkPackage.Chapter) = Nothing
        Try


            If clkPkg IsNot Nothing AndAlso videoChapterIds IsNot Nothing AndAlso clkPkg.Chapters IsNot Nothing Then
                Dim qryVideo = From chapter In clkPkg.Chapters Where videoChapterIds.Contains(chapter.ID) Order By chapter.ToI Select chapter

                selectedChapters = New List(Of ClkPackage.Chapter)()

                For Each video As ClkPackage.Chapter In qryVideo
                    selectedChapters.Add(video)
                Next

            End If
        Catch ex As Exception

            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{4759C0F3-EBD8-48BB-899D-20D33CB5E9A7}")
        End Try

        Return selectedChapters
    End Function
    ''' <summary>
    ''' Load chapters that identified by the video chapter Ids
    ''' </summary>
    ''' <param name="videoFileList">A list of video files that will be loaded</param>
    ''' <returns>
    ''' A list of file names for successful loading.
    ''' Nothing is returned if the operation is incomplete.
    ''' </returns>
    ''' <remarks></remarks>
    Private Function LoadSelectedChapters(ByVal videoFileList As List(Of String)) As List(Of String)
        ' The result is built in fileNames, and isSuccessful is set only after every file has been
        ' copied and decrypted. Every early Return passes through the Finally, which deletes the
        ' copies made so far and returns Nothing.
        Dim fileNames As New List(Of String)

        Dim isSuccessful As Boolean = False

        Dim cvCrypto As CvCrypto = Nothing

        Dim sourceFilePath As String = Nothing
        Dim desFilePath As String = Nothing

        Dim videoMergeFolderPath As String = Nothing
        Dim specialFolderPath As String = Nothing
        Try

            ' With a Nothing input the loop is skipped and isSuccessful stays False, but the empty
            ' list is not cleaned up, so the caller gets an empty list rather than Nothing.
            If videoFileList IsNot Nothing Then
                cvCrypto = New CvCrypto()

                specialFolderPath = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                ' Working copies go under the machine-wide application data folder, which is
                ' created on first use.
                videoMergeFolderPath = System.IO.Path.Combine(specialFolderPath, "ElvaRia\VideoEditor")

                If Not System.IO.Directory.Exists(videoMergeFolderPath) Then
                    System.IO.Directory.CreateDirectory(videoMergeFolderPath)
                End If

                For Each filename As String In videoFileList
                    ' The source path is built by plain concatenation, so DataPath must end with a
                    ' separator. For example, "D:\Lib\" and "12.mp4" give "D:\Lib\Files\12.mp4".
                    sourceFilePath = String.Format("{0}Files\{1}", MainForm.DataPath, filename)
                    desFilePath = System.IO.Path.Combine(videoMergeFolderPath, filename)
                    Try

                        ' The counter comes from IndexOf, so the third of five files shows (3/5).
                        ' With duplicate names, every copy shows the position of the first
                        ' occurrence.
                        UpdateMessage(String.Format("Loading video(s) from video data repository... ({0}/{1})", videoFileList.IndexOf(filename) + 1, videoFileList.Count))
                        If Not CopyFileWithProgressUpdate(sourceFilePath, desFilePath, True) Then 'the operation is incomplete.

                            ' The partly copied destination is added to the list so that the
                            ' Finally deletes it along with the earlier copies.
                            fileNames.Add(desFilePath)
                            Return Nothing
                        End If
                    Catch ex As Exception

                        FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, String.Format("The affected chapter file: {0}", sourceFilePath), "{B8DE6BCA-626B-497C-BAC9-1F17A372704E}")
                        Return Nothing
                    End Try

                    If File.Exists(desFilePath) Then
                        If cvCrypto IsNot Nothing Then
                            ' Decryption runs in place on the working copy, so the returned paths
                            ' point to plain video files.
                            cvCrypto.DecryptFile(desFilePath)
                        End If

                        fileNames.Add(desFilePath)
                    Else
                        FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("Unable to copy the file from {0} to {1}. Please ensure sufficient file access permission is granted for the current user.", sourceFilePath, desFilePath), "{C048E7CB-4AD0-437C-8BB8-95283CF72316}")
                        Return Nothing
                    End If
                Next
                isSuccessful = True
            End If

        Catch ex As Exception

            fileNames = Nothing

            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{87C331F6-AC4F-4518-9531-3703D1F16BF5}")
        Finally
            Try
                ' Runs on every failure path except the outer Catch, which has already set
                ' fileNames to Nothing.
                If Not isSuccessful AndAlso Not IsNothing(fileNames) AndAlso fileNames.Count > 0 Then
                    fileNames.ForEach(Sub(fileName As String)
                                          Try
                                              If File.Exists(fileName) Then
                                                  File.Delete(fileName)
                                              End If
                                          Catch ex As Exception
                                              FenviNor.Log.LoggerManager(Of ElvaRia.ChapterConcatenator.GeneralLogger).RecordMessage(ex, )
                                          Finally
                                              If File.Exists(fileName) Then
                                                  File.Delete(fileName)
                                              End If

                                          End Try
                                      End Sub)

                    fileNames = Nothing
                End If
            Catch ex As Exception
                LogException(ex)
            End Try

            If cvCrypto IsNot Nothing Then
                cvCrypto.Dispose()
            End If
        End Try

        Return fileNames
    End Function
    ''' <summary>
    ''' Copy a file from one location and another.
    ''' </summary>
    ''' <param name="srcFilePath">The file path of source file.</param>
    ''' <param name="destFilePath">The file path of the destination file.</param>
    ''' <param name="deleteDestFile">Delete the destination file if it exists.</param>
    ''' <returns>
    ''' Success - true.
    ''' Fail - false.
    ''' </returns>
    ''' <remarks></remarks>
    Private Function CopyFileWithProgressUpdate(ByVal srcFilePath As String, ByVal destFilePath As String, ByVal deleteDestFile As Boolean) As Boolean
        ' When deleteDestFile is True, an existing destination is overwritten by FileMode.Create
        ' rather than deleted first.
        If Not deleteDestFile AndAlso File.Exists(destFilePath) Then
            Throw New IO.IOException(destFilePath & " already exists.")
        End If
        Dim parentFolderPath As String = Path.GetDirectoryName(destFilePath)
        If Not Directory.Exists(parentFolderPath) Then
            Directory.CreateDirectory(Path.GetDirectoryName(destFilePath))
        End If


        ' Files are copied in 64 KiB chunks, with a shorter final chunk. A 150000-byte file is
        ' copied as 65536, 65536 and 18928 bytes.
        Dim readSize As Long = 65536


        Using srcFileStream As New IO.FileStream(srcFilePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            Using srcBinaryReader As New IO.BinaryReader(srcFileStream)
                Dim srcFileLen As Long = srcFileStream.Length
                Dim totalByteRead As Long = 0

                Dim buff() As Byte = Nothing
                buff = New Byte(65536) {}
                Using destFileStream As New IO.FileStream(destFilePath, IO.FileMode.Create, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
                    ' A zero-length source skips the loop entirely, leaves an empty destination
                    ' file and returns True.
                    Do While totalByteRead < srcFileLen
                        If Me.isStopped = True Then

                            ' Cancelling leaves the partly written destination file in place; the
                            ' caller is responsible for removing it.
                            Return False
                        End If

                        If ((srcFileLen - totalByteRead) >= readSize) Then
                            buff = srcBinaryReader.ReadBytes(readSize)
                            destFileStream.Write(buff, 0, readSize)
                            totalByteRead += readSize
                        Else
                            readSize = srcFileLen - totalByteRead
                            buff = srcBinaryReader.ReadBytes(readSize)
                            destFileStream.Write(buff, 0, readSize)

                            totalByteRead = srcFileLen
                        End If

                        If srcFileLen > 0 Then
                            ' Progress is the percentage of bytes copied. For the 150000-byte
                            ' file, CInt(43.69) gives 44, then CInt(87.38) gives 87, then 100.
                            Me.Value = CInt((totalByteRead * 100) / srcFileLen)
                        End If
                    Loop
                End Using
            End Using
        End Using

        Return True
    End Function
    ''' <summary>
    ''' Returns a status code: 0 when all chapters are live, 4 when all are deleted and have
    ''' checksums, and otherwise the first failure found (1 unsupported extension, 2 mixed
    ''' extensions, 3 no package, 5 deleted without checksum, 6 mixed deleted states, -1 exception).
    ''' Names appended before an early exit stay in fileNames.
    ''' </summary>
    Private Function ValidateVideoChapters(ByVal clkPkg As ClkPackage, ByVal videoChapterIds As List(Of Integer), ByRef fileNames As List(Of String)) As Integer
        LnLog("ValidateVideoChapters...")

        Dim validationFlag As Integer = 0
        Dim beginningVideoExtension As String = Nothing
        Dim boolChapterIsDeleted As Nullable(Of Boolean) = Nothing
        ' videoChapterIds and fileNames must not be Nothing, because both are enumerated here,
        ' outside the Try, and a Nothing list would throw to the caller.
        videoChapterIds.ForEach(Sub(id As Integer)
                                    Log(id.ToString())
                                End Sub)

        fileNames.ForEach(Sub(fileName As String)
                              Log(fileName)

                          End Sub)
        Try
            If clkPkg IsNot Nothing Then

                For Each chapterId As Integer In videoChapterIds

                    ' An ID with no matching chapter yields a Nothing extension, which fails the
                    ' .wmv, .avi and .mp4 comparisons.
                    Dim chapterExtension As String = GetChapterVideoExtension(clkPkg, chapterId)

                    ' .wmv, .avi and .mp4 are accepted in any letter case. Any other extension
                    ' that PlaybackInfo.IsValidCVVideo approves is accepted only when exactly one
                    ' chapter is selected.
                    If String.Compare(chapterExtension, ".wmv", True) = 0 OrElse (String.Compare(chapterExtension, ".avi", True) = 0 OrElse String.Compare(chapterExtension, ".mp4", True) = 0 OrElse (videoChapterIds.Count = 1 And PlaybackInfo.IsValidCVVideo(chapterExtension))) Then


                        ' The first accepted chapter sets the extension that all later chapters
                        ' must match, e.g. ".mp4" followed by ".wmv" gives 2.
                        If beginningVideoExtension Is Nothing Then
                            beginningVideoExtension = chapterExtension
                        End If

                        If String.Compare(chapterExtension, beginningVideoExtension, True) <> 0 Then
                            validationFlag = 2 'different chapter format
                            Exit For
                        Else
                            Dim chapterChecksum As String = Nothing
                            Dim chapterIsDeleted As Boolean = IsChapterFileDeleted(clkPkg, chapterId, chapterChecksum)
                            Log(chapterId & ", chapterDeleted: " & chapterIsDeleted.ToString())

                            ' The first chapter likewise sets the deleted state, so a live chapter
                            ' followed by a deleted one gives 6. Code 4 is therefore only possible
                            ' when every chapter is deleted.
                            If Not boolChapterIsDeleted.HasValue Then
                                boolChapterIsDeleted = chapterIsDeleted
                            End If

                            If boolChapterIsDeleted IsNot Nothing AndAlso chapterIsDeleted <> CBool(boolChapterIsDeleted) Then
                                validationFlag = 6 'different delete flag
                                Exit For
                            Else

                                If chapterIsDeleted Then
                                    If String.IsNullOrEmpty(chapterChecksum) Then
                                        validationFlag = 5 'missing deleted file
                                        Exit For
                                    Else
                                        validationFlag = 4 'deleted file
                                        If fileNames IsNot Nothing Then
                                            ' A deleted chapter contributes its checksum instead
                                            ' of a file name.
                                            fileNames.Add(chapterChecksum)
                                        End If
                                    End If

                                Else

                                    ' A live chapter's file name is its ID plus its extension,
                                    ' e.g. chapter 12 with ".mp4" gives "12.mp4".
                                    Dim videoFileName As String = String.Format("{0}{1}", chapterId.ToString(), chapterExtension)
                                    Log("videoFileName: " & videoFileName)
                                    If fileNames IsNot Nothing Then
                                        fileNames.Add(videoFileName)
                                    End If
                                End If

                            End If
                        End If

                    Else
                        validationFlag = 1 'invalid file chapter format
                        Exit For
                    End If

                Next


            Else
                validationFlag = 3 'no data
            End If
        Catch ex As Exception

            validationFlag = -1
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while validating the video chapters.", "{F1EF8EB6-0FFA-4CCD-96F3-175CCD27A7BC}")
        End Try

        Return validationFlag
    End Function

    ''' <summary>
    ''' Returns True and outputs the checksum for the first chapter with this ID that is marked
    ''' deleted. The checksum is reset to Nothing first, so a live or missing chapter never leaves
    ''' an earlier value behind. Errors are logged and give False.
    ''' </summary>
    Private Function IsChapterFileDeleted(ByVal clkPkg As ClkPackage, ByVal chapterId As Integer, ByRef chapterChecksum As String) As Boolean
        Dim chapterIsDeleted As Boolean = False

        Try
            chapterChecksum = Nothing
            If clkPkg IsNot Nothing AndAlso clkPkg.Chapters IsNot Nothing Then
                Dim foundChapter = (From chapter In clkPkg.Chapters Where chapter.ID = chapterId).FirstOrDefault

                If foundChapter IsNot Nothing Then
                    'isDeleted flag = 0x10 or fileNo = 0
                    If (foundChapter.FileStatus And &H10) > 0 OrElse (foundChapter.FileStatus And 1) > 0 Then
                        chapterIsDeleted = True
                        chapterChecksum = foundChapter.Checksum
                    End If
                End If
            End If
        Catch ex As Exception

            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{7C086263-63BA-4C83-B19F-BE939B829082}")
        End Try


        Return chapterIsDeleted
    End Function

    ''' <summary>
    ''' Linear scan that returns the first matching chapter's extension. It returns Nothing when the
    ''' package is Nothing or no chapter matches. A Nothing Chapters list throws, is logged, and
    ''' also gives Nothing.
    ''' </summary>
    Private Function GetChapterVideoExtension(ByVal clkPkg As ClkPackage, ByVal chapterId As Integer) As String
        Dim chapterExtension As String = Nothing

        Try
            If clkPkg IsNot Nothing Then
                For Each chapter As ClkPackage.Chapter In clkPkg.Chapters
                    If chapter.ID = chapterId Then
                        chapterExtension = chapter.Extension
                        Exit For
                    End If
                Next

            End If
        Catch ex As Exception

            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{42DC6EE7-2E79-4CDE-B43B-9169F44E7034}")
        End Try

        Return chapterExtension
    End Function
End Class

' Imports video files into an existing library package, adding each one as a new chapter.
' ProcessVideoImporting runs first: when conversion is required it transcodes each source file
' that is not already H.264 encoded, re-validates the resulting files, then calls ImportVideo and
' raises ImportingCompleted. ImportVideo adds a chapter row for each validated file, copies the
' file into the library's Files folder named by the chapter ID, encrypts the copy and finally
' stores the package's new total duration. The optional progress form is updated throughout,
' closed in the Finally block, and temporary transcoded files are deleted there.
Imports System.IO
Imports System.Environment
Imports ElvaRia.Components.Configuration

Imports ElvaRia.Components.OS


Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.PlayerComponent
Imports ElvaRia.Player.Ui.Windows

Imports LearningObject.Tagging.Engine

Imports FenviNor

Public Class VideoImporterToLibrary
    Inherits VideoImporter

    ''' <summary>
    ''' Receives the package ID and its readable total duration; the duration is Nothing when the
    ''' duration update did not succeed.
    ''' </summary>
    Public Delegate Sub VideoImportCompleteHandler(ByVal videoId As Integer, ByVal videoDuration As String)
    Public Event ImportingCompleted As VideoImportCompleteHandler

    ''' <summary>
    ''' Target package whose ID, title, chapters and permission value drive chapter numbering and
    ''' storage.
    ''' </summary>
    Private _clkPkg As ClkPackage = Nothing
    ''' <summary>
    ''' Library data source used to add, reorder and remove chapter rows.
    ''' </summary>
    Private _dataSource As ElvaRia.Data.Local.DirectLibraryDataSource = Nothing


    Public Sub New(ByVal clkPkg As ClkPackage, ByVal conversionRequired As Boolean, ByVal fileList As List(Of String), ByVal validatedFileList As List(Of ExternalVideoFile), ByVal dataSource As ElvaRia.Data.Local.DirectLibraryDataSource)
        ' The package title is what the base importer receives as its title.
        MyBase.New(clkPkg.Title, conversionRequired, fileList, validatedFileList)
        _clkPkg = clkPkg
        _dataSource = dataSource
    End Sub

    Protected Overrides Sub ProcessVideoImporting()
        Dim transcodeFileList As List(Of TempConvertedFile) = Nothing
        Dim transcodingCancelled As Boolean = False
        Dim isImportFinished As Boolean = False

        Try
            ' Check to see we need to convert
            If _conversionRequired = True Then
                ' Yes, lets convert
                transcodeFileList = New List(Of TempConvertedFile)
                Dim vidCount = _sourceFileList.Count
                For i As Integer = 0 To vidCount - 1
                    Dim videoFileName As String = Nothing
                    Dim errorDescription As String = Nothing
                    If _progressForm IsNot Nothing Then
                        _progressForm.UpdateMessage(String.Format("Validating video... ({0}/{1})", i + 1, vidCount))
                        _progressForm.Value = 0
                    End If
                    Dim sourceFile = _sourceFileList(i)
                    ' A case-insensitive path match with a non-zero H264Encoded flag means the
                    ' file is already usable, so it is kept as-is and marked original so the
                    ' Finally block never deletes it.
                    If _sourceValidatedFileList IsNot Nothing AndAlso _sourceValidatedFileList.Any(Function(ef) (String.Compare(sourceFile, ef.FullFilePath, True) = 0 AndAlso ef.H264Encoded <> 0)) Then
                        If _progressForm IsNot Nothing Then
                            _progressForm.UpdateMessage(String.Format("No conversion is required for this video - {0}", IO.Path.GetFileName(sourceFile)))
                            _progressForm.Value = 100
                        End If

                        Dim conFile As New TempConvertedFile
                        conFile.FullPath = sourceFile
                        conFile.OriginalSourceFile = True
                        transcodeFileList.Add(conFile)
                    Else
                        If _progressForm IsNot Nothing Then
                            _progressForm.UpdateMessage(String.Format("Transcoding video... ({0}/{1})", i + 1, vidCount))
                            _progressForm.Value = 0
                        End If
                        ' On a False result the loop stops at this file; files transcoded before
                        ' it are still in transcodeFileList and get deleted in Finally.
                        If TranscodeVideo(sourceFile, videoFileName, errorDescription) Then
                            Dim convertedFile As New TempConvertedFile
                            convertedFile.FullPath = videoFileName
                            convertedFile.OriginalSourceFile = False
                            transcodeFileList.Add(convertedFile)
                        Else
                            transcodingCancelled = True
                            ' close the transcoding progress window
                            If _progressForm IsNot Nothing Then
                                _progressForm.Close()
                                ' Cleared so later progress updates and the Finally block skip the
                                ' already closed form.
                                _progressForm = Nothing
                            End If
                            If errorDescription IsNot Nothing Then
                                MsgBox(errorDescription, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                            End If
                            Exit For
                        End If
                    End If
                Next
            End If

            ' Returning here still runs Finally, so any temporary transcoded files are removed.
            If transcodingCancelled = True Then
                ' stop importing
                Return
            End If

            ' transcoding is successful, get the list of transcoded files
            If _conversionRequired = True Then
                ' Revalidate converted files
                If _sourceValidatedFileList Is Nothing Then
                    _sourceValidatedFileList = New List(Of ExternalVideoFile)
                Else
                    ' The list is refilled from the converted paths, so ImportVideo iterates the
                    ' transcoded files rather than the original sources.
                    _sourceValidatedFileList.Clear()
                End If
                If Not VerifyVideoFiles((From tcf As TempConvertedFile In transcodeFileList Select tcf.FullPath).ToList(), _sourceValidatedFileList) Then
                    MsgBox("Failed to validate the converted videos!", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return
                End If
            End If

            If _progressForm IsNot Nothing Then
                _progressForm.ResetUIControls(False)
                _progressForm.HasImportStarted = True
            End If

            Dim importError As String = Nothing
            Dim videoDuration As String = Nothing
            ' A message appears only when ImportVideo set importError; failures it only logged
            ' leave importError Nothing and show nothing.
            If ImportVideo(importError, videoDuration) = False AndAlso importError IsNot Nothing Then
                MsgBox(importError, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
            End If
            If _progressForm IsNot Nothing Then
                _progressForm.HasImportCompleted = True
            End If

            ' Raised whether or not ImportVideo succeeded.
            RaiseEvent ImportingCompleted(_clkPkg.ID, videoDuration)
        Catch ex As Exception
            ' Exceptions are logged and not rethrown; cleanup still happens in Finally.
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{6006C394-E7DA-48D7-A88C-4A8A5DF7FFD8}")
        Finally
            If _progressForm IsNot Nothing Then
                ' Detaches the cancel handler before closing so the form stops calling back into
                ' this importer.
                RemoveHandler _progressForm.TranscodingCancelled, AddressOf OnCancelTranscoding
                _progressForm.Close()
                _progressForm = Nothing
            End If
            If transcodeFileList IsNot Nothing AndAlso transcodeFileList.Count > 0 Then
                ' Only files with OriginalSourceFile False are deleted, so the user's source
                ' videos are never touched.
                For Each filePath In (From tcf As TempConvertedFile In transcodeFileList Where tcf.OriginalSourceFile = False Select tcf.FullPath)
                    DeleteTempFiles(filePath)
                Next
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when every file was added, copied and encrypted; on failure importError
    ''' holds a user message, except for exceptions caught by the outer handler, which are only
    ''' logged.
    ''' </summary>
    Private Function ImportVideo(ByRef importError As String, ByRef videoDuration As String) As Boolean
            Dim totalDuration As New TimeSpan
            Dim result As Boolean = False
            Dim mdCalc As CvCalculator = Nothing
            Dim fileCopier As CvFileCopier = Nothing
            Dim pkgEncrypter As CvCrypto = Nothing

            Try
                importError = Nothing
                videoDuration = Nothing

                mdCalc = New CvCalculator
                fileCopier = New CvFileCopier
                pkgEncrypter = New CvCrypto

                ' Repair the chapter order if needed
                If _dataSource.DoesNeedToSortVideoChapterOrder(_clkPkg.ID) Then
                    _dataSource.SortVideoChapterOrder(_clkPkg.ID)
                End If

                ' Find the next chapter number after the existing chapters
                Dim chapterCount As Integer = 0
                If _clkPkg.Chapters.Count > 0 Then
                    ' New chapters continue after the highest existing number; for chapters
                    ' numbered 1, 2 and 5 the first imported file becomes chapter 6.
                    chapterCount = _clkPkg.Chapters.Max(Function(c) c.Number) + 1
                End If
                If chapterCount <= 0 Then
                    ' Fallback when the maximum number is -1 or lower, or when there are no
                    ' chapters (0 gives chapter 1).
                    chapterCount = _clkPkg.Chapters.Count + 1
                End If

                If _progressForm IsNot Nothing Then
                    _progressForm.Value = 0
                End If

                ' Count total video duration first
                If _clkPkg.Chapters IsNot Nothing Then
                    For Each chap In _clkPkg.Chapters
                        Try
                            ' The total starts from the existing chapters' times in seconds, so
                            ' the stored duration covers the whole package; a failing chapter is
                            ' logged and skipped.
                            totalDuration = totalDuration.Add(TimeSpan.FromSeconds(chap.Time))
                        Catch ex As Exception
                            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{E1D96466-5C24-40F3-AB72-FE9054D43F6E}")
                        End Try
                    Next
                End If

                ' Search through all files
                For fileIndex As Integer = 0 To _sourceValidatedFileList.Count - 1

                    If _progressForm IsNot Nothing Then
                        _progressForm.UpdateMessage(String.Format("Importing video to library... ({0}/{1})", fileIndex + 1, _sourceValidatedFileList.Count))
                    End If

                Try
                    Dim videoFile As ExternalVideoFile = _sourceValidatedFileList(fileIndex)
                    Dim title As String = String.Format("Chapter {0}", chapterCount)
                    Dim md5 As String = mdCalc.MD5CalcFile(videoFile.FullFilePath)
                    ' The chapter row is added before copying because its ID names the destination
                    ' file; each copy failure below removes the row again so no chapter is left
                    ' without a file.
                    Dim chapId As Integer = _dataSource.AddVideoChapter(_clkPkg.ID, chapterCount, videoFile.VideoDuration, title, videoFile.FileExtension, videoFile.FileSize, _clkPkg.PermissionValue, md5, 0, 0)

                    Try
                        ' For existing chapters of 60 and 90 seconds and one new 30-second file
                        ' the total becomes 180 seconds.
                        totalDuration = totalDuration.Add(TimeSpan.FromSeconds(videoFile.VideoDuration))
                    Catch ex As Exception
                    FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{81CAA24A-26A6-415A-9344-0F87E2832AA5}")
                    End Try

                    chapterCount += 1 ' increment chapter number

                    Dim destFilePath As String = Nothing
                    Try
                        ' DataPath is concatenated directly, so with chapter ID 42 and ".mp4" the
                        ' target is DataPath followed by "Files\42.mp4".
                        destFilePath = String.Format("{0}Files\{1}{2}", LibraryMain.DataPath, chapId, videoFile.FileExtension)
                        fileCopier.CopyFile(videoFile.FullFilePath, destFilePath, True)

                        ' Ok, file copied, lets encrypt now
                        If IO.File.Exists(destFilePath) Then
                            ' The copy is encrypted in place, so only the encrypted form stays in
                            ' the library folder.
                            pkgEncrypter.EncryptFile(destFilePath)
                        Else
                            importError = String.Format("The file is not successfully added to the publisher: {0}", destFilePath)
                            _dataSource.RemoveVideoChapter(chapId)
                            ' Exit Function returns the current result, which is still False at
                            ' this point.
                            Exit Function
                        End If
                    Catch authError As UnauthorizedAccessException
                        ' User does not have write permissions to create new videos
                        importError = String.Format("The current user account does not have permission to write to ElvaRia video folder:{0}{0}{1}Files\{0}{0}Please ensure that the current user can read and write to this folder and then try again.", NewLine, LibraryMain.DataPath)
                        _dataSource.RemoveVideoChapter(chapId)
                        Return False
                    Catch dirExc As DirectoryNotFoundException
                        ' Cound not find Files folder
                        importError = String.Format("ElvaRia binary data directory could not be located at the following path:{0}{0}{1}Files\{0}{0}Please ensure that this folder can be accessed and then try again.", NewLine, LibraryMain.DataPath)
                        _dataSource.RemoveVideoChapter(chapId)
                        Return False
                    Catch fileNotFoundEx As FileNotFoundException
                        importError = String.Format("An error has occurred whilst trying to locate the following video file: {0}{0}{1}", NewLine, fileNotFoundEx.FileName)
                        _dataSource.RemoveVideoChapter(chapId)
                        Return False
                    Catch ioEx As IOException
                        importError = String.Format("An I/O error has occurred whilst transferring the compressed video to ElvaRia file system. Error: -1511{0}{1}Please ensure the binary data repository is accessible and has enough disk space and then try again.{2}{3}If the problem persists, please contact ElvaRia.{4}" & vbCrLf & "{5}", vbCrLf, vbCrLf, vbCrLf, vbCrLf, vbCrLf, CvUiUtil.GetIOExcpetionDesription(videoFile.FullFilePath, destFilePath, ioEx, "video"))
                        _dataSource.RemoveVideoChapter(chapId)
                        Return False
                    Catch ex As Exception
                        importError = String.Format("An error has occurred whilst copying the video chapter to your file system. Error: -1511{0}{1}Please try again.{2}" & vbCrLf & "{3}", vbCrLf, vbCrLf, vbCrLf, CvUiUtil.GetIOExcpetionDesription(videoFile.FullFilePath, destFilePath, ex, "video"))
                        _dataSource.RemoveVideoChapter(chapId)
                        Return False
                    End Try
                Catch ex As Exception
                    ' Reached for failures before or outside the copy, such as hashing or adding
                    ' the chapter row, so there is no chapter row to remove here; chapters added
                    ' for earlier files remain.
                    importError = String.Format("An error has occurred while adding the chapter to the publisher: {0}", ex.Message)
                    Return False
                End Try

                    If _progressForm IsNot Nothing Then
                        ' Progress is per file; the second of four files sets 50.
                        _progressForm.Value = ((fileIndex + 1) * 100) / _sourceValidatedFileList.Count
                    End If

                Next
                ' Update Video Duration
                Dim duration = ElvaRia.Components.MediaEditor.DurationUtils.ToReadableDuration(totalDuration.TotalSeconds)
                Try
                    Using pub As New CvdbWriter(LibraryMain.LibraryDatabasePath)
                        pub.AcceptConcurrencyIssue = True
                        pub.BinaryDataPath = LibraryMain.DataPath
                        ' A failure here is only logged: the function still returns True but
                        ' videoDuration stays Nothing.
                        pub.UpdateVideoDuration(_clkPkg.ID, duration, _dataSource.RawData)
                    End Using
                    videoDuration = duration
                Catch ex As Exception
                    FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{B7716BEB-A705-4BD4-838E-3D1ECFBF1F88}")
                End Try

                If _progressForm IsNot Nothing Then
                    _progressForm.Value = 100
                End If
                result = True
            Catch ex As Exception
                ' Unexpected errors leave result False and importError Nothing.
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{5024019F-27E1-4FA2-8CBA-7784DE943A0E}")
            Finally
                ' Helpers are disposed here so early Return and Exit Function paths also release
                ' them.
                If mdCalc IsNot Nothing Then
                    mdCalc.Dispose()
                End If
                If fileCopier IsNot Nothing Then
                    fileCopier.Dispose()
                End If
                If pkgEncrypter IsNot Nothing Then
                    pkgEncrypter.Dispose()
                End If
            End Try

        Return result
    End Function

End Class

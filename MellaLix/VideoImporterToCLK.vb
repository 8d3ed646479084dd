' Imports one or more videos into a CLK package on the background thread started by
' BeginImportingVideos. ProcessVideoImporting optionally transcodes each source that is not
' already a validated H.264 file, then re-probes the resulting files into
' _sourceValidatedFileList. ImportVideo then copies each file into the package folder under an
' MD5-based name, encrypts it, appends a chapter and rewrites the package XML. Transcoded
' temporaries are tracked as TempConvertedFile entries and deleted in a Finally block whatever the
' outcome, while the user's own files are kept. ImportingCompletedCLK is raised only when
' transcoding and re-validation succeed and no exception escapes.
Imports System.Runtime.CompilerServices
Imports System.IO
Imports FenviNor
Imports ElvaRia.Components.CommonFolder

Public Class VideoImporterToCLK
    Inherits VideoImporter


    Public Delegate Sub VideoImportCompleteHandlerCLK(resultClk As CLK)

    ''' <summary>
    ''' Raised from the worker thread, so handlers that touch forms run off the UI thread.
    ''' </summary>
    Public Event ImportingCompletedCLK As VideoImportCompleteHandlerCLK

    Private _clk As CLK = Nothing
    Public Sub New(ByVal clk As CLK, ByVal conversionRequired As Boolean, ByVal fileList As List(Of String), _
                   ByVal validatedFileList As List(Of ExternalVideoFile))
        ' clk.Title is read before the base constructor runs, so a Nothing clk throws here.
        MyBase.New(clk.Title, conversionRequired, fileList, validatedFileList)
        _clk = clk
    End Sub


    Protected Overrides Sub ProcessVideoImporting()
        Dim tempImportingFiles As List(Of TempConvertedFile) = Nothing
        Dim hasErrorOccurred As Boolean = False

        Try
            ' Without conversion, tempImportingFiles stays Nothing and ImportVideo walks
            ' _sourceValidatedFileList as given. A Nothing list there throws inside ImportVideo
            ' and is reported through its importError.
            If (_conversionRequired) Then
                'Start Transcoding the videos..., quit the function if transcoding failure...
                tempImportingFiles = New List(Of TempConvertedFile)()

                For index = 0 To _sourceFileList.Count - 1
                    Dim ppgFile As String = Nothing
                    Dim outputErr As String = Nothing

                    If Not (_progressForm Is Nothing) Then
                        _progressForm.UpdateMessage(String.Format("Validating video... ({0}/{1})", index + 1, _sourceFileList.Count))
                        _progressForm.Value = 0
                    End If

                    Dim currentSourceVideoFile As String = _sourceFileList(index)

                    'Simply verify if the dropped video exist from the validated video file list, if yes, just import it without transcoding....
                    If Not (_sourceValidatedFileList Is Nothing) AndAlso (_sourceValidatedFileList.Any(Function(v) String.Compare(currentSourceVideoFile, v.FullFilePath, True) = 0 AndAlso v.H264Encoded)) Then
                        If Not (_progressForm Is Nothing) Then
                            _progressForm.UpdateMessage(String.Format("No conversion is required for this video - {0}", Path.GetFileName(currentSourceVideoFile)))
                            _progressForm.Value = 100
                        End If

                        Dim originalSourceFile As New TempConvertedFile
                        originalSourceFile.FullPath = currentSourceVideoFile
                        ' Marked as the user's file so the cleanup in Finally leaves it in place.
                        originalSourceFile.OriginalSourceFile = True

                        tempImportingFiles.Add(originalSourceFile)
                    Else
                        If Not (_progressForm Is Nothing) Then
                            _progressForm.UpdateMessage(String.Format("Transcoding video... ({0}/{1})", index + 1, _sourceFileList.Count))
                            _progressForm.Value = 0
                        End If

                        ' The first failure ends the loop. Files already transcoded stay in
                        ' tempImportingFiles and are deleted in Finally.
                        If Not (TranscodeVideo(currentSourceVideoFile, ppgFile, outputErr)) Then
                            hasErrorOccurred = True

                            If Not (_progressForm Is Nothing) Then
                                ' Closing and clearing the dialog here means the Finally block
                                ' skips RemoveHandler for it.
                                _progressForm.Close()
                                _progressForm = Nothing
                            End If

                            ' A user cancel leaves outputErr Nothing, so no message box appears in
                            ' that case.
                            If Not (outputErr Is Nothing) Then
                                MsgBox(outputErr, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                            End If

                            Exit For
                        End If

                        Dim transcodedFile As New TempConvertedFile
                        transcodedFile.FullPath = ppgFile
                        transcodedFile.OriginalSourceFile = False

                        tempImportingFiles.Add(transcodedFile)
                    End If
                Next
            End If

            ' Exiting here still runs Finally, but ImportingCompletedCLK is not raised.
            If (hasErrorOccurred) Then Exit Sub

            'Validate pending importing file list again after conversion...
            If (_conversionRequired) Then
                ' Rebuilt from the files that will actually be copied (originals and transcoded
                ' outputs), so durations, sizes and extensions describe the imported files. Clear
                ' also empties the caller's list because it is the same object.
                If _sourceValidatedFileList Is Nothing Then
                    _sourceValidatedFileList = New List(Of ExternalVideoFile)
                Else
                    _sourceValidatedFileList.Clear()
                End If
                If Not (VideoImporter.VerifyVideoFiles(tempImportingFiles.Select(Function(tcf) tcf.FullPath).ToList(), _sourceValidatedFileList)) Then
                    MsgBox("Failed to validate the converted videos!", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    ' Failing validation ends the import without raising the event; Finally still
                    ' removes the transcoded temporaries.
                    Exit Sub
                End If
            End If

            If Not (_progressForm Is Nothing) Then
                _progressForm.ResetUIControls(False)
                ' Tells the dialog that the copy phase has begun.
                _progressForm.HasImportStarted = True
            End If

            Dim importError As String = Nothing

            If Not (ImportVideo(importError)) AndAlso (Not importError Is Nothing) Then
                MsgBox(importError, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
            End If

            If Not (_progressForm Is Nothing) Then
                _progressForm.HasImportCompleted = True
            End If

            ' Raised even when ImportVideo failed. In that case _clk may already hold chapters
            ' added for earlier files, although the package XML was not rewritten.
            RaiseEvent ImportingCompletedCLK(_clk)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{3B59D9DF-B4EB-48EE-827D-A1BBECED2841}")
        Finally
            ' Unhooks the cancel handler before closing, so a dialog that is still open cannot
            ' call back into this importer.
            If Not (_progressForm Is Nothing) Then
                RemoveHandler _progressForm.TranscodingCancelled, AddressOf Me.OnCancelTranscoding
                _progressForm.Close()
                _progressForm = Nothing
            End If

            'Remove all converted temporary files...
            If (Not tempImportingFiles Is Nothing) AndAlso (tempImportingFiles.Count > 0) Then
                ' Only converted outputs are deleted. Entries with OriginalSourceFile True are the
                ' user's files and are skipped.
                For Each importedFile In tempImportingFiles.Where(Function(tcf) Not tcf.OriginalSourceFile).Select(Function(tcf) tcf.FullPath)
                    VideoImporter.DeleteTempFiles(importedFile)
                Next
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Appends one chapter per validated file and names each by the MD5 of its content. It then
    ''' updates the total duration and saves the package XML to BaseUrl. Copy errors and other
    ''' exceptions return False with importError set.
    ''' </summary>
    Private Function ImportVideo(ByRef importError As String) As Boolean
        Dim isSuccessful As Boolean = False
        Dim md5Calculator As CvCalculator = Nothing
        Dim cvFileCopier As CvFileCopier = Nothing
        Dim cvCrypto As CvCrypto = Nothing

        Dim totalDuration As TimeSpan
        ' New chapters are numbered after the existing ones. With 3 chapters already present, two
        ' imports become "Chapter 4" and "Chapter 5".
        Dim totalChapterCount As Integer = 1
        Dim importedClkFileName As String = Nothing
        Dim basePath As String = Nothing

        Try
            importError = Nothing
            md5Calculator = New CvCalculator
            cvFileCopier = New CvFileCopier()
            cvCrypto = New CvCrypto
            ' For a BaseUrl of "D:\pkgs\Lesson.xml", chapters go into the folder "Lesson" under
            ' "D:\pkgs", and Path records "Lesson\<md5>.mp4".
            importedClkFileName = System.IO.Path.GetFileNameWithoutExtension(_clk.BaseUrl)
            basePath = System.IO.Path.GetDirectoryName(_clk.BaseUrl)

            If Not (_clk.Chapters Is Nothing) Then
                totalChapterCount = _clk.Chapters.Count + 1
            End If

            If Not (_progressForm Is Nothing) Then
                _progressForm.Value = 0
            End If

            ' The running total starts with the existing chapters' seconds. A failure on one
            ' chapter is logged and that chapter is skipped rather than aborting the import.
            If (Not _clk.Chapters Is Nothing) Then
                For Each cr In _clk.Chapters
                    Try
                        totalDuration = totalDuration.Add(TimeSpan.FromSeconds(cr.Duration))
                    Catch ex As Exception
                        Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{2D4B2FDC-886D-449D-B72B-6AAB247F3088}")
                    End Try
                Next
            End If

            For index = 0 To _sourceValidatedFileList.Count - 1
                Dim newClkChapter As CLKChapter = Nothing

                If Not (_progressForm Is Nothing) Then
                    _progressForm.UpdateMessage(String.Format("Importing video to working folder... ({0}/{1})", index + 1, _sourceValidatedFileList.Count))
                End If

                Try
                    newClkChapter = New CLKChapter()
                    Dim externalVideo = _sourceValidatedFileList(index)
                    ' Naming by content checksum means two files with identical bytes get the same
                    ' chapter Path and target file.
                    Dim md5Checksum As String = md5Calculator.MD5CalcFile(externalVideo.FullFilePath)
                    Dim extractFile As String = String.Format("{0}{1}", md5Checksum, externalVideo.FileExtension)

                    newClkChapter.Title = String.Format("Chapter {0}", totalChapterCount + index)
                    newClkChapter.Duration = externalVideo.VideoDuration
                    newClkChapter.Checksum = md5Checksum
                    ' Stored relative to the folder of BaseUrl; Path.Combine below resolves it
                    ' against basePath.
                    newClkChapter.Path = String.Format("{0}\{1}", importedClkFileName, extractFile)

                    'Calculate all the total durations of the chapters...
                    Try
                        totalDuration = totalDuration.Add(TimeSpan.FromSeconds(externalVideo.VideoDuration))
                    Catch ex As Exception
                        Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{8974A7CC-D87C-47AB-8C5C-09252DA207A4}")
                    End Try

                    Dim targetFile As String = Nothing

                    Try
                        targetFile = Path.Combine(basePath, newClkChapter.Path)
                        cvFileCopier.CopyFile(externalVideo.FullFilePath, targetFile, True)

                        ' The copy is checked by looking for the target file, and only a present
                        ' file is encrypted in place.
                        If (System.IO.File.Exists(targetFile)) Then
                            cvCrypto.EncryptFile(targetFile)
                        Else
                            importError = String.Format("The file is not successfully added to the working folder: {0}", targetFile)
                            ' Returning mid-loop leaves chapters already appended for earlier
                            ' files in _clk.Chapters but skips the XML save. Finally still
                            ' disposes the helpers.
                            Return isSuccessful
                        End If
                    Catch ex As UnauthorizedAccessException
                        ' Permissions denied
                        importError = String.Format("The current user account does not have permission to write to ElvaRia's working folder:{0}{0}{1}Shared\{0}{0}Please ensure that the current user can read and write to this folder and then try again.", Environment.NewLine, LibraryMain.DataPath)
                        Return isSuccessful
                    Catch ex As DirectoryNotFoundException
                        ' Folder does not exist
                        importError = String.Format("ElvaRia binary data directory could not be located at the following path:{0}{0}{1}Shared\{0}{0}Please ensure that this folder can be accessed and then try again.", Environment.NewLine, LibraryMain.DataPath)
                        Return isSuccessful
                    Catch ex As FileNotFoundException
                        ' File not found
                        importError = String.Format("An error has occurred whilst trying to locate the following video file: {0}{0}{1}", Environment.NewLine, ex.FileName)
                        Return isSuccessful
                    Catch ex As IO.IOException
                        ' Other I/O error
                        importError = String.Format("An I/O error has occurred whilst transferring the compressed video to ElvaRia file system.{0}{1}Please ensure the binary data repository is accessible and has enough disk space and then try again.{2}{3}If the problem persists, please contact ElvaRia.{4}" & vbCrLf & "{5}", vbNewLine, vbNewLine, vbNewLine, vbNewLine, vbNewLine, CvUiUtil.GetIOExcpetionDesription(externalVideo.FullFilePath, targetFile, ex, "video"))
                        Return isSuccessful
                    Catch ex As Exception
                        ' Other error
                        importError = String.Format("An error has occurred whilst copying the video chapter to your file system.{0}{1}Please try again.{2}" & vbCrLf & "{3}", vbNewLine, vbNewLine, vbNewLine, CvUiUtil.GetIOExcpetionDesription(externalVideo.FullFilePath, targetFile, ex, "video"))
                        Return isSuccessful
                    End Try
                Catch ex As Exception
                    importError = String.Format("An error has occurred while adding the chapter to the working folder: {0}", ex.Message)
                    Return isSuccessful
                End Try

                ' A chapter is appended only after its file has been copied and encrypted.
                ' _clk.Chapters must exist here, or the outer Catch reports a save error.
                _clk.Chapters.Add(newClkChapter)
                If Not (_progressForm Is Nothing) Then
                    ' "/" gives a Double that CType rounds. The first of 3 files gives 100/3 ≈
                    ' 33.3, shown as 33, and the second gives 66.7, shown as 67.
                    _progressForm.Value = CType((((index + 1) * 100) / _sourceValidatedFileList.Count), Integer)
                End If
            Next

            ' Fractional total seconds are rounded to an Integer before being turned into the
            ' readable duration text.
            _clk.Duration = ElvaRia.Components.MediaEditor.DurationUtils.ToReadableDuration(CType(totalDuration.TotalSeconds, Integer))

            ' The package is serialised from the in-memory CLK, chapters just added included, and
            ' written over the file at BaseUrl.
            Dim xmlDoc = _clk.Save()
            xmlDoc.Save(_clk.BaseUrl, System.Xml.Linq.SaveOptions.None)

            If (Not _progressForm Is Nothing) Then
                _progressForm.Value = 100
            End If

            isSuccessful = True
        Catch ex As Exception
            ' Reached for a failure in the final save and for errors outside the per-file
            ' handlers, for example a Nothing validated list.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{BF5CBD37-A16A-4119-B984-86DC5F6C9EC3}")
            importError = String.Format("An error has occurred while saving the video chapters to the package: {0}", ex.Message)
        Finally
            ' Runs on every return path above, including the early returns from inside the loop.
            If Not (md5Calculator Is Nothing) Then
                md5Calculator.Dispose()
            End If

            If Not (cvFileCopier Is Nothing) Then
                cvFileCopier.Dispose()
            End If

            If Not (cvCrypto Is Nothing) Then
                cvCrypto.Dispose()
            End If
        End Try

        Return isSuccessful
    End Function
End Class

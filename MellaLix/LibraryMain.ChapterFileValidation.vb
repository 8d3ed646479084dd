' Adds media files picked by the user as new chapters, either to a stored library video record or
' to a working-folder CLK, once the files have been checked against each other and against the
' existing chapters. Each entry point runs a validator that returns a VideoStatusCode. A status
' below zero becomes an error dialog and stops the import. Any other status sets an attachment
' flag, which goes to an importer together with the list of files that
' VideoImporter.VerifyVideoFiles filled in. The importer's completion event then runs a handler
' that rebuilds the chapter list, but only if the same item is still selected in the tree.
Imports System.IO
Imports System.Xml.XPath
Imports FenviNor

Imports ElvaRia
Imports ElvaRia.Exchange.Components
Imports ElvaRia.Exchange.Components.DirectoryObjects
Imports ElvaRia.Cache.Manager
Imports ElvaRia.Data.Local
Imports ElvaRia.Library.Api
Imports ElvaRia.CvIO
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Components.CommonFolder


Partial Public Class LibraryMain
  Inherits Form


  ''' <summary>
  ''' Adds the files to a stored video record. The package is loaded by record ID, then the type
  ''' checks run, then the resolution checks, and only then does the asynchronous import start.
  ''' </summary>
  Private Sub AddFilesToVideoChapters(ByVal recordId As Integer, ByVal fileList As List(Of String))
    'The file list contains all of the selected valid files for adding into the video chapters
    'For example user want to add "b.mp4, c.mp4, d.mp4 and e.mp4" into these chapters: "a1.mp4", "a.2mp4", "a3.mp4".
    'The result after adding files into chapters is: "a1.mp4" + "b.mp4", "a.2mp4"+"c.mp4", "a3.mp4"+"d.mp4"+"e.mp4".

    Dim existingVideoPkg As ClkPackage = Nothing, addAttachment As Boolean = False
    Try
      ' A Nothing result from LoadClkPackageData ends the method with a warning, and nothing is
      ' imported.
      existingVideoPkg = LoadClkPackageData(recordId)
      If existingVideoPkg Is Nothing Then
        MessageBox.Show(Me, "Unable to load the video details. Please ensure ElvaRia database is accessible and then try again.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return
      End If

      Dim verifiedFileList As New List(Of ExternalVideoFile)
      ' verifiedFileList starts empty and is passed ByRef, so the validator can fill it. It is
      ' filled only on branches that call VideoImporter.VerifyVideoFiles, and it reaches the
      ' importer unchanged otherwise.
      Dim status As VideoStatusCode = ValidateVideoChapter(fileList, existingVideoPkg, verifiedFileList)
      ' Codes below zero count as failures. Each known one maps to its own message, and any other
      ' negative code gets the generic restart message.
      If status < 0 Then
        Dim message As String = Nothing
        Select Case status
          Case VideoStatusCode.Exception
            message = String.Format("Exception is encountered!{0}{0}Please check the log file for more details.", Environment.NewLine)
          Case VideoStatusCode.MixedFileTypeForImportingFiles
            message = String.Format("The video files you are going to add contain mixed video types.{0}{0}Please choose the files that have the same video type and try again.", Environment.NewLine)
          Case VideoStatusCode.MixedFileTypeForExistingChapters
            message = String.Format("The existing video chapters contain mixed video types.{0}{0}Please replace the video chapters that are in different video type and try again.", Environment.NewLine)
          Case VideoStatusCode.NotMatchedWithExistingNonMP4Chapters
            message = String.Format("The video files you are going to add do not match the existing video chapters in terms of video type.{0}{0}Please choose the files that have the same video type as the existing video chapters and try again.", Environment.NewLine)
          Case VideoStatusCode.InvalidMP4Files
            message = String.Format("The MP4 files you are going to add are not compatible with ElvaRia.{0}{0}Please ensure the selected MP4 files can be played in DVR and try again.", Environment.NewLine)
          Case VideoStatusCode.InvalidNonMP4Files
            message = String.Format("The video files you are going to add are not compatible with ElvaRia.{0}{0}Please ensure the selected video files can be played in DVR and try again.", Environment.NewLine)
          Case Else
            message = String.Format("Unknown error!{0}{0}Please restart the ElvaRia Publisher and try again.", Environment.NewLine)
        End Select
        MessageBox.Show(Me, message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return
      End If

      ' The resolution check runs only after the type checks pass, and it is given the original
      ' path list rather than the verified list. A non-empty string means failure and is shown
      ' word for word.
      Dim resMessage1 As String = ValidateVideoChapterResolution(fileList, existingVideoPkg)
      If Not String.IsNullOrEmpty(resMessage1) Then
        MessageBox.Show(Me, resMessage1, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return
      End If

      ' Matching chapters and new H.264 MP4 files import without attachments. Mismatched, mixed,
      ' non-MP4 or non-H.264 cases import with attachments. Any status not listed here leaves
      ' addAttachment at its initial False.
      Select Case status
        Case VideoStatusCode.MatchedWithExistingNonMP4Chapters,
             VideoStatusCode.MatchedWithExistingMP4Chapters,
             VideoStatusCode.NewMP4ImportingFiles
          addAttachment = False
        Case VideoStatusCode.NotMatchedWithExistingMP4Chapters,
             VideoStatusCode.NewNonMP4ImportingFiles,
             VideoStatusCode.NewMixedTypeImportingFiles,
             VideoStatusCode.MixedTypeImportingFilesWithExistingMP4Chapters,
             VideoStatusCode.NewNonH264ImportingMP4Files,
             VideoStatusCode.NonH264AddingToExistingMP4Chapters
          addAttachment = True
      End Select

      Dim directLibrary As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
      Dim importer As New VideoImporterToLibrary(existingVideoPkg, addAttachment, fileList, verifiedFileList, directLibrary)

      ' The handler is attached before the import begins, so a completion raised during
      ' BeginImportingVideos still reaches it.
      AddHandler importer.ImportingCompleted, AddressOf HandleVideoImportComplete
      importer.BeginImportingVideos()

    Catch ex As Exception
      ' Exceptions here are only logged. The user sees no dialog for them.
      Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurs while adding file(s) to the video chapter.", "{003BB73B-9842-4171-9CAA-0D86DAC9CFAA}")
    End Try
  End Sub

  ''' <summary>
  ''' Working-folder counterpart of AddFilesToVideoChapters. It takes an already loaded CLK instead
  ''' of loading a package by ID, and it has no resolution step between validation and import.
  ''' </summary>
  Private Sub AddVideoChaptersToCLK(ByVal clk As CLK, ByVal fileList As List(Of String))

    Dim addAttachment As Boolean = False
    Try
      If clk Is Nothing Then
        MessageBox.Show(Me, "Unable to load the working folder video details. Please ensure ElvaRia data path is accessible and then try again.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return
      End If
      Dim verifiedFileList As New List(Of ExternalVideoFile)

      ' Same decision table as ValidateVideoChapter, but the existing chapter types come from the
      ' CLK's own chapter paths.
      Dim status As VideoStatusCode = ValidateVideoChapterCLK(fileList, clk, verifiedFileList)

      If status < 0 Then
        Dim message As String = Nothing
        Select Case status
          Case VideoStatusCode.Exception
            message = String.Format("Exception is encountered!{0}{0}Please check the log file for more details.", Environment.NewLine)
          Case VideoStatusCode.MixedFileTypeForImportingFiles
            message = String.Format("The video files you are going to add contain mixed video types.{0}{0}Please choose the files that have the same video type and try again.", Environment.NewLine)
          Case VideoStatusCode.MixedFileTypeForExistingChapters
            message = String.Format("The existing video chapters contain mixed video types.{0}{0}Please replace the video chapters that are in different video type and try again.", Environment.NewLine)
          Case VideoStatusCode.NotMatchedWithExistingNonMP4Chapters
            message = String.Format("The video files you are going to add do not match the existing video chapters in terms of video type.{0}{0}Please choose the files that have the same video type as the existing video chapters and try again.", Environment.NewLine)
          Case VideoStatusCode.InvalidMP4Files
            message = String.Format("The MP4 files you are going to add are not compatible with ElvaRia.{0}{0}Please ensure the selected MP4 files can be played in DVR and try again.", Environment.NewLine)
          Case VideoStatusCode.InvalidNonMP4Files
            message = String.Format("The video files you are going to add are not compatible with ElvaRia.{0}{0}Please ensure the selected video files can be played in DVR and try again.", Environment.NewLine)
          Case Else
            message = String.Format("Unknown error!{0}{0}Please restart the ElvaRia Publisher and try again.", Environment.NewLine)
        End Select
        MessageBox.Show(Me, message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return
      End If


      ' Same status-to-attachment mapping as the library path, so the two importers get the same
      ' flag for the same situation.
      Select Case status
        Case VideoStatusCode.MatchedWithExistingNonMP4Chapters,
             VideoStatusCode.MatchedWithExistingMP4Chapters,
             VideoStatusCode.NewMP4ImportingFiles
          addAttachment = False
        Case VideoStatusCode.NotMatchedWithExistingMP4Chapters,
             VideoStatusCode.NewNonMP4ImportingFiles,
             VideoStatusCode.NewMixedTypeImportingFiles,
             VideoStatusCode.MixedTypeImportingFilesWithExistingMP4Chapters,
             VideoStatusCode.NewNonH264ImportingMP4Files,
             VideoStatusCode.NonH264AddingToExistingMP4Chapters
          addAttachment = True
      End Select

      ' No data source is passed here, unlike the library importer. The CLK object and the two
      ' file lists are all it gets.
      Dim importer As New VideoImporterToCLK(clk, addAttachment, fileList, verifiedFileList)

      AddHandler importer.ImportingCompletedCLK, AddressOf HandleVideoImportCompleteCLK
      importer.BeginImportingVideos()

    Catch ex As Exception
      Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurs while adding file(s) to the working folder's video chapter.", "{D28A0249-3BC7-41F3-89C5-4BD0D6D0E55F}")
    End Try
  End Sub

  ''' <summary>
  ''' Decides how the new files relate to the package's chapters. The first step reduces the file
  ''' list to one extension plus a mixed flag. Without existing chapters, the result depends only on
  ''' the new files. With existing chapters, their shared extension is compared to the new one. MP4
  ''' cases are further split by VerifyVideoFiles and by H.264 encoding.
  ''' </summary>
  Private Function ValidateVideoChapter(ByVal fileList As List(Of String), ByVal clkPkg As ClkPackage, ByRef verifiedFileList As List(Of ExternalVideoFile)) As VideoStatusCode
    ' The result starts as Exception, so any early exit that never sets it reports a failure.
    Dim importResult As VideoStatusCode = VideoStatusCode.Exception
    Dim fileStatus As VideoStatusCode = VideoStatusCode.NoError

    Dim resultExtension As String = Nothing

    Try
      ''1.Validate the file list first
      '1.1 Validate all of the importing files are consist of single file type, i.e., either are the video files or audio-only files
      Select Case ValidateMixtureFileType(fileList, resultExtension)
        Case 0
          'Checking passed, continue checking
        Case -1
          importResult = VideoStatusCode.Exception
          Return importResult
        Case 1
          fileStatus = VideoStatusCode.MixedFileTypeForImportingFiles
      End Select

      ' Nothing and an empty collection are handled the same way. The Or evaluates both sides, but
      ' the second side guards its own null check.
      If (clkPkg.Chapters Is Nothing) Or (clkPkg.Chapters IsNot Nothing AndAlso clkPkg.Chapters.Count = 0) Then
        If fileStatus = VideoStatusCode.MixedFileTypeForImportingFiles Then
          importResult = VideoStatusCode.NewMixedTypeImportingFiles
        Else 'Making sure the importing files have the same extension
          ' resultExtension is the first file's extension, compared without regard to case. With
          ' an empty file list it is Nothing, which never equals ".mp4", so an empty list lands in
          ' the non-MP4 branch.
          If String.Compare(resultExtension, ".mp4", True) <> 0 Then 'non-mp4 file validation
            importResult = VideoStatusCode.NewNonMP4ImportingFiles
          Else ''Mp4 file validation
            If Not VideoImporter.VerifyVideoFiles(fileList, verifiedFileList) Then
              importResult = VideoStatusCode.InvalidMP4Files
            Else
              ' A single file without H.264 encoding is enough to move the whole batch to the
              ' non-H.264 status.
              If verifiedFileList.Any(Function(ef) Not ef.H264Encoded) Then
                importResult = VideoStatusCode.NewNonH264ImportingMP4Files
              Else
                importResult = VideoStatusCode.NewMP4ImportingFiles
              End If
            End If
          End If
        End If
      Else
        Dim resultChapterExtension As String = Nothing
        Dim videoChapterIds As List(Of Integer) = Nothing
        ' Chapter IDs are taken in chapter-number order, so the first chapter by number sets the
        ' reference extension for the mixture check.
        videoChapterIds = (From chapter As ClkPackage.Chapter In clkPkg.Chapters
                          Order By chapter.Number
                          Select chapter.ID).ToList

        '2.Validation with the existing video chapters
        '2.1 Validate all the existing video chapters consist of the same file type
        Select Case ValidateMixtureChapterFileType(clkPkg, videoChapterIds, resultChapterExtension)
          Case 0
            'Checking passed, continue checking
          Case 2
            importResult = VideoStatusCode.MixedFileTypeForExistingChapters
            Return importResult
          Case Else
            importResult = VideoStatusCode.Exception
            Return importResult
        End Select

        '2.2 Ensure the resource extension is the same with video extension
        If String.Compare(resultChapterExtension, ".mp4", True) <> 0 Then 'non-mp4 file validation
          ' When existing chapters are not MP4, mixed new files are rejected outright with their
          ' own status.
          If fileStatus = VideoStatusCode.MixedFileTypeForImportingFiles Then
            importResult = VideoStatusCode.MixedFileTypeForImportingFiles
            Return importResult
          Else
            ' The match ignores case, so ".WMV" new files fit ".wmv" chapters. Any other extension
            ' gives NotMatchedWithExistingNonMP4Chapters.
            If String.Compare(resultChapterExtension, resultExtension, True) <> 0 Then
              importResult = VideoStatusCode.NotMatchedWithExistingNonMP4Chapters
            Else
              If Not VideoImporter.VerifyVideoFiles(fileList, verifiedFileList) Then
                importResult = VideoStatusCode.InvalidNonMP4Files
              Else
                importResult = VideoStatusCode.MatchedWithExistingNonMP4Chapters
              End If
            End If
          End If
        Else
          ' With MP4 chapters, mixed new files are not rejected here. They get a status that
          ' callers map to an import with attachments.
          If fileStatus = VideoStatusCode.MixedFileTypeForImportingFiles Then
            importResult = VideoStatusCode.MixedTypeImportingFilesWithExistingMP4Chapters
          Else
            ' For example, ".wmv" files against ".mp4" chapters end here, and callers map that
            ' status to an import with attachments.
            If String.Compare(resultChapterExtension, resultExtension, True) <> 0 Then
              importResult = VideoStatusCode.NotMatchedWithExistingMP4Chapters
            Else
              If Not VideoImporter.VerifyVideoFiles(fileList, verifiedFileList) Then
                importResult = VideoStatusCode.InvalidMP4Files
              Else
                ' The same H.264 rule as for new MP4 files, but with the status for adding to
                ' existing MP4 chapters.
                If verifiedFileList.Any(Function(ef) Not ef.H264Encoded) Then
                  importResult = VideoStatusCode.NonH264AddingToExistingMP4Chapters
                Else
                  importResult = VideoStatusCode.MatchedWithExistingMP4Chapters
                End If
              End If
            End If
          End If
        End If
      End If
    Catch ex As Exception
      ' An exception anywhere becomes the Exception status, including one thrown after
      ' verifiedFileList has been partly filled.
      importResult = VideoStatusCode.Exception
      Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurs while validating the video files.", "{BB6D16F6-935D-41A7-9119-DD3498752972}")
    End Try

    Return importResult
  End Function

  ''' <summary>
  ''' Same decision tree as ValidateVideoChapter, with a working-folder CLK as the chapter source.
  ''' Chapters are read in collection order rather than sorted by number.
  ''' </summary>
  Private Function ValidateVideoChapterCLK(ByVal fileList As List(Of String), ByVal workingFolderClk As CLK, ByRef verifiedFileList As List(Of ExternalVideoFile)) As VideoStatusCode
    Dim importResult As VideoStatusCode = VideoStatusCode.Exception
    Dim fileStatus As VideoStatusCode = VideoStatusCode.NoError

    Dim resultExtension As String = Nothing

    Try
      ''1.Validate the file list first
      '1.1 Validate all of the importing files are consist of single file type, i.e., either are the video files or audio-only files
      Select Case ValidateMixtureFileType(fileList, resultExtension)
        Case 0
          'Checking passed, continue checking
        Case -1
          importResult = VideoStatusCode.Exception
          Return importResult
        Case 1
          fileStatus = VideoStatusCode.MixedFileTypeForImportingFiles
      End Select


      ' An empty or missing chapter collection sends the batch to the new-file statuses, as in the
      ' library version.
      If (workingFolderClk.Chapters Is Nothing) Or (workingFolderClk.Chapters IsNot Nothing AndAlso workingFolderClk.Chapters.Count = 0) Then
        If fileStatus = VideoStatusCode.MixedFileTypeForImportingFiles Then
          importResult = VideoStatusCode.NewMixedTypeImportingFiles
        Else 'Making sure the importing files have the same extension
          If String.Compare(resultExtension, ".mp4", True) <> 0 Then 'non-mp4 file validation
            importResult = VideoStatusCode.NewNonMP4ImportingFiles
          Else ''Mp4 file validation
            If Not VideoImporter.VerifyVideoFiles(fileList, verifiedFileList) Then
              importResult = VideoStatusCode.InvalidMP4Files
            Else
              If verifiedFileList.Any(Function(ef) Not ef.H264Encoded) Then
                importResult = VideoStatusCode.NewNonH264ImportingMP4Files
              Else
                importResult = VideoStatusCode.NewMP4ImportingFiles
              End If
            End If
          End If
        End If
      Else
        Dim resultChapterExtension As String = Nothing

        '2.Validation with the existing video chapters
        '2.1 Validate all the existing video chapters consist of the same file type
        Select Case ValidateMixtureChapterFileTypeCLK(workingFolderClk, resultChapterExtension)
          Case 0
            'Checking passed, continue checking
          Case 2
            importResult = VideoStatusCode.MixedFileTypeForExistingChapters
            Return importResult
          Case Else
            importResult = VideoStatusCode.Exception
            Return importResult
        End Select

        '2.2 Ensure the resource extension is the same with video extension
        If String.Compare(resultChapterExtension, ".mp4", True) <> 0 Then 'non-mp4 file validation
          If fileStatus = VideoStatusCode.MixedFileTypeForImportingFiles Then
            importResult = VideoStatusCode.MixedFileTypeForImportingFiles
            Return importResult
          Else
            If String.Compare(resultChapterExtension, resultExtension, True) <> 0 Then
              importResult = VideoStatusCode.NotMatchedWithExistingNonMP4Chapters
            Else
              If Not VideoImporter.VerifyVideoFiles(fileList, verifiedFileList) Then
                importResult = VideoStatusCode.InvalidNonMP4Files
              Else
                importResult = VideoStatusCode.MatchedWithExistingNonMP4Chapters
              End If
            End If
          End If
        Else
          If fileStatus = VideoStatusCode.MixedFileTypeForImportingFiles Then
            importResult = VideoStatusCode.MixedTypeImportingFilesWithExistingMP4Chapters
          Else
            If String.Compare(resultChapterExtension, resultExtension, True) <> 0 Then
              importResult = VideoStatusCode.NotMatchedWithExistingMP4Chapters
            Else
              If Not VideoImporter.VerifyVideoFiles(fileList, verifiedFileList) Then
                importResult = VideoStatusCode.InvalidMP4Files
              Else
                If verifiedFileList.Any(Function(ef) Not ef.H264Encoded) Then
                  importResult = VideoStatusCode.NonH264AddingToExistingMP4Chapters
                Else
                  importResult = VideoStatusCode.MatchedWithExistingMP4Chapters
                End If
              End If
            End If
          End If
        End If
      End If
    Catch ex As Exception
      ' The log message tells this failure apart from the library-record version.
      importResult = VideoStatusCode.Exception
      Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurs while validating the workng folder video files.", "{1549673B-166D-4ED0-88B6-442F07FFBD05}")
    End Try

    Return importResult
  End Function

  'Validates if the import files all have the same file type.
  'Returns 0 if success, 1 if Mixed file type detected, and -1 if unexpected error occurs
  Private Function ValidateMixtureFileType(ByVal fileList As List(Of String), ByRef fileExtension As String) As Integer
    ' The first path's extension is the reference, and the loop stops at the first path whose
    ' extension differs, ignoring case. For example, "a.MP4", "b.mp4", "c.wmv" sets ".MP4", passes
    ' "b.mp4" and stops at "c.wmv" with result 1, while fileExtension is still ".MP4".
    Dim result As Integer = 0
    Dim declaredExt As String = Nothing

    Try
      ' ".unknown" stays only if an exception is thrown before the assignment after the loop. An
      ' empty list gives Nothing, and a path without an extension gives an empty string.
      fileExtension = ".unknown"
      For Each filePath As String In fileList
        Dim ext As String = Path.GetExtension(filePath)
        If declaredExt Is Nothing Then
          declaredExt = ext
        End If
        If String.Compare(ext, declaredExt, True) <> 0 Then
          result = 1
          Exit For
        End If
      Next

      ' Even when result is 1, the extension reported is the first file's, which the callers use
      ' for the MP4 decision.
      fileExtension = declaredExt

    Catch ex As Exception
      result = -1
      Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{91678DB0-88E1-457D-82E8-8A7FCA68F676}")
    End Try

    Return result
  End Function

  'Validates if the existing chapters all have the same file type
  'Returns 0 if success, 1 if PackageData is missing, 2 if Mixed file type detected, and -1 if unexpected error occurs
  Private Function ValidateMixtureChapterFileType(ByVal clkPkg As ClkPackage, ByVal videoChapterIds As List(Of Integer), ByRef chapterExtension As String) As Integer
    ' Same first-wins, stop-at-first-mismatch comparison as ValidateMixtureFileType. The IDs are
    ' visited in the order given, which the caller sorts by chapter number.
    Dim result As Integer = 0
    Dim declaredExt As String = Nothing

    Try
      chapterExtension = ".unknown"

      ' check the video extension for every single video
      If clkPkg IsNot Nothing Then
        For Each attachedFileId As Integer In videoChapterIds
          Dim ext As String = GetChapterVideoExtension(clkPkg, attachedFileId)
          If declaredExt Is Nothing Then
            declaredExt = ext
          End If
          If String.Compare(ext, declaredExt, True) <> 0 Then
            result = 2
            Exit For
          End If
        Next
        chapterExtension = declaredExt
      Else
        ' A missing package gives 1 and leaves chapterExtension as ".unknown".
        result = 1
      End If
    Catch ex As Exception
      result = -1
      Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while validating the video chapter's file type.", "{22E8AA1F-FBA2-4966-986A-366DF4224277}")
    End Try

    Return result
  End Function

  'Validates if the existing chapters all have the same file type for working folder's video
  'Returns 0 if success, 1 if Clk is missing, 2 if Mixed file type detected, and -1 if unexpected error occurs
  Private Function ValidateMixtureChapterFileTypeCLK(ByVal workingFolderClk As CLK, ByRef chapterExtension As String) As Integer
    ' Same check as ValidateMixtureChapterFileType, but each extension is read from the chapter
    ' path joined to the CLK's BaseUrl instead of being looked up by ID.
    Dim result As Integer = 0
    Dim declaredExt As String = Nothing

    Try

      chapterExtension = ".unknown"
      ' check the video extension for every single video
      If workingFolderClk IsNot Nothing Then
        For Each chapter As CLKChapter In workingFolderClk.Chapters
          ' Only the extension of the combined path matters here. Path.GetExtension takes it from
          ' the final segment, so BaseUrl does not affect it.
          Dim ext As String = Path.GetExtension(Path.Combine(workingFolderClk.BaseUrl, chapter.Path))
          If declaredExt Is Nothing Then
            declaredExt = ext
          End If
          If String.Compare(ext, declaredExt, True) <> 0 Then
            result = 2
            Exit For
          End If
        Next
        chapterExtension = declaredExt
      Else
        result = 1
      End If
    Catch ex As Exception
      result = -1
      Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while validating the chapter's file type for working folder video.", "{708FDCB9-D68D-40C6-8AAB-F47388D5B048}")
    End Try

    Return result
  End Function

  ''' <summary>
  ''' Completion handler for the library import. It refreshes the duration and chapter list only
  ''' when the tree still has a video node selected whose Integer tag equals the finished video's
  ''' ID, so an import that finishes after the user has moved on leaves the other item's view alone.
  ''' </summary>
  Private Sub HandleVideoImportComplete(ByVal videoId As Integer, ByVal videoDuration As String)
    Dim resultPkg As ClkPackage = Nothing
    Try
      If libraryTreeView.SelectedNode IsNot Nothing AndAlso _
          TypeOf libraryTreeView.SelectedNode.Tag Is Integer AndAlso _
          libraryTreeView.SelectedNode.ImageIndex = 0 AndAlso _
          CInt(libraryTreeView.SelectedNode.Tag) = videoId Then

        Me.durationTextBox.Text = videoDuration

        ' The package is reloaded from the data source, so the list shows the chapters as stored
        ' after the import rather than any in-memory state.
        resultPkg = LoadClkPackageData(videoId)
        If resultPkg IsNot Nothing AndAlso resultPkg.Chapters IsNot Nothing Then
          ' The list is cleared only after a successful reload with chapters. If the reload
          ' returns Nothing, the old list stays.
          chaptersListView.Items.Clear()

          For Each chapter As ClkPackage.Chapter In resultPkg.Chapters
            ' A failing chapter is logged and skipped, so one bad entry does not stop the others
            ' from being listed.
            Try
              Dim listItem As New ListViewItem
              listItem.Text = chapter.Title
              listItem.ImageIndex = 1       'chapter items
              ' Library chapters keep their Integer ID in Tag, while the working-folder handler
              ' stores the CLKChapter object. Code that reads these tags must expect either type.
              listItem.Tag = chapter.ID     'media ID
              listItem.SubItems.Add(TimeNotation(chapter.Time))
              chaptersListView.Items.Add(listItem)
            Catch ex As Exception
              Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while updating chapter list UI.", "{4988925C-857E-4FE0-A9D2-D667ED93E775}")
            Finally
              ' DoEvents runs after every item, even one that failed, so the window keeps
              ' processing messages while a long list is built.
              Application.DoEvents()
            End Try
          Next

          ' The add-chapter hint is shown only when no item made it into the list.
          Me.lblAddChapter.Visible = (chaptersListView.Items.Count = 0)

          Me.Refresh()
        End If
      End If
    Catch ex As Exception
      Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{F62C1220-14F0-4794-AA05-2F25F9222E30}")
    End Try
  End Sub

  ''' <summary>
  ''' Completion handler for the working-folder import. It works like HandleVideoImportComplete but
  ''' uses the CLK passed in by the event rather than reloading it.
  ''' </summary>
  Private Sub HandleVideoImportCompleteCLK(ByVal resultClk As CLK)
    Try
      If resultClk Is Nothing Then
        ' A Nothing CLK is logged and the UI is left unchanged.
        Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Unable to update the UI for working folder video due to the null value", "{9021690B-4866-4085-B6FB-2B26F8E47AAB}")
        Return
      End If

      ' The selected node must hold a CLK whose BaseUrl matches the finished one, ignoring case.
      ' That is how the same working folder is recognised here, in place of an ID.
      If libraryTreeView.SelectedNode IsNot Nothing AndAlso _
          TypeOf libraryTreeView.SelectedNode.Tag Is CLK AndAlso _
          libraryTreeView.SelectedNode.ImageIndex = 0 AndAlso _
          String.Compare(CType(libraryTreeView.SelectedNode.Tag, CLK).BaseUrl, resultClk.BaseUrl, True) = 0 Then

        Me.durationTextBox.Text = resultClk.Duration

        If resultClk.Chapters IsNot Nothing Then
          chaptersListView.Items.Clear()

          For Each chapter As CLKChapter In resultClk.Chapters
            Try
              Dim listItem As New ListViewItem
              listItem.Text = chapter.Title
              listItem.ImageIndex = 1       'chapter items
              listItem.Tag = chapter
              ' Each row shows the chapter's Duration, not a start time as in the library list.
              listItem.SubItems.Add(TimeNotation(chapter.Duration))
              chaptersListView.Items.Add(listItem)
            Catch ex As Exception
              Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while updating chapter list UI.", "{AE255109-81EC-4294-8FDA-FF0F1C6DF5E3}")
            Finally
              Application.DoEvents()
            End Try
          Next

          Me.lblAddChapter.Visible = (chaptersListView.Items.Count = 0)

          Me.Refresh()
        End If
      End If
    Catch ex As Exception
      Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{91AC57D5-E543-4FCE-8414-FE59AB42AA2F}")
    End Try
  End Sub


  ''' <summary>
  ''' Parses "h:m:s" into total seconds. For example, "01:02:03" gives 1*3600 + 2*60 + 3 = 3723.
  ''' </summary>
  Private Function ConvertTimeNotationToSecond(ByVal timeNotation As String) As Integer
    Dim seconds As Integer = 0

    Try
      ' Nothing or an empty string returns 0 without parsing.
      If Not String.IsNullOrEmpty(timeNotation) Then
        Dim resultStrings() As String = timeNotation.Split(":"c)
        ' With fewer than three parts, or a part that is not a number, an exception is thrown and
        ' logged before the assignment completes, so 0 is returned. Any parts after the third are
        ' ignored.
        seconds = Convert.ToInt32(resultStrings(0)) * 3600 + Convert.ToInt32(resultStrings(1)) * 60 + Convert.ToInt32(resultStrings(2))
      End If
    Catch ex As Exception
      Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{C1858A9D-EDDF-4E21-AC9C-0D06ABA4A71E}")
    End Try

    Return seconds
  End Function


End Class

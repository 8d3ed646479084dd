' Partial form code that rebuilds a library record's video chapters around one new chapter made
' from an external video file, copies a package's resource files under new ids, and moves chapter
' subtitle files between a temporary folder and the library's Subtitles folder. Every stored file
' is named after the id the data source returns for its record: DataPath\Files\{id}{ext},
' DataPath\Resources\{id}{ext} or DataPath\Subtitles\{id}.srt. So each record has to be added
' before its file is copied. LoadSrtFiles copies the selected chapters' subtitles into a shared
' temp folder and queues one entry per non-null chapter. UpdateChapterSubtitle takes an array of
' temp subtitle paths indexed by chapter number minus one and registers them against the reloaded
' chapters. Most failures are shown in message boxes or written to the log rather than passed to
' the caller.
Option Strict Off

Imports ElvaRia
Imports ElvaRia.CvControls
Imports ElvaRia.CvControls.Interfaces
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Data
Imports System.Windows.Forms
Imports ElvaRia.Library.Configuration
Imports System.IO
Imports ElvaRia.DigitalVideoRecorder
Imports System.ServiceProcess
Imports System.Threading
Imports System.Drawing.Printing
Imports Microsoft.Win32
Imports ElvaRia.Library.AccessManager
Imports ElvaRia.Upload.Manager
Imports ElvaRia.Update
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.CvIO
Imports ElvaRia.Data.Local
Imports ElvaRia.Library.DownloadService.Ui.Logic
Imports ElvaRia.Options
Imports ElvaRia.Library.DownloadService
Imports ElvaRia.Components.ProfileManager
Imports FenviNor
Imports FenviNor.Log
Imports FenviNor.Log.Attributes
Imports ElvaRia.Components.Configuration
Imports System.Security.Principal
Imports ElvaRia.Library.Configuration.Interfaces
Imports FenviNor.Interfaces
Imports ElvaRia.Windows.Forms
Imports ElvaRia.Library.Components

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ILibraryTreeView, IServiceProvider


#Region "Resources / Resources Folder"

#End Region

#Region "Video Chapters"
    ''' <summary>
    ''' Adds one chapter record for the external video file and stores an encrypted copy of that
    ''' file. It then optionally re-adds the unselected old chapters with new numbers, reloads the
    ''' list view and opens the new chapter's title for editing. Copy failures are reported in
    ''' message boxes and do not stop the later steps. Any other failure is logged and the method
    ''' returns without rethrowing.
    ''' </summary>
    Private Sub AddVideoChapters(
            ByVal recordId As Integer,
            ByVal oldVideoClkPkg As ClkPackage,
            ByVal mergedVideo As ExternalVideoFile,
            ByVal selectedChaptersForMerging As List(Of ClkPackage.Chapter),
            ByVal ignoreReplace As Boolean)


        ' All records are written and read through this data source; the four helpers created next
        ' are disposed in the outer Finally.
        Dim datasource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)
        Dim cvCalculator As New CvCalculator
        Dim cvFileCopier As New CvFileCopier
        Dim cvCrypto As New CvCrypto
        Dim videoClkPkg As New ClkPackage

        ' These defaults matter only if the Try fails before they are reassigned; the title is the
        ' fixed name given to the new chapter, which the user is invited to rename at the end.
        Dim firstChapterNumber As Integer = 1
        Dim title As String = "Merged Chapter"
        Dim permission As Integer = 0
        Dim md5 As String = Nothing


        Dim newChapterId As Integer = 0
        Dim hasSrtFileCopied As Boolean = False
        Try
            'Retrieve Information from the existing video chapters
            firstChapterNumber = selectedChaptersForMerging.First.Number
            permission = selectedChaptersForMerging.First.Permission
            'MD5 checking 
            md5 = cvCalculator.MD5CalcFile(mergedVideo.FullFilePath)

            'Add the merged single video chapter to data source and return the Id
            newChapterId = datasource.AddVideoChapter(recordId,
                                                      firstChapterNumber,
                                                      mergedVideo.VideoDuration,
                                                      title,
                                                      mergedVideo.FileExtension,
                                                      mergedVideo.FileSize,
                                                      permission,
                                                      md5,
                                                      0,
                                                      0)
            ' Declared outside the inner Try so the IOException handlers can put the destination
            ' path in their message; it stays Nothing if the Format call itself fails.
            Dim mergedFilePath As String = Nothing
            Try
                ' The stored file is named by the new record id, e.g. id 57 with extension ".mp4"
                ' gives DataPath & "Files\57.mp4"; DataPath is concatenated directly, so it has to
                ' end with a separator.
                mergedFilePath = String.Format("{0}Files\{1}{2}", DataPath, newChapterId, mergedVideo.FileExtension)

                ' The record already exists in the data source at this point, so a failed copy is
                ' only reported and that record stays in place.
                cvFileCopier.CopyFile(mergedVideo.FullFilePath, mergedFilePath, True)

                ' Encryption is applied only to the copy at the destination path; a missing copy
                ' is turned into an IOException so the I/O handler below reports it.
                If File.Exists(mergedFilePath) Then
                    cvCrypto.EncryptFile(mergedFilePath)
                Else
                    Throw New IOException(String.Format("Cannot find video file to encrypt: {0}!", mergedFilePath))
                End If

            Catch ex As UnauthorizedAccessException
                ' Each handler here only shows a message box; the method then goes on to handle
                ' the old chapters and reload the list.
                MsgBox("The current user account does not have permission to write to ElvaRia video folder:" _
                       & vbCrLf & vbCrLf _
                       & DataPath & "Files\" & vbCrLf & vbCrLf _
                       & "Please ensure that the current user can read and write to this folder and then try again.", _
                       MsgBoxStyle.Exclamation, Me.Text)

            Catch ex As System.IO.DirectoryNotFoundException
                ' DirectoryNotFoundException and FileNotFoundException derive from IOException, so
                ' their handlers must stay above the IOException handler to be reached.
                MsgBox("ElvaRia binary data directory could not be located at the following path:" _
                       & vbCrLf & vbCrLf _
                       & DataPath & "Files\" & vbCrLf & vbCrLf _
                       & "Please ensure that this folder can be accessed and then try again.", _
                       MsgBoxStyle.Exclamation, Me.Text)

            Catch ex As FileNotFoundException
                MsgBox("An error has occurred whilst trying to locate the following video file:" _
                       & vbCrLf & vbCrLf _
                       & ex.FileName, _
                       MsgBoxStyle.Exclamation, Me.Text)

            Catch ex As IOException
                ' The helper builds a description from the source path, the destination path and
                ' the exception; the general handler below shows the same -1511 code.
                MsgBox("An I/O error has occurred whilst transferring the compressed video to ElvaRia file system. Error: -1511" & vbCr & vbCr & "Please try again." & vbCr & vbCrLf &
                    CvUiUtil.GetIOExcpetionDesription(mergedVideo.FullFilePath, mergedFilePath, ex, "video") & vbCr & vbCrLf &
                    "For more information please visit " & ElvaRia.Resources.HelpSupport, MsgBoxStyle.Critical, Me.Text)
            Catch ex As Exception
                MsgBox("An error has occurred whilst copying the video chapter to your file system. Error: -1511" & vbCr & vbCrLf &
                    CvUiUtil.GetIOExcpetionDesription(mergedVideo.FullFilePath, mergedFilePath, ex, "video") & vbCr & vbCrLf &
                    "Please restart ElvaRia Publisher and try again." & vbCr & vbCr & vbCrLf &
                    "For more information please visit " & ElvaRia.Resources.HelpSupport & "", MsgBoxStyle.Critical, Me.Text)
            Finally
                ' Runs whether or not the copy failed, pumping pending window messages so the form
                ' keeps responding between the copy and the next steps.
                Application.DoEvents()
            End Try


            'Handle the original video chapters
            If ignoreReplace Then

                ' When ignoreReplace is True, the old package's unselected chapters are added
                ' again for the same record; otherwise none are re-added and only the order is
                ' checked in the ElseIf branch. A Nothing package or chapter list skips re-adding
                ' entirely.
                If oldVideoClkPkg IsNot Nothing AndAlso _
                    oldVideoClkPkg.Chapters IsNot Nothing Then

                    ' Chapters are matched with Contains, which uses the chapter type's equality,
                    ' so the selected list must hold chapters that compare equal to those in the
                    ' old package. The query is deferred and runs when the loop enumerates it.
                    Dim chapters = From c In oldVideoClkPkg.Chapters
                                   Where Not selectedChaptersForMerging.Contains(c)
                                   Select c

                    ' The query result is not Nothing even when no chapter remains; in that case
                    ' the loop body never runs and the subtitle icon is hidden below.
                    If chapters IsNot Nothing Then
                        Dim count As Integer = 1
                        ' Path.Combine keeps the trailing separator, so file names can be combined
                        ' onto this folder below.
                        Dim subtitleOutputDir As String = Path.Combine(DataPath, "Subtitles\")
                        For Each theChapter In chapters
                            ' Chapters before the new one keep their number, and later ones move
                            ' down by the selected count minus one. Example: with chapters 3, 4
                            ' and 5 selected (first number 3, count 3), chapter 2 stays 2 and
                            ' chapter 6 becomes 6 - 3 + 1 = 4, right after the new chapter at 3.
                            Try
                                'Write this chapter.
                                If theChapter.Number < firstChapterNumber Then
                                    count = theChapter.Number
                                Else
                                    count = theChapter.Number - selectedChaptersForMerging.Count + 1
                                End If

                                ' The chapter keeps its own duration, title, extension, size,
                                ' permission, checksum, subtitle flag and file status; only its
                                ' number changes. The returned id is held as Object and formatted
                                ' into the file names below.
                                Dim chapterId As Object = datasource.AddVideoChapter(
                                    recordId,
                                    count,
                                    theChapter.Time,
                                    theChapter.Title,
                                    theChapter.Extension,
                                    theChapter.Size,
                                    theChapter.Permission,
                                    theChapter.Checksum,
                                    Convert.ToInt32(theChapter.SubtitleAvailable),
                                    theChapter.FileStatus)

                                ' The video file is copied only when bit value 16 of the file
                                ' status is clear (a status of 0 has it clear too); with the bit
                                ' set, the record is added without copying a file.
                                If theChapter.FileStatus = 0 OrElse
                                    (theChapter.FileStatus And 16) = 0 Then

                                    ' mergedFilePath is reused so the handlers below show this
                                    ' chapter's destination. Example: new id 58 and extension
                                    ' ".mp4" give DataPath & "Files\58.mp4".
                                    mergedFilePath = _
                                        String.Format( _
                                            "{0}Files\{1}{2}", _
                                            DataPath, _
                                            chapterId, _
                                            theChapter.Extension)
                                    cvFileCopier.CopyFile(theChapter.Path, mergedFilePath, True)
                                End If

                                ' The subtitle is stored as Subtitles\{id}.srt under the new
                                ' chapter id; hasSrtFileCopied notes that at least one subtitle
                                ' was copied in this loop.
                                If theChapter.SubtitleAvailable Then
                                    Dim subtitleFileName As String = String.Format("{0}.srt", chapterId.ToString())
                                    Dim subtitleTargetFile As String = Path.Combine(subtitleOutputDir, subtitleFileName)
                                    cvFileCopier.CopyFile(theChapter.SubtitleFile.Path, subtitleTargetFile, True)
                                    hasSrtFileCopied = True
                                End If

                            Catch ex As UnauthorizedAccessException
                                ' Every handler in this loop ends with Exit For, so after the
                                ' first failure the remaining chapters are neither added nor
                                ' copied, while those already added stay.
                                MsgBox("The current user account does not have permission to write to ElvaRia video folder:" _
                                       & vbCrLf & vbCrLf _
                                       & DataPath & "Files\" & vbCrLf & vbCrLf _
                                       & "Please ensure that the current user can read and write to this folder and then try again.", _
                                       MsgBoxStyle.Exclamation, Me.Text)
                                Exit For

                            Catch ex As System.IO.DirectoryNotFoundException
                                MsgBox("ElvaRia binary data directory could not be located at the following path:" _
                                       & vbCrLf & vbCrLf _
                                       & DataPath & "Files\" & vbCrLf & vbCrLf _
                                       & "Please ensure that this folder can be accessed and then try again.", _
                                       MsgBoxStyle.Exclamation, Me.Text)
                                Exit For

                            Catch ex As FileNotFoundException
                                MsgBox("An error has occurred whilst trying to locate the following video file:" _
                                       & vbCrLf & vbCrLf _
                                       & ex.FileName, _
                                       MsgBoxStyle.Exclamation, Me.Text)
                                Exit For

                            Catch ex As IOException
                                MsgBox("An I/O error has occurred whilst transferring the compressed video to ElvaRia file system. Error: -1511" & vbCr & vbCrLf &
                                    CvUiUtil.GetIOExcpetionDesription(theChapter.Path, mergedFilePath, ex, "video") & vbCr & vbCrLf & "Please try again." & vbCr & vbCr &
                                    "For more information please visit " & ElvaRia.Resources.HelpSupport, MsgBoxStyle.Critical, Me.Text)
                                Exit For
                            Catch ex As Exception
                                MsgBox("An error has occurred whilst copying the video chapter to your file system. Error: -1511" & vbCr & vbCrLf &
                                    CvUiUtil.GetIOExcpetionDesription(theChapter.Path, mergedFilePath, ex, "video") & vbCr & vbCrLf &
                                    "Please restart ElvaRia Publisher and try again." & vbCr & vbCr & vbCrLf &
                                    "For more information please visit " & ElvaRia.Resources.HelpSupport & "", MsgBoxStyle.Critical, Me.Text)
                                Exit For

                            Finally
                                ' Finally still runs when Exit For leaves the loop from a Catch
                                ' block.
                                Application.DoEvents()
                            End Try
                        Next

                        ' The icon reflects only subtitles copied for re-added chapters; the new
                        ' chapter never counts here because it was added with no subtitle.
                        subtitlePictureBox.Visible = hasSrtFileCopied

                    End If
                End If

            ElseIf datasource.DoesNeedToSortVideoChapterOrder(recordId) Then
                ' When the old chapters are not re-added, the data source decides whether the
                ' record's chapter order needs sorting and, if so, sorts it.
                datasource.SortVideoChapterOrder(recordId)
            End If

            'Reload Chapters in the ListView
            videoClkPkg.ReadLibraryRecord(recordId, datasource)
            ' ReadLibraryRecord fills the package from the data source, so the list shows what was
            ' actually stored, including the new numbers.
            If videoClkPkg IsNot Nothing AndAlso _
               videoClkPkg.Chapters IsNot Nothing Then
                ' The list is rebuilt from scratch, so no item from before this operation remains.
                chaptersListView.Items.Clear()
                For Each theChapter As ClkPackage.Chapter In videoClkPkg.Chapters
                    ' A failure on one item is logged and the loop continues with the next
                    ' chapter, so the list can lack that chapter.
                    Try
                        Dim item As New ListViewItem()
                        item.Text = theChapter.Title
                        item.ImageIndex = 1 'File type icon
                        ' The Tag holds the chapter id, which the search below compares with
                        ' newChapterId after CInt.
                        item.Tag = theChapter.ID
                        item.SubItems.Add(TimeNotation(theChapter.Time))
                        chaptersListView.Items.Add(item)
                    Catch ex As Exception
                        ' Ignores the exception and continue
                        LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while updating UI for chapter list.", "{9C3CBC27-6516-494F-BB37-6DF2CB125056}")
                    Finally
                        Application.DoEvents()
                    End Try
                Next


                ' The "add chapter" label is shown only when no chapter ended up in the list.
                lblAddChapter.Visible = chaptersListView.Items.Count = 0

                ' First raises an exception when no item carries the new id, for example when the
                ' item for it failed above. The outer Catch then logs it, and the edit and Refresh
                ' are skipped. CInt turns a Tag of Nothing into 0.
                Dim newAddedItem = (From item As ListViewItem In chaptersListView.Items.Cast(Of ListViewItem)()
                                    Where CInt(item.Tag) = newChapterId
                                    Select item).First
                If newAddedItem IsNot Nothing Then
                    'Enter the label edit state and allow the user to rename its title by default.
                    chaptersListView.LabelEdit = True
                    ' Clearing first leaves the new chapter as the only selected item.
                    chaptersListView.SelectedItems.Clear()
                    newAddedItem.Selected = True
                    newAddedItem.BeginEdit()
                End If

                Me.Refresh()

            End If

        Catch ex As Threading.ThreadAbortException
            ' Thread aborts are passed on instead of being logged as ordinary errors; Throw ex
            ' resets the stack trace to this line.
            Throw ex
        Catch ex As Exception
            ' Every other failure, including one from First above, is only logged; the caller gets
            ' no sign that the operation failed.
            LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while adding video chapters.", "{4FCE8A81-AA1E-457A-A08C-C1BD40D9B428}")

        Finally
            ' All four helpers are disposed on every path, including a failure before any record
            ' was added.
            If videoClkPkg IsNot Nothing Then
                videoClkPkg.Dispose()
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
    ''' Copies the old package's resources to the new package. For each resource whose file exists,
    ''' a record is added under the new package's ID, and a Resource with the new id and the old
    ''' file path is collected. Each collected file is then copied into the resources folder.
    ''' Returns them ordered by Number.
    ''' </summary>
    Private Function DuplicateVideoResourceFiles(ByVal newVideClkPkg As ClkPackage,
                                                 ByVal oldVideClkPkg As ClkPackage,
                                                 ByVal datasource As DirectLibraryDataSource) As List(Of ClkPackage.Resource)
        Dim resources As List(Of ClkPackage.Resource) = Nothing
        Dim orderedResources As List(Of ClkPackage.Resource) = Nothing
        Try
            ' No resources leaves orderedResources as Nothing, so callers get Nothing rather than
            ' an empty list. An oldVideClkPkg of Nothing raises an exception here that the outer
            ' Catch logs, with the same result.
            If oldVideClkPkg.Resources IsNot Nothing AndAlso oldVideClkPkg.Resources.Count > 0 Then

                resources = New System.Collections.Generic.List(Of ClkPackage.Resource)()

                For Each res As ClkPackage.Resource In oldVideClkPkg.Resources

                    ' Entries that are Nothing or have no path are skipped without logging.
                    If res Is Nothing OrElse String.IsNullOrEmpty(res.Path) Then
                        Continue For
                    End If

                    Try
                        If File.Exists(res.Path) Then

                            ' Number, title, extension, size, permission and checksum are taken
                            ' over unchanged; records are added in the old list's order before any
                            ' file is copied.
                            Dim newId As Integer = datasource.AddResource(newVideClkPkg.ID,
                                                                  res.Number,
                                                                  res.Title,
                                                                  res.Extension,
                                                                  res.Size,
                                                                  res.Permission,
                                                                  res.Checksum)
                            ' Only a positive id counts as success; an id of 0 or less is logged
                            ' and that resource is left out of the copy step and the result.
                            If newId > 0 Then

                                ' The new Resource keeps the old path as the copy source; size,
                                ' permission and checksum are not set on it.
                                Dim newRes As New ClkPackage.Resource()
                                newRes.ID = newId
                                newRes.Path = res.Path
                                newRes.Extension = res.Extension
                                newRes.Title = res.Title
                                newRes.Number = res.Number
                                resources.Add(newRes)
                            Else
                                LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("Failed to duplicate the video resource file of title ""{0}"".", res.Title), "{E61CB1C2-CAA5-4072-909C-DFF22123BB1E}")

                            End If

                        Else
                            LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("The source video resource file at {0} does not exist", res.Path), "{F9FC3F11-5F1E-49D7-A0FB-69DE633E2D5C}")

                        End If
                    Catch ex As Exception
                        LoggerManager(Of GeneralLogger).RecordMessage(ex, String.Format("An error occurred while validating the source video resource file at {0}", res.Path), "{9FEC8280-3815-4B78-89E7-B9E6BDED55F4}")
                    End Try

                Next

                ' Files are copied only in this second pass because each destination name uses the
                ' new id. Example: id 12 with extension ".pdf" becomes Resources\12.pdf.
                Dim resFolder As String = Path.Combine(DataPath, "Resources\")
                For Each res As ClkPackage.Resource In resources
                    Try
                        Dim destFileName As String = String.Format("{0}{1}", res.ID.ToString(), res.Extension)
                        Dim destFilePath As String = Path.Combine(resFolder, destFileName)
                        File.Copy(res.Path, destFilePath, True)
                        ' Clearing the attributes removes a read-only flag that File.Copy carries
                        ' over from the source. A failed copy is only logged, and that resource
                        ' stays in the returned list and in the data source.
                        File.SetAttributes(destFilePath, FileAttributes.Normal)
                    Catch ex As Exception
                        LoggerManager(Of GeneralLogger).RecordMessage(ex, String.Format("Unable to copy the resource file at {0}", res.Path), "{68F08282-28CA-428F-B0F9-F009D680A854}")

                    End Try
                Next

                ' OrderBy is stable, so resources with equal numbers keep their order from the old
                ' package.
                orderedResources = resources.OrderBy(Function(r) r.Number).ToList
            End If

        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{7497C3FB-C6B7-4AE4-A0F9-61825344B17E}")

        End Try

        Return orderedResources
    End Function

    ''' <summary>
    ''' load the subtitle file into a temporary folder and add the file path into the queue.
    ''' </summary>
    ''' <param name="selectedChapters"></param>
    ''' <param name="srtInfoList"></param>
    ''' <returns>Returns true if a srt file is copied into the temporary folder for srt merging. Otherwise, false.</returns>
    ''' <remarks></remarks>
    Private Function LoadSrtFiles(ByVal selectedChapters As List(Of ClkPackage.Chapter), ByRef srtInfoList As Queue(Of ElvaRia.Components.MediaEditor.Srt.ChapterSrtInfo)) As Boolean
        ' Each non-null chapter yields one ChapterSrtInfo, in selection order, carrying its
        ' duration. A chapter whose subtitle is missing or fails to copy is still enqueued, with
        ' SrtAvailable False.
        Dim hasSrtFileCopied As Boolean = False
        Dim cvFileCopier As CvFileCopier = Nothing
        Dim tempDir As String = Nothing
        Dim tempSrtFilePath As String = Nothing

        If selectedChapters IsNot Nothing Then
            cvFileCopier = New CvFileCopier()
            ' The temp folder lies under the common application data folder at
            ' ElvaRia\VideoEditor; it is created when missing and is not cleared here.
            tempDir = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "ElvaRia\VideoEditor")

            ' CreateDirectory also creates missing parent folders; an exception from it is not
            ' caught in this method and reaches the caller.
            If Not Directory.Exists(tempDir) Then
                Directory.CreateDirectory(tempDir)
            End If

            For Each chapter In selectedChapters
                If chapter IsNot Nothing Then
                    Dim srtInfo As New ElvaRia.Components.MediaEditor.Srt.ChapterSrtInfo()
                    srtInfo.ChapterDuration = chapter.Time
                    ' The starting value is the chapter's own flag, but the branches below
                    ' overwrite it depending on whether a path exists and the copy succeeds.
                    srtInfo.SrtAvailable = chapter.SubtitleAvailable

                    ' Or evaluates both sides; the IsNot Nothing guard on the right keeps that
                    ' from failing when SubtitleFile is Nothing.
                    If chapter.SubtitleFile Is Nothing Or (chapter.SubtitleFile IsNot Nothing AndAlso String.IsNullOrEmpty(chapter.SubtitleFile.Path)) Then
                        srtInfo.SrtAvailable = False
                        ' A Nothing queue is accepted; chapters are then still checked and copied,
                        ' but nothing is recorded.
                        If srtInfoList IsNot Nothing Then
                            srtInfoList.Enqueue(srtInfo)
                        End If
                    ElseIf cvFileCopier IsNot Nothing Then
                        ' The temp name is the source file's name, so two chapters whose subtitle
                        ' files share a name map to the same temp path, and the later copy
                        ' replaces the earlier one.
                        Dim targetSrtFileName As String = Path.GetFileName(chapter.SubtitleFile.Path)
                        tempSrtFilePath = Path.Combine(tempDir, targetSrtFileName)

                        Try
                            cvFileCopier.CopyFile(chapter.SubtitleFile.Path, tempSrtFilePath, True)
                            srtInfo.SrtAvailable = True
                            srtInfo.SrtFilePath = tempSrtFilePath
                            hasSrtFileCopied = True
                        Catch ex As Exception
                            ' The chapter is still enqueued after a failed copy, with SrtAvailable
                            ' False and no temp path set.
                            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{0D6A68D3-B739-4A3E-B172-87D15CCA7CB6}")
                            srtInfo.SrtAvailable = False

                        End Try

                        If srtInfoList IsNot Nothing Then
                            srtInfoList.Enqueue(srtInfo)
                        End If

                    End If

                End If
            Next

        End If

        ' The copier exists only when selectedChapters was not Nothing.
        If cvFileCopier IsNot Nothing Then
            cvFileCopier.Dispose()
        End If

        Return hasSrtFileCopied
    End Function

    ''' <summary>
    ''' Update the chapter's subtitle file when merging video chapters.
    ''' </summary>
    ''' <param name="recordId"></param>
    ''' <param name="subtitleTempFiles"></param>
    ''' <remarks></remarks>
    Private Sub UpdateChapterSubtitle(recordId As Integer, subtitleTempFiles As String(), Optional isMergeOperation As Boolean = False)
        ' Reloads the record's chapters. For each one with a usable temp subtitle, the chapter is
        ' marked as having a subtitle and the file is copied to Subtitles\{chapter id}.srt. The
        ' array is indexed by chapter number minus one, so chapter 3 uses subtitleTempFiles(2).
        Dim videoClkPkg As New ClkPackage
        Dim dataSource As DirectLibraryDataSource = Nothing

        Dim chapterId As Integer = 0

        Try
            dataSource = Me.GetService(Of DirectLibraryDataSource)
            If dataSource IsNot Nothing Then

                videoClkPkg.ReadLibraryRecord(recordId, dataSource)
                ' Exit Sub inside the Try still runs Finally, so the package is disposed.
                If videoClkPkg.Chapters Is Nothing Then Exit Sub

                ' A chapter number beyond the array's length, or a Nothing array, raises an
                ' exception that the outer Catch logs, ending the loop and leaving later chapters
                ' unchanged.
                For Each theChapter As ClkPackage.Chapter In videoClkPkg.Chapters
                    ' A Nothing chapter is logged and skipped, and the loop continues.
                    If theChapter Is Nothing Then
                        LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Could not load the video chapter information!", "{7E955529-E515-449A-834F-B3C14BF4B43E}")
                    ElseIf String.IsNullOrEmpty(subtitleTempFiles(theChapter.Number - 1)) Then
                        'Subtitle file is not available
                        If Not isMergeOperation Then
                            ' When isMergeOperation is True, chapters with an empty entry are
                            ' skipped without logging.
                            LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Subtitle file is not available!", "{B592F496-CF0E-47AA-8190-C78FD4656D7C}")
                        End If

                    ElseIf Not File.Exists(subtitleTempFiles(theChapter.Number - 1)) OrElse New FileInfo(subtitleTempFiles(theChapter.Number - 1)).Length <= 0 Then
                        'The file is missing or its content is empty.
                    Else

                        ' Reached only when the entry names an existing file of at least one byte;
                        ' missing or empty files are skipped silently. The data source is updated
                        ' before the copy, so a failed copy leaves the chapter flagged as having a
                        ' subtitle.
                        chapterId = theChapter.ID

                        'Update the database record
                        dataSource.UpdateVideoChapterSubtitle(chapterId, True)

                        'Copy the subtitle file 
                        Dim subtitleOutputDir As String = Path.Combine(DataPath, "Subtitles\")
                        Dim subtitleFileName As String = String.Format("{0}.srt", chapterId.ToString())
                        Dim subtitleTargetFile As String = Path.Combine(subtitleOutputDir, subtitleFileName)
                        ' Overwrite is allowed, so an existing subtitle stored under this chapter
                        ' id is replaced.
                        File.Copy(subtitleTempFiles(theChapter.Number - 1), subtitleTargetFile, True)

                    End If

                Next


            End If
        Catch ex As Exception
            ' Any failure ends the whole update, and chapters already handled keep their flag and
            ' file.
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{5813D3F0-8E91-4FA5-9282-37AB166FFC1B}")
        Finally
            If videoClkPkg IsNot Nothing Then
                videoClkPkg.Dispose()
            End If
        End Try

    End Sub

#End Region

End Class

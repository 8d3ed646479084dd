' Edits the chapter and resource lists of a course object, writes its document back to BaseUrl,
' and keeps the list views and the selected library tree node in step. New media files are copied
' into a folder named after the object's file and placed beside it, each renamed to its MD5
' checksum plus its original extension; chapter files are then encrypted in place, while resource
' files are only copied. The remove methods delete the files behind the selected list items and
' their entries, and the RemoveClkChapters and RemoveCLKResource subs save the result and store it
' back in the tree node's Tag. The rename and shift methods change the Chapters or Resources list,
' save, put the object back in the Tag, and rebuild the view through RefreshCLKChapters or
' RefreshCLKResources. Audio objects use the audio list views, labels and buttons, and every other
' type uses the video ones.
Imports System
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb

Imports System.Threading
Imports System.Xml
Imports System.Xml.Linq
Imports System.ComponentModel

Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Components.Configuration.Logic
Imports ElvaRia.Components.MediaEditor.Logic
Imports ElvaRia.Library.Components.Logic
Imports ElvaRia.Library.Components.Client
Imports ElvaRia.Library.DownloadService.Client.Subscriptions
Imports ElvaRia.Player.Ui.Windows


Imports FenviNor.CvCompress
Imports FenviNor.CvStorage
Imports System.Runtime.InteropServices.Marshal
Imports ElvaRia.CvControls
Imports ElvaRia.CvControls.Interfaces

''' <summary>
''' Description of LibraryMain.
''' </summary>
Partial Public Class LibraryMain
    Inherits Form
    Implements ILibraryTreeView
    Implements IServiceProvider

    ''' <summary>
    ''' Add Audio / Video Chapters to a CLK
    ''' </summary>
    ''' <param name="clk">Source CLK</param>
    ''' <param name="fileList">List of Selected Chapters' file path</param>
    ''' <returns>New CLK</returns>
    Private Function AddAudioVideoChaptersToCLK(ByVal clk As CLK, ByVal fileList As List(Of String)) As CLK

        ' targetClk is the same object as clk, so chapters are added to the caller's object in
        ' place. It is returned even when the loop stops early or an error is logged; it is
        ' Nothing only when clk was Nothing.
        Dim targetClk As CLK = Nothing
        Dim progressBar As VideoProgressBar = Nothing
        Dim cvCalculator As New FenviNor.CvCalculator
        Dim cvFileCopier As New FenviNor.CvFileCopier
        Dim cvEncryptor As New FenviNor.CvCrypto
        ' Numbering carries on from the rows already shown. With 3 chapters listed and 2 files
        ' chosen, the new titles are "Chapter 4" and "Chapter 5" (startingChapterIndex 4 plus iter
        ' 0 and 1).
        Dim startingChapterIndex As Integer = 1
        Dim clkFolderName As String = Nothing
        Dim clkParentPath As String = Nothing
        Dim isAudioCourse As Boolean = False

        Try

            targetClk = clk
            If targetClk Is Nothing Then
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Fail to add chapters to an unknown video/audio within working folder.", "{EE19A323-0F99-4CC2-803B-20579578623C}")
                Return targetClk
            End If
            ' Only the AUDIO type counts as audio; every other object type takes the video list
            ' view, the video duration routine and the video label.
            If targetClk.ObjectTypeValue = CLK.OBJECT_TYPE.AUDIO Then
                isAudioCourse = True
            Else
                isAudioCourse = False
            End If

            ' With a BaseUrl of ...\Lib\Intro plus an extension, clkFolderName is "Intro" and
            ' clkParentPath is ...\Lib. Chapter files therefore land in ...\Lib\Intro\, next to
            ' the object's own file.
            clkFolderName = System.IO.Path.GetFileNameWithoutExtension(targetClk.BaseUrl)
            clkParentPath = System.IO.Path.GetDirectoryName(targetClk.BaseUrl)
            If isAudioCourse Then
                startingChapterIndex = audioChaptersListView.Items.Count + 1
            Else
                startingChapterIndex = chaptersListView.Items.Count + 1
            End If

            ' The bar is sized to the number of files and kept on top while the loop below blocks
            ' the form.
            progressBar = New VideoProgressBar(fileList.Count, 0)
            progressBar.TopMost = True
            progressBar.Show()

            For iter As Integer = 0 To fileList.Count - 1

                Try

                    Dim filePath As String = fileList(iter)
                    Dim newChapterFile As New IO.FileInfo(filePath)
                    Dim clkChapter As New CLKChapter
                    Dim encryptedFileChecksum As String = Nothing
                    Dim encryptedFileName As String = Nothing
                    Dim newChapterFinalPath As String = Nothing

                    ' The checksum is taken from the source file before copying and becomes the
                    ' stored file name. For example, a checksum string followed by ".mp4" for an
                    ' MP4 source. Two files with identical content map to the same name, and the
                    ' copy below overwrites.
                    encryptedFileChecksum = cvCalculator.MD5CalcFile(newChapterFile.FullName)
                    encryptedFileName = String.Format("{0}{1}", encryptedFileChecksum, newChapterFile.Extension)

                    'Add Chapter info
                    clkChapter.Title = String.Format("Chapter {0}", startingChapterIndex + iter)
                    If isAudioCourse Then
                        clkChapter.Duration = CalculateAudioDuration(newChapterFile.FullName)
                    Else
                        ' Video duration comes back from the calculator and is converted with
                        ' CType, which rounds to the nearest Integer. Audio uses
                        ' CalculateAudioDuration on the same source file.
                        clkChapter.Duration = CType(cvCalculator.CalculateVideoDuration(newChapterFile.FullName), Integer)
                    End If
                    clkChapter.Checksum = encryptedFileChecksum
                    ' Path stays relative to the object's parent folder, e.g.
                    ' "Intro\<checksum>.mp4". Every later method rebuilds the absolute path by
                    ' combining it with clkParentPath.
                    clkChapter.Path = String.Format("{0}\{1}", clkFolderName, encryptedFileName)

                    'Add audio video file
                    Try
                        newChapterFinalPath = System.IO.Path.Combine(clkParentPath, clkChapter.Path)
                        ' Copying overwrites any existing file of that name. Encryption then runs
                        ' on the copy at newChapterFinalPath, so the user's source file is left as
                        ' it was.
                        cvFileCopier.CopyFile(newChapterFile.FullName, newChapterFinalPath, True)
                        If System.IO.File.Exists(newChapterFinalPath) Then
                            cvEncryptor.EncryptFile(newChapterFinalPath)
                        Else
                            ' A copy that leaves no file behind is raised as an IOException, so it
                            ' reaches the I/O catch below and its message.
                            Throw New System.IO.IOException(String.Format("Cannot find audio file at {0}", newChapterFinalPath))
                        End If
                    Catch ue As System.UnauthorizedAccessException

                        MsgBox("The current user account does not have permission to write to ElvaRia Publisher's working folder:" & vbCrLf & vbCrLf & DataPath & "Shared\" & vbCrLf & vbCrLf & "Please ensure that the current user can read and write to this folder and then try again.", MsgBoxStyle.Exclamation, Me.Text)
                        Exit For
                    Catch de As System.IO.DirectoryNotFoundException
                        MsgBox("ElvaRia binary data directory could not be located at the following path:" & vbCrLf & vbCrLf & _
                                DataPath & "Shared\" & vbCrLf & vbCrLf & _
                                "Please ensure that this folder can be accessed and then try again.", _
                                    MsgBoxStyle.Exclamation, Me.Text)
                        Exit For

                    Catch fe As System.IO.FileNotFoundException
                        MsgBox("An error has occurred whilst trying to locate the following media file:" & vbCrLf & vbCrLf & fe.FileName, MsgBoxStyle.Exclamation, Me.Text)
                        Exit For

                    Catch ioe As System.IO.IOException
                        'Cannot read file. For instance, SAN disconnected.
                        MsgBox(String.Format("An I/O error has occurred whilst transferring the compressed media to ElvaRia file system.{0}{1}Please try again.{2}" & vbCrLf & "{3}{4}" & vbCrLf & "For more information please visit {5}", vbCr, vbCr, vbCr, CvUiUtil.GetIOExcpetionDesription(newChapterFile.FullName, newChapterFinalPath, ioe, "video"), vbCr, ElvaRia.Resources.HelpSupport), MsgBoxStyle.Critical, Me.Text)
                        Exit For

                    Catch err As Exception
                        MsgBox(String.Format("An error has occurred whilst copying the video/audio chapter To your file system.{0}{1}Please restart ElvaRia Publisher And Try again.{2}" & vbCrLf & "{3}{4}" & vbCrLf & "For more information please visit {5}", vbCr, vbCr, vbCr, CvUiUtil.GetIOExcpetionDesription(newChapterFile.FullName, newChapterFinalPath, err, "video"), vbCr, ElvaRia.Resources.HelpSupport), MsgBoxStyle.Critical, Me.Text)
                        Exit For
                    End Try

                    'Add the chapter to the selected CLK
                    targetClk.Chapters.Add(clkChapter)

                    'Display the chapter within listview for user reference
                    Dim currListViewItem As New ListViewItem
                    currListViewItem.Text = clkChapter.Title
                    ' Tag holds the chapter object itself; RemoveChaptersFromCLK and the shift
                    ' methods read it back to find the entry in Chapters. Sub-item 1 holds the
                    ' duration text that RemoveChaptersFromCLK later parses to rebuild the total
                    ' duration.
                    currListViewItem.ImageIndex = 1
                    currListViewItem.Tag = clkChapter
                    currListViewItem.SubItems.Add(TimeNotation(clkChapter.Duration))
                    If isAudioCourse Then
                        audioChaptersListView.Items.Add(currListViewItem)
                        ' Selection is cleared before the new row is selected, so BeginEdit opens
                        ' the in-place title editor on the newest chapter only. LabelEdit must be
                        ' on for that to work.
                        audioChaptersListView.LabelEdit = True
                        audioChaptersListView.SelectedItems.Clear()
                    Else
                        chaptersListView.Items.Add(currListViewItem)
                        chaptersListView.LabelEdit = True
                        chaptersListView.SelectedItems.Clear()
                    End If
                    currListViewItem.Selected = True
                    currListViewItem.BeginEdit()

                    ' The count shown is the number of files finished so far, e.g. 1 after the
                    ' first pass.
                    progressBar.UpdateText(iter + 1)
                    progressBar.UpdateDiskSpaceRemaining()

                    'Update UI
                    If isAudioCourse Then
                        ' The add-chapter prompt is hidden once at least one chapter row exists;
                        ' RemoveChaptersFromCLK shows it again when the list empties.
                        audioAddChapterLabel.Visible = False
                    Else
                        lblAddChapter.Visible = False
                    End If
                    ' Refresh here, together with DoEvents in the Finally, lets the form repaint
                    ' and handle input between files during a long copy loop.
                    Me.Refresh()

                Catch taex As ThreadAbortException
                    ' Thread aborts are passed straight up. Any other error is rethrown to the
                    ' outer handler, which logs it, so the remaining files are skipped.
                    Throw taex

                Catch ex As Exception
                    Throw ex

                Finally
                    Application.DoEvents()
                End Try

            Next

        Catch taex As ThreadAbortException
            Throw taex

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{543EEC13-FEE5-454A-A2EF-E05A1A66C28D}")

        Finally
            ' The Finally runs on every exit, including the early Return when clk is Nothing.
            ' progressBar is still Nothing in that case, hence the check before Dispose.
            If progressBar IsNot Nothing Then
                progressBar.Dispose()
            End If
            If cvCalculator IsNot Nothing Then
                cvCalculator.Dispose()
            End If
            If cvFileCopier IsNot Nothing Then
                cvFileCopier.Dispose()
            End If
            If cvEncryptor IsNot Nothing Then
                cvEncryptor.Dispose()
            End If
        End Try

        Return targetClk
    End Function

    ''' <summary>
    ''' Remove selected chapters from listview and delete the corresponding chapter in the CLK file and physical file
    ''' </summary>
    Private Sub RemoveClkChapters(ByVal targetListView As ListView)


        ' Starts as DialogResult.Cancel, whose value MsgBoxResult.Cancel shares, so the
        ' OkCancel result of MsgBox can be compared with DialogResult.Cancel below.
        Dim deleteResult As Integer = DialogResult.Cancel

        ' With nothing selected the user is told to select a row and nothing is changed.
        If targetListView.SelectedItems.Count <= 0 Then
            MsgBox("Please select the chapter you wish to delete and then click the Delete button", MsgBoxStyle.Information, Me.Text)
            Exit Sub
        End If

        If targetListView.SelectedItems.Count > 1 Then
            ' MsgBox returns a MsgBoxResult. Only Cancel stops the delete; closing the box counts
            ' as Cancel.
            deleteResult = MsgBox("Are you sure you want to delete these " & targetListView.SelectedItems.Count & " chapters?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, Me.Text)
        Else
            deleteResult = MsgBox("Are you sure you want to delete this chapter?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, Me.Text)
        End If

        'Delete files from CLK file
        If deleteResult <> DialogResult.Cancel Then

            ' The object comes from the selected tree node's Tag, not from targetListView.
            ' RemoveChaptersFromCLK chooses its own list view by object type, so targetListView
            ' here is only used for the selection count.
            Dim updatedCLK As CLK = RemoveChaptersFromCLK(CType(libraryTreeView.SelectedNode.Tag, CLK))

            If updatedCLK IsNot Nothing Then
                ' RemoveChaptersFromCLK returns Nothing only for a Nothing input. After an error
                ' partway through it returns the object as edited so far, which is then saved and
                ' stored back in the node.
                updatedCLK.Save.Save(updatedCLK.BaseUrl, SaveOptions.None)
                libraryTreeView.SelectedNode.Tag = updatedCLK
            End If
        End If

    End Sub

    ''' <summary>
    ''' Remove Selected Chapters From CLK and Physical File System
    ''' </summary>
    ''' <param name="sourceClk">CLK to be updated</param>
    ''' <returns>New CLK (if success)/ Old CLK(if fail)</returns>
    Private Function RemoveChaptersFromCLK(ByVal sourceClk As CLK) As CLK

        Dim targetClk As CLK = Nothing
        Dim clkFolderName As String = Nothing
        Dim clkParentPath As String = Nothing
        Dim isAudioCourse As Boolean = False
        ' Default list view; it is replaced below by the audio or video chapter view according to
        ' the object type.
        Dim targetListView As ListView = chaptersListView

        Try
            targetClk = sourceClk
            If targetClk Is Nothing Then
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Failed to delete chapter(s) from an unknown video/audio within working folder.", "{B75B4164-4908-4743-8FB1-0529A3527471}")
                Return targetClk
            End If
            If targetClk.ObjectTypeValue = CLK.OBJECT_TYPE.AUDIO Then
                isAudioCourse = True
                targetListView = audioChaptersListView
            Else
                isAudioCourse = False
                targetListView = chaptersListView
            End If

            clkFolderName = System.IO.Path.GetFileNameWithoutExtension(targetClk.BaseUrl)
            clkParentPath = System.IO.Path.GetDirectoryName(targetClk.BaseUrl)

            'Remove the source resource and chapter from the selected clk file and update
            For Each currListViewItem As ListViewItem In targetListView.SelectedItems
                Dim clkChapter As CLKChapter = CType(currListViewItem.Tag, CLKChapter)
                If clkChapter IsNot Nothing Then
                    ' The media file and a subtitle file with the same base name are both removed.
                    ' For example, Intro\<checksum>.mp4 also takes Intro\<checksum>.srt with it.
                    Dim clkChapterProbPath As String = System.IO.Path.Combine(clkParentPath, clkChapter.Path)
                    Dim clkChapterSrtPath As String = System.IO.Path.ChangeExtension(clkChapterProbPath, ".srt")

                    If IO.File.Exists(clkChapterProbPath) Then
                        ' Attributes are reset to Normal first because File.Delete refuses
                        ' read-only files. Files already missing are skipped without error.
                        System.IO.File.SetAttributes(clkChapterProbPath, FileAttributes.Normal)
                        System.IO.File.Delete(clkChapterProbPath)
                    End If
                    If IO.File.Exists(clkChapterSrtPath) Then
                        System.IO.File.SetAttributes(clkChapterSrtPath, FileAttributes.Normal)
                        System.IO.File.Delete(clkChapterSrtPath)
                    End If

                    ' The entry removed is the one equal to the chapter object held in the row's
                    ' Tag. Rows whose Tag is not a chapter are only taken off the view.
                    targetClk.Chapters.Remove(clkChapter)
                End If

                'Remove the selected chapter from the listview
                currListViewItem.Remove()
            Next

            'Update UI
            If targetListView.Items.Count = 0 Then
                If isAudioCourse Then
                    audioAddChapterLabel.Visible = True
                Else
                    lblAddChapter.Visible = True
                End If
            End If

            'Update CLK Duration
            Try
                ' The total is rebuilt from the duration text of the rows still shown, not from
                ' Chapters. Rows of 90 and 45 seconds give 135 seconds for ToReadableDuration; an
                ' empty list gives 0.
                Dim targetClkDuration As TimeSpan
                'Update Clk duration
                For Each item As ListViewItem In targetListView.Items
                    Dim chapterDuration As String = item.SubItems(1).Text
                    'First Convert chapter duration from string to seconds
                    Dim chapterDurationNumInSecond As Integer = ConvertTimeNotationToSecond(chapterDuration)
                    'Add chapters' duration together to get total duration
                    targetClkDuration = targetClkDuration.Add(TimeSpan.FromSeconds(chapterDurationNumInSecond))
                Next
                'Second Convert total duration from seconds to string
                Dim totalDurationString As String = ElvaRia.Components.MediaEditor.DurationUtils.ToReadableDuration(CInt(targetClkDuration.TotalSeconds))

                ' This has its own Try, so a duration that fails to parse only logs. The chapters
                ' already removed stay removed, and Duration keeps its old value.
                targetClk.Duration = totalDurationString
                durationTextBox.Text = totalDurationString 'Display duration

            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{EF31F502-1C08-49BE-8C3E-7049ED10E86E}")
            End Try

        Catch ex As Exception
            ' Any other failure shows a message. targetClk is still returned with whatever
            ' removals happened before the error.
            MsgBox("ElvaRia Publisher has encountered an error whilst removing the selected chapters from the video/audio within the working folder." & vbCr & vbCr & "Please restart ElvaRia Publisher and try again.", MsgBoxStyle.Exclamation, Me.Text)
        End Try

        Return targetClk

    End Function

    ''' <summary>
    ''' Replace the title of selected chapter in CLK file and in listView
    ''' </summary>
    ''' <param name="sourceClk">CLK to be updated</param>
    ''' <param name="newChapterInfo">CLKChapter New Object with updated information(in this case, the title)</param>
    ''' <returns>Success/Failure</returns>
    Private Function RenameCLKChapterTitle(ByVal sourceClk As CLK, _
                                            ByVal newChapterInfo As CLKChapter, _
                                            ByVal targetListView As ListView) As Boolean

        Dim updated As Boolean = False

        Try
            Dim targetClk As CLK = sourceClk
            ' A Nothing object or new chapter returns False without saving or touching the view.
            If targetClk Is Nothing OrElse newChapterInfo Is Nothing Then
                Return False
            End If

            For Each currentChapter As CLKChapter In targetClk.Chapters
                ' Chapters are matched by checksum when both sides have one, otherwise by Path.
                ' For example, if the stored chapter has no checksum, two chapters with the same
                ' Path match even if the new one carries a checksum.
                If Not String.IsNullOrEmpty(currentChapter.Checksum) And Not String.IsNullOrEmpty(newChapterInfo.Checksum) Then
                    'Compare checksum
                    If currentChapter.Checksum <> newChapterInfo.Checksum Then Continue For
                    Dim index As Integer = targetClk.Chapters.IndexOf(currentChapter)
                    ' Replacing by index inside For Each is only safe because Exit For follows at
                    ' once, before the enumerator moves on over the changed list.
                    targetClk.Chapters(index) = newChapterInfo
                    Exit For
                Else
                    'Compare path
                    If currentChapter.Path <> newChapterInfo.Path Then Continue For
                    Dim index As Integer = targetClk.Chapters.IndexOf(currentChapter)
                    targetClk.Chapters(index) = newChapterInfo
                    Exit For
                End If
            Next

            ' The save runs even when no chapter matched, and in that case writes the object
            ' unchanged.
            targetClk.Save.Save(targetClk.BaseUrl, SaveOptions.None)
            libraryTreeView.SelectedNode.Tag = targetClk

            ' BeginUpdate and EndUpdate keep the view from repainting row by row while
            ' RefreshCLKChapters rebuilds it.
            targetListView.BeginUpdate()
            Me.Cursor = Cursors.Default
            RefreshCLKChapters(targetClk)
            targetListView.EndUpdate()

            ' True is returned only when the save, the Tag update and the refresh all finish; any
            ' exception leaves it False after logging.
            updated = True
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{02CC7ABE-91F1-4116-8027-E500B46F835E}")
        End Try

        Return updated
    End Function

    ''' <summary>
    ''' Shift the selected chapter up by one level
    ''' </summary>
    Private Sub ShiftCLKChapterUp(ByVal sourceClk As CLK)

        Dim targetClk As CLK = Nothing
        Dim isAudioCourse As Boolean = False
        Dim targetListView As ListView = chaptersListView

        Try
            targetClk = sourceClk
            If targetClk Is Nothing Then
                Return
            End If
            If targetClk.ObjectTypeValue = CLK.OBJECT_TYPE.AUDIO Then
                isAudioCourse = True
                targetListView = audioChaptersListView
            Else
                isAudioCourse = False
                targetListView = chaptersListView
            End If

            ' Only the first selected row is moved. With no selection, SelectedItems(0) throws,
            ' and the exception is logged below.
            Dim listViewItemIndex As Integer = targetListView.SelectedItems(0).Index
            Dim targetChapter As CLKChapter = CType(targetListView.SelectedItems(0).Tag, CLKChapter)

            ' Move up
            If (listViewItemIndex = 0) Then
                ' The top row cannot move, so the selection, focus and cursor are restored and the
                ' up button is re-enabled, then the method returns without saving.
                targetListView.SelectedItems(0).Selected = True
                targetListView.SelectedItems(0).EnsureVisible()
                targetListView.Focus()
                Cursor = Cursors.Default
                If isAudioCourse Then
                    audioShiftChapterUpButton.Enabled = True
                Else
                    ShiftChapterUpButton.Enabled = True
                End If
                Return
            End If

            'Move up the selected chapter level and update the XML file
            Dim targetPosition As Integer = targetClk.Chapters.IndexOf(targetChapter)
            ' Two neighbours are swapped. With chapters A, B, C and B at position 1, tempChapter
            ' is A, position 0 becomes B and position 1 becomes A, giving B, A, C.
            Dim tempChapter As CLKChapter = targetClk.Chapters(targetPosition - 1)
            targetClk.Chapters(targetPosition - 1) = targetClk.Chapters(targetPosition)
            targetClk.Chapters(targetPosition) = tempChapter

            ' The new order is written to BaseUrl at once, and the same object is stored back in
            ' the tree node.
            targetClk.Save.Save(targetClk.BaseUrl, SaveOptions.None)
            libraryTreeView.SelectedNode.Tag = targetClk

            'Refresh CLKChapterIndex list view
            RefreshCLKChapters(targetClk)
            ' RefreshCLKChapters rebuilds the rows, so the moved chapter is reselected by index:
            ' one row above where it was.
            targetListView.Items(listViewItemIndex - 1).Selected = True
            targetListView.Items(listViewItemIndex - 1).EnsureVisible()
            targetListView.Focus()

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{18615134-FB11-41D7-9BEC-15A7AA22727E}")
        End Try

    End Sub

    ''' <summary>
    ''' Shift the selected chapter down by one level
    ''' </summary>
    Private Sub ShiftCLKChapterDown(ByVal sourceClk As CLK)

        Dim targetClk As CLK = Nothing
        Dim isAudioCourse As Boolean = False
        Dim targetListView As ListView = chaptersListView

        Try
            targetClk = sourceClk
            If targetClk Is Nothing Then
                Return
            End If
            If targetClk.ObjectTypeValue = CLK.OBJECT_TYPE.AUDIO Then
                isAudioCourse = True
                targetListView = audioChaptersListView
            Else
                isAudioCourse = False
                targetListView = chaptersListView
            End If


            ' As in ShiftCLKChapterUp, only the first selected row is used, and an empty selection
            ' throws into the logging handler.
            Dim listViewItemIndex As Integer = targetListView.SelectedItems(0).Index
            Dim targetChapter As CLKChapter = CType(targetListView.SelectedItems(0).Tag, CLKChapter)

            ' Move down
            If (listViewItemIndex >= (targetListView.Items.Count - 1)) Then
                ' The last row cannot move down, so it keeps its selection, the down button is
                ' re-enabled and nothing is saved.
                targetListView.SelectedItems(0).Selected = True
                targetListView.SelectedItems(0).EnsureVisible()
                targetListView.Focus()
                Cursor = Cursors.Default
                If isAudioCourse Then
                    audioShiftChapterDownButton.Enabled = True
                Else
                    ShiftChapterDownButton.Enabled = True
                End If
                Return

            End If

            'Move down the selected chapter level and update the XML file
            Dim targetPosition As Integer = targetClk.Chapters.IndexOf(targetChapter)
            ' With chapters A, B, C and B at position 1, tempChapter is C, position 2 becomes B
            ' and position 1 becomes C, giving A, C, B.
            Dim tempChapter As CLKChapter = targetClk.Chapters(targetPosition + 1)
            targetClk.Chapters(targetPosition + 1) = targetClk.Chapters(targetPosition)
            targetClk.Chapters(targetPosition) = tempChapter

            targetClk.Save.Save(targetClk.BaseUrl, SaveOptions.None)
            libraryTreeView.SelectedNode.Tag = targetClk

            'Refresh CLKChapterIndex list view
            RefreshCLKChapters(targetClk)
            ' After the rebuild the moved chapter sits one row lower, so that index is selected
            ' and scrolled into view.
            targetListView.Items(listViewItemIndex + 1).Selected = True
            targetListView.Items(listViewItemIndex + 1).EnsureVisible()
            targetListView.Focus()

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{C515CCB4-5B8C-441B-BDF8-13780A64F0DB}")
        End Try

    End Sub

    ''' <summary>
    ''' Add a resource to selected clk file (Used for Other File/Website Link) and Update the XML file
    ''' </summary>
    ''' <param name="sourceClk">CLK to be updated</param>
    ''' <param name="resourceFilePath">Selected Resource Path</param>
    ''' <returns>New Resource Info(CLKResourceInfo)</returns>
    Private Function AddCLKResource(ByVal sourceClk As CLK, ByVal resourceFilePath As String) As CLKFileItem
        ' The new item is returned to the caller. It stays Nothing if anything fails before it is
        ' created, for example when sourceClk is Nothing and BaseUrl is read.
        Dim addedFile As CLKFileItem = Nothing
        Dim targetClk As CLK = Nothing
        Dim cvCalculator As New FenviNor.CvCalculator
        Dim resourceFileInfo As IO.FileInfo = Nothing
        Dim clkFolderName As String = Nothing
        Dim clkParentPath As String = Nothing
        Dim cvFileChecksum As String = Nothing
        Dim encryptedFileName As String = Nothing

        Try
            targetClk = sourceClk
            resourceFileInfo = New IO.FileInfo(resourceFilePath)
            clkFolderName = System.IO.Path.GetFileNameWithoutExtension(targetClk.BaseUrl)
            clkParentPath = System.IO.Path.GetDirectoryName(targetClk.BaseUrl)
            ' Resources use the same naming as chapters: the MD5 checksum plus the original
            ' extension, in the folder named after the object's file. They are copied but not
            ' encrypted.
            cvFileChecksum = cvCalculator.MD5CalcFile(resourceFileInfo.FullName)
            encryptedFileName = String.Format("{0}{1}", cvFileChecksum, resourceFileInfo.Extension)

            addedFile = New CLKFileItem
            ' The display title is the source file name without its extension, e.g. "Notes" for
            ' Notes.pdf, while the stored file is named by checksum.
            addedFile.Title = System.IO.Path.GetFileNameWithoutExtension(resourceFilePath)
            addedFile.Checksum = cvFileChecksum
            addedFile.Path = String.Format("{0}\{1}", clkFolderName, encryptedFileName)
            Try
                Dim addedFilePath As String = System.IO.Path.Combine(clkParentPath, addedFile.Path)
                System.IO.File.Copy(resourceFileInfo.FullName, addedFilePath, True)
            Catch ex As Exception
                ' A failed copy is only logged; execution goes on to add the entry and save the
                ' object.
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{3B1ED7C0-4C8B-43CF-A3BE-6651A586F8EA}")
            End Try

            'Add the resource to selected clk file and update the XML file
            targetClk.Resources.Add(addedFile)
            ' The document is saved right after the entry is added, and the same object is stored
            ' back in the selected tree node.
            targetClk.Save.Save(targetClk.BaseUrl, SaveOptions.None)
            libraryTreeView.SelectedNode.Tag = targetClk

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{3B7E9F88-8BF9-48B8-BBAF-5E549715169A}")
        End Try

        Return addedFile
    End Function


    ''' <summary>
    ''' Remove selected resources resources from Listview and CLK file (delete the corresponding file from the physical file)
    ''' </summary>
    Private Sub RemoveCLKResource(ByVal targetListView As ListView)

        ' Starts as DialogResult.Cancel, whose value MsgBoxResult.Cancel shares, so the
        ' OkCancel result of MsgBox can be compared with DialogResult.Cancel below.
        Dim deleteResult As Integer = DialogResult.Cancel

        ' With nothing selected the user is told to select a resource and nothing is changed.
        If targetListView.SelectedItems.Count <= 0 Then
            MsgBox("Please select the resource which you wish to delete and then click the Delete button", MsgBoxStyle.Information, Me.Text)
            Exit Sub
        End If

        If targetListView.SelectedItems.Count > 1 Then
            deleteResult = MsgBox("Are you sure you want to delete these " & targetListView.SelectedItems.Count & " resources?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, Me.Text)
        Else
            deleteResult = MsgBox("Are you sure you want to delete this resource?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, Me.Text)
        End If

        'Delete files from CLK file
        If deleteResult <> DialogResult.Cancel Then

            ' The object comes from the selected tree node's Tag. RemoveResourcesFromCLK picks the
            ' audio or video resource view itself by object type.
            Dim updatedCLK As CLK = RemoveResourcesFromCLK(CType(libraryTreeView.SelectedNode.Tag, CLK))

            If updatedCLK IsNot Nothing Then
                ' Saving here writes whatever RemoveResourcesFromCLK removed, including the
                ' partial result of a failed run.
                updatedCLK.Save.Save(updatedCLK.BaseUrl, SaveOptions.None)
                libraryTreeView.SelectedNode.Tag = updatedCLK
            End If
        End If
    End Sub

    ''' <summary>
    ''' Remove Selected Resources From CLK and Physical File System
    ''' </summary>
    ''' <param name="sourceClk">CLK to be updated</param>
    ''' <returns>New CLK (if success)/ Old CLK(if fail)</returns>
    Private Function RemoveResourcesFromCLK(ByVal sourceClk As CLK) As CLK

        Dim targetClk As CLK = Nothing
        Dim clkFolderName As String = Nothing
        Dim clkParentPath As String = Nothing
        Dim isAudioCourse As Boolean = False
        ' Default list view; it is replaced below by the audio or video resource view according to
        ' the object type.
        Dim targetListView As ListView = videoResourcesListView

        Try
            targetClk = sourceClk
            If targetClk Is Nothing Then
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Fail to delete resources from an unknown video/audio within working folder.", "{032ABA68-5D0D-4640-93E3-6BC2E8D11422}")
                Return targetClk
            End If
            If targetClk.ObjectTypeValue = CLK.OBJECT_TYPE.AUDIO Then
                isAudioCourse = True
                targetListView = audioResourcesListView
            Else
                isAudioCourse = False
                targetListView = videoResourcesListView
            End If

            clkFolderName = System.IO.Path.GetFileNameWithoutExtension(targetClk.BaseUrl)
            clkParentPath = System.IO.Path.GetDirectoryName(targetClk.BaseUrl)

            'Remove the source resource from the selected clk file and update
            For Each currListViewItem As ListViewItem In targetListView.SelectedItems
                Dim clkResource As CLKFileItem = CType(currListViewItem.Tag, CLKFileItem)
                If (clkResource IsNot Nothing) Then
                    Dim clkResourceProbPath As String = System.IO.Path.Combine(clkParentPath, clkResource.Path)
                    ' Only the resource file itself is deleted, with no subtitle companion. Its
                    ' read-only flag is cleared first so File.Delete succeeds, and a file that is
                    ' already gone is skipped.
                    If IO.File.Exists(clkResourceProbPath) Then
                        System.IO.File.SetAttributes(clkResourceProbPath, FileAttributes.Normal)
                        System.IO.File.Delete(clkResourceProbPath)
                    End If

                    ' The entry removed is the one equal to the resource object stored in the
                    ' row's Tag.
                    targetClk.Resources.Remove(clkResource)
                End If

                'Remove the selected resource from the listview
                currListViewItem.Remove()
            Next

            'Update UI
            If targetListView.Items.Count = 0 Then
                ' When no resources remain, the matching add-resource prompt is shown again.
                If isAudioCourse Then
                    audioAddResourceLabel.Visible = True
                Else
                    addResourceLabel.Visible = True
                End If
            End If


        Catch ex As Exception
            MsgBox("ElvaRia Publisher has encountered an error whilst removing selected resources from a video/audio within the working folder." & vbCr & vbCr & "Please restart ElvaRia Publisher and try again.", MsgBoxStyle.Exclamation, Me.Text)
        End Try

        Return targetClk

    End Function

    ''' <summary>
    ''' Replace the title of selected Resource(Used for Other File/Website Link) in CLK file and in listView
    ''' </summary>
    ''' <param name="sourceClk">CLK to be updated</param>
    ''' <param name="newResourceInfo">CLKResourceInfo New Object with updated information(in this case, the title)</param>
    ''' <returns>Success/Failure</returns>
    Private Function RenameCLKResourceTitle(ByVal sourceClk As CLK, _
                                               ByVal newResourceInfo As CLKFileItem) As Boolean

        Dim updateResult As Boolean = False
        Dim targetListView As ListView = videoResourcesListView

        Try
            Dim targetClk As CLK = sourceClk
            If targetClk Is Nothing OrElse newResourceInfo Is Nothing Then
                Return False
            End If
            ' Audio objects use the audio resource view, and all other types keep the video one.
            If targetClk.ObjectTypeValue = CLK.OBJECT_TYPE.AUDIO Then
                targetListView = audioResourcesListView
            End If

            'First, Replace the old resource information in CLK file
            For Each currentResource As CLKFileItem In targetClk.Resources
                ' Resources are matched by checksum alone. The first match is replaced and the
                ' loop exits at once, so the enumerator never sees the changed list.
                If currentResource.Checksum = newResourceInfo.Checksum Then
                    Dim index As Integer = targetClk.Resources.IndexOf(currentResource)
                    targetClk.Resources(index) = newResourceInfo
                    Exit For
                End If
            Next

            'Then update XML file
            targetClk.Save.Save(targetClk.BaseUrl, SaveOptions.None)
            ' The object is saved even when no resource matched, and it is stored back in the
            ' selected tree node.
            libraryTreeView.SelectedNode.Tag = targetClk

            'Finally replace the old resource info in lstView
            targetListView.BeginUpdate()
            ' RefreshCLKResources rebuilds the rows between BeginUpdate and EndUpdate, so the view
            ' repaints once.
            Me.Cursor = Cursors.Default
            RefreshCLKResources(targetClk)
            targetListView.EndUpdate()

            ' True only after the save and the refresh both succeed; otherwise the exception is
            ' logged and False is returned.
            updateResult = True
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{7D8A3A16-C420-422A-91E3-058C12A52F93}")
        End Try


        Return updateResult
    End Function

End Class

' Stores edited video or audio files as new chapters of a library record, and also handles front
' page panel layout, tree icons and customer and version reporting for the form. For each file,
' the add methods take the next free chapter number, add a database row, copy the file to a path
' named by that row's id under DataPath, and encrypt it in place. On success each file becomes a
' list view item; a copy failure deletes that row and ends the batch. Progress starts at 10% and
' grows in equal steps per file. The front page methods share the frontPageContainer field, and
' UpdateInstallVersionToOnline reads the customerInfo field.
Imports ElvaRia.Library.Api.Client
Imports DigitalVideoRecorder
Imports System.Threading
Imports System.IO
Imports System.Net
Imports FenviNor
Imports ElvaRia.Workspace.Components
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.PlayerComponent
Imports ElvaRia.VideoStitcher
Imports ElvaRia.Library.Components
Imports ElvaRia.Data.Local
Imports System.ServiceModel
Imports ElvaRia
Imports Elvaria.Publisher.LiteDataStore
Imports ElvaRia.Library.Components.Client
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Upload.Components
Imports CaptureAndConvert
Imports ElvaRia.Update
Imports ElvaRia.Player.Ui.Windows.ViewControllers
Imports ElvaRia.CvControls.Interfaces
Imports System.ComponentModel.Design


Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ILibraryTreeView
    Implements IServiceProvider

#Region " field / properties "




#End Region


#Region "Edit Video"

    ''' <summary>
    ''' Returns one list view item per file that was stored. It returns Nothing if reading the
    ''' record fails before the list is created, because the outer handler logs and swallows the
    ''' error. If a name list is passed it needs an entry for each file; a short list raises before
    ''' the row is added.
    ''' </summary>
    Private Function AddEditedVideoChapters(ByVal recordId As Integer, ByVal fileList As List(Of String), ByVal chapterNames As List(Of String), ByVal progressForm As frmDVRVideoTranscodingProgress) As List(Of ListViewItem)
        Dim insertedChapters As List(Of ListViewItem) = Nothing
        Dim dbSource As DirectLibraryDataSource = GetService(Of DirectLibraryDataSource)() 'dbReader

        Dim calc As New CvCalculator()

        Dim fc As New CvFileCopier()

        Dim _pubHelper As New CvCrypto()

        Dim cvPack As New ClkPackage()

        Dim percentProgressPerItem As Integer = 0
        Dim percentCompleted As Integer = 100

        Try
            'sort out the chapter
            If dbSource.DoesNeedToSortVideoChapterOrder(recordId) Then
                dbSource.SortVideoChapterOrder(recordId)
            End If

            cvPack.ReadLibraryRecord(recordId, dbSource)

            Dim maxChapterNumber As Integer = 0

            ' The next number is one above the highest existing number, whatever the gaps. For
            ' example, chapters numbered 1, 2 and 5 give 6. With no chapters the value stays 0 and
            ' the fallback below gives 1.
            If cvPack.Chapters.Count > 0 Then
                maxChapterNumber = cvPack.Chapters.Max(Function(c As ClkPackage.Chapter) c.Number) + 1
            End If
            ' The fallback only applies when the highest number is -1 or less. For example, three
            ' chapters whose highest number is -1 give 3 + 1 = 4.
            If maxChapterNumber <= 0 Then
                maxChapterNumber = cvPack.Chapters.Count + 1
            End If

            insertedChapters = New List(Of ListViewItem)

            ' The first 10% covers setup, and the other 90% is split across the files.
            If progressForm IsNot Nothing Then
                progressForm.Value = 10
            End If

            If fileList.Count > 0 Then
                ' Rounding up can overshoot 100, so the value is clamped later. For example, 4
                ' files give Ceiling(22.5) = 23, and after the last file 10 + 4 * 23 = 102 becomes
                ' 100.
                percentProgressPerItem = CInt(Math.Ceiling(90 / fileList.Count))
            End If

            For i As Integer = 0 To fileList.Count - 1
                Try
                    Dim cvItem As String = fileList(i)
                    Dim cvFI As FileInfo = New FileInfo(cvItem)

                    Dim libId As Integer = recordId
                    Dim chapterOrderNo As Integer = maxChapterNumber
                    Dim duration As Integer = CInt(VideoUtility.GetVideoDuration(cvFI.FullName, True))
                    ' The default name uses the number this chapter is stored under, because the
                    ' counter is only advanced after the row is added. A supplied name at the same
                    ' index replaces it.
                    Dim chapterName As String = String.Format("Chapter {0}", maxChapterNumber)
                    If chapterNames IsNot Nothing Then
                        chapterName = chapterNames(i)
                    End If
                    Dim extension As String = cvFI.Extension
                    Dim fileSize As Long = cvFI.Length
                    Dim permissionValue As Integer = cvPack.PermissionValue
                    ' The hash is taken from the source file before copying and is stored with the
                    ' row.
                    Dim hashValue As String = calc.MD5CalcFile(cvFI.FullName)

                    ' The row is added before copying because its new id names the stored file.
                    Dim chapterId As Integer = dbSource.AddVideoChapter(libId, chapterOrderNo, duration, chapterName, extension, fileSize, permissionValue, hashValue, 0, 0)
                    maxChapterNumber = maxChapterNumber + 1
                    Dim dest As String = Nothing
                    Try
                        ' DataPath is joined by plain concatenation, so it must end with a
                        ' separator. For example, id 42 with ".mp4" gives DataPath &
                        ' "Files\42.mp4".
                        dest = String.Format("{0}Files\{1}{2}", DataPath, chapterId, extension)

                        fc.CopyFile(cvFI.FullName, dest, True)

                        ' Encryption runs on the copy in place. A missing copy becomes an
                        ' IOException that the IOException handler below catches.
                        If File.Exists(dest) = True Then
                            _pubHelper.EncryptFile(dest)
                        Else
                            Throw New IOException(String.Format("Cannot copy file to ElvaRia file system: {0}!", dest))
                        End If
                    Catch uae As UnauthorizedAccessException
                        MsgBox("The current user account does not have permission to write to ElvaRia video folder:" & vbCrLf & vbCrLf & DataPath & "Files\" & vbCrLf & vbCrLf & "Please ensure that the current user can read and write to this folder and then try again.", _
                           MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                        ' Each handler shows one message, removes the row of the chapter that
                        ' has no stored file and stops the loop, so the remaining files are
                        ' skipped. The chapters already added are still returned.
                        dbSource.RemoveVideoChapter(chapterId)
                        Exit For
                    Catch dne As DirectoryNotFoundException
                        MsgBox("ElvaRia binary data directory could not be located at the following path:" & vbCrLf & vbCrLf & DataPath & "Files\" & vbCrLf & vbCrLf & "Please ensure that this folder can be accessed and then try again.", _
                               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                        dbSource.RemoveVideoChapter(chapterId)
                        Exit For
                    Catch fne As FileNotFoundException
                        MsgBox("An error has occurred whilst trying to locate the following video file:" & vbCrLf & vbCrLf & fne.FileName, _
                               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                        dbSource.RemoveVideoChapter(chapterId)
                        Exit For
                    Catch ioe As IOException
                        ' DirectoryNotFoundException and FileNotFoundException derive from
                        ' IOException, so their handlers sit above this one. This handler gets the
                        ' remaining I/O failures, including the missing-copy case thrown above.
                        MsgBox(String.Format("An I/O error has occurred whilst transferring the compressed video to ElvaRia file system. Error: -1511{0}" & vbCrLf & "{1}{2}" & vbCrLf & "Please try again.{3}{4}For more information please visit {5}", _
                                             Chr(13), CvUiUtil.GetIOExcpetionDesription(cvFI.FullName, dest, ioe, "video"), Chr(13), Chr(13), Chr(13), ElvaRia.Resources.HelpSupport), _
                               MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Me.Text)
                        dbSource.RemoveVideoChapter(chapterId)
                        Exit For
                    Catch ex As Exception
                        MsgBox(String.Format("An error has occurred whilst copying the video chapter to ElvaRia file system. Error: -1511{0}" & vbCrLf & "{1}{2}" & vbCrLf & "Please restart ElvaRia Publisher and try again.{3}{4}For more information please visit {5}", _
                                             Chr(13), CvUiUtil.GetIOExcpetionDesription(cvFI.FullName, dest, ex, "video"), Chr(13), Chr(13), Chr(13), ElvaRia.Resources.HelpSupport), _
                               MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Me.Text)
                        dbSource.RemoveVideoChapter(chapterId)
                        Exit For
                    End Try
                    ' Tag carries the new chapter id so the item can be matched to its database
                    ' row. The sub item shows the duration.
                    Dim newLvItem As ListViewItem = New ListViewItem() With {
                        .Text = chapterName,
                        .ImageIndex = 1,
                        .Tag = chapterId
                    }

                    newLvItem.SubItems.Add(TimeNotation(duration))

                    If insertedChapters IsNot Nothing Then
                        insertedChapters.Add(newLvItem)
                    End If

                    ' For example, with 3 files the step is Ceiling(30) = 30, so progress reads
                    ' 40, 70 and 100.
                    percentCompleted = 10 + (i + 1) * percentProgressPerItem
                    If percentCompleted > 100 Then
                        percentCompleted = 100
                    End If

                    If progressForm IsNot Nothing Then
                        progressForm.Value = percentCompleted
                    End If
                Catch ex1 As ThreadAbortException
                    ' Failures outside the copy block, such as reading the duration, hashing or
                    ' adding the row, leave the loop here and are logged by the outer handler. The
                    ' items built so far are still returned.
                    Throw ex1
                Catch ex As Exception
                    Throw ex
                Finally
                    ' This runs after every file, including when Exit For leaves the loop, so the
                    ' progress form can repaint between files.
                    System.Windows.Forms.Application.DoEvents()
                End Try
            Next
        Catch tae As ThreadAbortException
            ' A thread abort goes to the caller unlogged. Any other exception is logged below and
            ' swallowed.
            Throw tae
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "An error occurred while adding video chapters.", "{D9C88CF4-CB7B-4EE5-BE72-79D957ED2260}")
        Finally 'dispose
            ' The helpers are disposed on every exit path, including a failure or abort.
            If cvPack IsNot Nothing Then
                cvPack.Dispose()
            End If

            If calc IsNot Nothing Then
                calc.Dispose()
            End If

            If fc IsNot Nothing Then
                fc.Dispose()
            End If

            If _pubHelper IsNot Nothing Then
                _pubHelper.Dispose()
            End If

        End Try
        Return insertedChapters
    End Function

    ''' <summary>
    ''' Works like AddEditedVideoChapters but uses the record's audio list, the audio row methods
    ''' and the Audio folder. It has no chapter-order sort step before reading the record.
    ''' </summary>
    Private Function AddEditedAudioChapters(ByVal recordId As Integer, ByVal fileList As List(Of String), ByVal chapterNames As List(Of String), ByVal progressForm As frmDVRVideoTranscodingProgress) As List(Of ListViewItem)
        Dim insertedChapters As List(Of ListViewItem) = Nothing
        Dim dbSource As DirectLibraryDataSource = GetService(Of DirectLibraryDataSource)()
        Dim calc As CvCalculator = New CvCalculator()
        Dim fc As CvFileCopier = New CvFileCopier()
        Dim _pubHelper As New CvCrypto()
        Dim cvPack As ClkPackage = New ClkPackage()

        Dim percentProgressPerItem As Integer = 0
        Dim percentCompleted As Integer = 100

        Try
            cvPack.ReadLibraryRecord(recordId, dbSource)


            Dim maxChapterNumber As Integer = 0
            ' Numbering follows the same rule as for video. For example, audio numbers 1 and 3
            ' give 4, and no audio chapters gives 1.
            If cvPack.Audios.Count > 0 Then
                maxChapterNumber = cvPack.Audios.Max(Function(c As ClkPackage.Audio) c.Number) + 1
            End If
            If maxChapterNumber <= 0 Then
                maxChapterNumber = cvPack.Audios.Count + 1
            End If

            insertedChapters = New List(Of ListViewItem)

            If progressForm IsNot Nothing Then
                progressForm.Value = 10
            End If

            If fileList.Count > 0 Then
                percentProgressPerItem = CInt(Math.Ceiling(90 / fileList.Count))
            End If

            For i As Integer = 0 To fileList.Count - 1
                Try

                    Dim cvItem As String = fileList(i)
                    Dim cvFI As FileInfo = New FileInfo(cvItem)

                    Dim libId As Integer = recordId
                    Dim chapterOrderNo As Integer = maxChapterNumber
                    Dim duration As Integer = CInt(VideoUtility.GetAudioDuration(cvFI.FullName, True))
                    Dim chapterName As String = String.Format("Chapter {0}", maxChapterNumber)
                    If chapterNames IsNot Nothing Then
                        chapterName = chapterNames(i)
                    End If
                    Dim extension As String = cvFI.Extension
                    Dim fileSize As Long = cvFI.Length
                    Dim permissionValue As Integer = cvPack.PermissionValue
                    Dim hashValue As String = calc.MD5CalcFile(cvFI.FullName)

                    Dim chapterId As Integer = dbSource.AddAudioChapter(libId, chapterOrderNo, duration, chapterName, extension, fileSize, permissionValue, hashValue, 0)
                    maxChapterNumber = maxChapterNumber + 1
                    Dim dest As String = Nothing
                    Try
                        ' Path.Combine inserts separators as needed. For example, id 7 with ".mp3"
                        ' gives DataPath\Audio\7.mp3.
                        dest = Path.Combine(DataPath, "Audio", String.Format("{0}{1}", chapterId, extension))
                        fc.CopyFile(cvFI.FullName, dest, True)

                        If File.Exists(dest) Then
                            _pubHelper.EncryptFile(dest)
                        Else
                            ' This IOException is caught by the IOException handler below, which
                            ' removes the row just added.
                            Throw New IOException(String.Format("Cannot find audio file to encrypt: {0}!", dest))
                        End If
                    Catch uae As UnauthorizedAccessException
                        MsgBox("The current user account does not have permission to write to ElvaRia audio folder:" & vbCrLf & vbCrLf & Path.Combine(DataPath, "Audio") & vbCrLf & vbCrLf & "Please ensure that the current user can read and write to this folder and then try again.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                        dbSource.RemoveAudioChapter(chapterId)
                        Exit For
                    Catch dne As DirectoryNotFoundException
                        MsgBox("ElvaRia binary data directory could not be located at the following path:" & vbCrLf & vbCrLf & Path.Combine(DataPath, "Audio") & vbCrLf & vbCrLf & "Please ensure that this folder can be accessed and then try again.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                        dbSource.RemoveAudioChapter(chapterId)
                        Exit For
                    Catch fne As FileNotFoundException
                        MsgBox("An error has occurred whilst trying to locate the following audio file:" & vbCrLf & vbCrLf & fne.FileName, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                        dbSource.RemoveAudioChapter(chapterId)
                        Exit For
                    Catch ioe As IOException
                        MsgBox(String.Format("An I/O error has occurred whilst transferring the compressed audio to ElvaRia file system. Error: -1511{0}" & vbCrLf & "{1}{2}" & vbCrLf & "Please try again.{3}{4}For more information please visit {5}", Chr(13), CvUiUtil.GetIOExcpetionDesription(cvFI.FullName, dest, ioe, "audio"), Chr(13), Chr(13), Chr(13), ElvaRia.Resources.HelpSupport), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Me.Text)
                        dbSource.RemoveAudioChapter(chapterId)
                        Exit For
                    Catch ex As Exception
                        ' Unlike the IOException handler, this message shows ex.Message instead of
                        ' the helper's description.
                        MsgBox(String.Format("An error has occurred whilst copying the audio chapter to ElvaRia file system. Error: -1511{0}" & vbCrLf & "Error: {1}{2}" & vbCrLf & "Please restart ElvaRia Publisher and try again.{3}{4}" & vbCrLf & "For more information please visit {5}", Chr(13), ex.Message, Chr(13), Chr(13), Chr(13), ElvaRia.Resources.HelpSupport), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Me.Text)
                        dbSource.RemoveAudioChapter(chapterId)
                        Exit For
                    End Try

                    Dim newLvItem As ListViewItem = New ListViewItem()
                    newLvItem.Text = chapterName
                    newLvItem.ImageIndex = 1
                    newLvItem.Tag = chapterId
                    newLvItem.SubItems.Add(TimeNotation(duration))

                    If insertedChapters IsNot Nothing Then
                        insertedChapters.Add(newLvItem)
                    End If

                    ' The progress formula and clamping are the same as for video.
                    percentCompleted = 10 + (i + 1) * percentProgressPerItem
                    If percentCompleted > 100 Then
                        percentCompleted = 100
                    End If

                    If progressForm IsNot Nothing Then
                        progressForm.Value = percentCompleted
                    End If
                Catch ex1 As ThreadAbortException
                    Throw ex1
                Catch ex As Exception
                    Throw ex
                Finally
                    ' DoEvents runs after each audio file, including the file that ends the loop
                    ' early.
                    System.Windows.Forms.Application.DoEvents()
                End Try
            Next

        Catch tae As ThreadAbortException
            Throw tae
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "An error occurred while adding audio chapters.", "{748FB5B6-0787-41B5-B109-9EF76D686776}")
        Finally
            If cvPack IsNot Nothing Then
                cvPack.Dispose()
            End If

            If calc IsNot Nothing Then
                calc.Dispose()
            End If

            If fc IsNot Nothing Then
                fc.Dispose()
            End If

            If _pubHelper IsNot Nothing Then
                _pubHelper.Dispose()
            End If
        End Try

        Return insertedChapters
    End Function

    ''' <summary>
    ''' Returns True only when the node's Tag is not a CLK and converts to an integer equal to
    ''' recordId. A Nothing node or a Tag that cannot be converted is logged and gives False.
    ''' </summary>
    Private Function HasSourceRecordNodeSelected(ByVal recordId As Integer, ByVal selectedRecordNode As TreeNode) As Boolean
        Dim result As Boolean = False
        Try
            If Not TypeOf selectedRecordNode.Tag Is CLK Then

                'record node
                Dim nodeRecordId As Integer = CInt(selectedRecordNode.Tag)
                If recordId = nodeRecordId Then
                    result = True
                End If
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "An error occurred while verifying if the selected node is source video.", "{29FCCA02-6AD0-45A4-A07C-6E4980FE9197}")
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Copies in 65536-byte chunks and updates the progress form after each chunk with the share of
    ''' bytes written. If the target exists and deleteDestFile is False, it throws to the caller
    ''' before opening anything. Otherwise it creates the target folder if needed and overwrites any
    ''' existing target. It returns True on completion and reports failures only as exceptions.
    ''' </summary>
    Private Function CopyFileWithProgressUpdate(ByVal srcFilePath As String, ByVal destFilePath As String, ByVal deleteDestFile As Boolean, ByVal progressForm As frmDVRVideoTranscodingProgress) As Boolean
        If deleteDestFile = False And File.Exists(destFilePath) Then
            Throw New IOException(destFilePath + " already exists.")
        End If

        If Not Directory.Exists(Path.GetDirectoryName(destFilePath)) Then
            Directory.CreateDirectory(Path.GetDirectoryName(destFilePath))
        End If

        Using srcFileReader As FileStream = New FileStream(srcFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Using binReader As BinaryReader = New BinaryReader(srcFileReader)
                Dim fileLength As Long = srcFileReader.Length
                Dim content() As Byte = Nothing
                Dim currentPos As Long = 0 'current pointer in the file

                ReDim content(65536)

                Using fileWriter As FileStream = New FileStream(destFilePath, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)
                    Do While currentPos < fileLength
                        ' Full chunks are copied while at least 65536 bytes remain, then the
                        ' remainder. For example, 150000 bytes go as 65536, 65536 and 18928, with
                        ' progress 44, 87 and 100.
                        If fileLength - currentPos >= 65536 Then
                            content = binReader.ReadBytes(65536)
                            fileWriter.Write(content, 0, 65536)
                            currentPos = currentPos + 65536
                        Else
                            content = binReader.ReadBytes(CInt(fileLength - currentPos))
                            fileWriter.Write(content, 0, CInt(fileLength - currentPos))
                            currentPos = fileLength
                        End If

                        ' The length check avoids dividing by zero. An empty source skips the loop
                        ' and leaves an empty target file.
                        If progressForm IsNot Nothing AndAlso fileLength > 0 Then
                            ' currentPos is a Long, so multiplying by 100 cannot overflow Integer.
                            ' CInt then rounds the quotient to the nearest whole percent.
                            progressForm.Value = CInt((currentPos * 100) / fileLength)
                        End If

                    Loop
                End Using
            End Using
        End Using

        Return True
    End Function


    ''' <summary>
    ''' A new service client is created on each click. The check is started in its Begin form, so
    ''' the handler does not wait for a result.
    ''' </summary>
    Private Sub updateCheckerMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles updateCheckerMenuItem.Click

        ' Initialise web service client  
        Dim svcClient = New LibraryUtilityServiceApiClient(Nothing)

        ' Check latest version 
        svcClient.BeginCheckLatestLibrarySoftwareVersion(False)

    End Sub


    ''' <summary>
    ''' Computes the area the front page panel should cover. It runs from just left of the video
    ''' details group box and just below the player, to the right edge of the preview panel and the
    ''' bottom of the video library group box. Fixed defaults are used for any edge whose controls
    ''' are Nothing. For example, a details box at Left 349 gives X = 335, and a player with Top 10
    ''' and Height 326 gives Y = 330.
    ''' </summary>
    Private Function GetFrontPagePanelContainerDimension() As Dimension
        ' This is -14 pixels, the leftward offset from the details group box.
        Dim videoDetailGroupBoxLeftAdj As Integer = -1 * 7 - 7
        Dim playerToVideoDetailTopAdj As Integer = -1 * 6
        Dim defaultX As Integer = 335
        Dim defaultY As Integer = 330
        Dim defaultWidth As Integer = 674
        Dim defaultHeight As Integer = 287

        If Not videoDetailsGroupBox Is Nothing Then
            defaultX = videoDetailsGroupBox.Left + videoDetailGroupBoxLeftAdj
        End If

        If Not embeddedMediaPlayer Is Nothing Then
            defaultY = embeddedMediaPlayer.Top + embeddedMediaPlayer.Height + playerToVideoDetailTopAdj
        End If

        If Not previewImagePanel Is Nothing AndAlso Not videoDetailsGroupBox Is Nothing Then
            ' Subtracting the negative offset adds 14, and 1 more is added. For example, a preview
            ' right edge of 1008 with details Left 349 gives 1008 - 349 + 14 + 1 = 674.
            defaultWidth = previewImagePanel.Left + previewImagePanel.Width - videoDetailsGroupBox.Left - videoDetailGroupBoxLeftAdj + 1
        End If

        If Not videoLibraryGroupBox Is Nothing AndAlso Not embeddedMediaPlayer Is Nothing Then
            ' Bottom of the library box minus bottom of the player, plus 6 for the upward offset.
            ' For example, 617 - 336 + 6 = 287.
            defaultHeight = videoLibraryGroupBox.Top + videoLibraryGroupBox.Height - (embeddedMediaPlayer.Top + embeddedMediaPlayer.Height) - playerToVideoDetailTopAdj
        End If

        Return New Dimension With {
            .X = defaultX,
            .Y = defaultY,
            .Width = defaultWidth,
            .Height = defaultHeight
        }
    End Function

    ''' <summary>
    ''' Each call creates a new panel, adds it to the form's controls, and points frontPageContainer
    ''' at it. The layout manager then fills the panel from (0, 0) at full size. Any failure is
    ''' logged and returns False.
    ''' </summary>
    Private Function TryToAddFrontPagePanel() As Boolean
        Dim returnResult As Boolean

        Try
            Dim containerDimension As Dimension = GetFrontPagePanelContainerDimension()


            frontPageContainer = New Panel With {
                .Left = containerDimension.X,
                .Top = containerDimension.Y,
                .Width = containerDimension.Width,
                .Height = containerDimension.Height
            }

            Me.Controls.Add(frontPageContainer)

            Dim frontPagePanelX As Integer = 0
            Dim frontPagePanelY As Integer = 0
            Dim FrontPagePanelWidth As Integer = frontPageContainer.Width
            Dim FrontPagePanelHeight As Integer = frontPageContainer.Height

            frontPageLayoutMgr.AddFrontPagePanel(frontPageContainer, frontPagePanelX, frontPagePanelY, FrontPagePanelWidth, FrontPagePanelHeight)


            ' The panel is brought to the front so it covers the controls it overlaps.
            frontPageContainer.BringToFront()

            returnResult = True

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while trying to add front page panel.", "{76F6AF5C-DD83-4F7B-AB61-6DDF16A4C857}")
            returnResult = False
        End Try

        Return returnResult
    End Function

    ''' <summary>
    ''' The panel is only made invisible and stays in the form's controls. Having no panel still
    ''' counts as success.
    ''' </summary>
    Private Function TryToHideFrontPagePanel() As Boolean
        Dim returnResult As Boolean

        Try
            If Not IsNothing(frontPageContainer) Then
                frontPageContainer.Visible = False
            End If

            returnResult = True
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while trying to hide front page panel.", "{A466A473-1A96-4C3A-958F-CAB5E9B544D1}")
            returnResult = False
        End Try

        Return returnResult
    End Function


#End Region

#Region "Treeview Event"


    ''' <summary>
    ''' Nodes with image 2 keep their icon. When expanded, folder and root nodes switch to image 9
    ''' and all other nodes to image 8. The selected image is set too, so a selected node shows the
    ''' same icon.
    ''' </summary>
    Private Sub libraryTreeView_BeforeExpand(sender As Object, e As System.Windows.Forms.TreeViewCancelEventArgs) Handles libraryTreeView.BeforeExpand
        If e.Node.ImageIndex = 2 Then
            Exit Sub
        End If

        If TypeOf e.Node.Tag Is IFolder OrElse e.Node.Tag Is RootFolder.Instance Then
            e.Node.ImageIndex = 9
            e.Node.SelectedImageIndex = 9
        Else
            e.Node.ImageIndex = 8
            e.Node.SelectedImageIndex = 8
        End If
    End Sub

    ''' <summary>
    ''' This mirrors BeforeExpand. On collapse, folder and root nodes switch to image 7 and other
    ''' nodes to image 1, and nodes with image 2 are again left alone.
    ''' </summary>
    Private Sub libraryTreeView_BeforeCollapse(sender As Object, e As System.Windows.Forms.TreeViewCancelEventArgs) Handles libraryTreeView.BeforeCollapse
        If e.Node.ImageIndex = 2 Then
            Exit Sub
        End If

        If TypeOf e.Node.Tag Is IFolder OrElse e.Node.Tag Is RootFolder.Instance Then
            e.Node.ImageIndex = 7
            e.Node.SelectedImageIndex = 7
        Else
            e.Node.ImageIndex = 1
            e.Node.SelectedImageIndex = 1
        End If
    End Sub
#End Region

#Region "Customer Info"

    ''' <summary>
    ''' Fetches customer info through the home service, using the current proxy. A result with an
    ''' empty CustomerGuid is treated as no result and returns Nothing, as do a missing service and
    ''' any failure.
    ''' </summary>
    Private Function LoadCustomerInfo() As au.com.elvaria.home.CustomerInfo
        Dim _customerInfo As au.com.elvaria.home.CustomerInfo = Nothing
        Try

            Dim home As CvHomeUser = Nothing

            home = GetService(Of CvHomeUser)()

            If Not home Is Nothing Then
                home.Proxy = CurrentProxy
                _customerInfo = home.GetCustomerInfo()

                If Not _customerInfo Is Nothing Then
                    If _customerInfo.CustomerGuid = Guid.Empty Then
                        _customerInfo = Nothing
                    End If
                End If
            Else
                Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Unable to retrieve home service.", "{D2532DF0-C77D-4921-82B9-B3F8577CB390}")
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurs while validating the school's identity.", "{BD52557E-3047-428E-B9FF-7D0A4EE37C2F}")
        Finally
            ' _inProgress is cleared under _locker on every exit, whether or not customer info was
            ' obtained.
            SyncLock _locker
                _inProgress = False
            End SyncLock
        End Try

        Return _customerInfo
    End Function

    ''' <summary>
    ''' Reports this install to the online service, using the customerInfo field filled elsewhere.
    ''' Without customer info it only logs and waits for a later run. If the service is missing it
    ''' does nothing. SoftwareVersionSent is set only when LogInstall returns True.
    ''' </summary>
    Private Sub UpdateInstallVersionToOnline()
        Try
            If Not customerInfo Is Nothing Then
                Dim webService As IOnlineCommonService = Nothing
                webService = GetService(Of IOnlineCommonService)()

                If Not webService Is Nothing Then
                    Dim softwareInstall As New SoftwareInstall()

                    softwareInstall.CustomerId = customerInfo.CustomerGuid
                    softwareInstall.CrmId = customerInfo.CustomerCrmId
                    softwareInstall.CountryCode = customerInfo.CountryCode
                    softwareInstall.Version = LibraryUtilityServiceApiClient.GetCurrentAssemblyVersion.ToString()
                    softwareInstall.LicenceKey = CConfig.ElvaRia.ActivationKey

                    ' The product reported is Manager when running as local manager, and Library
                    ' otherwise.
                    If isLocalManager Then
                        softwareInstall.Product = ElvaRia.Library.Api.Client.Product.Manager
                    Else
                        softwareInstall.Product = ElvaRia.Library.Api.Client.Product.Library
                    End If

                    Dim osDetector As New Utilities.OperatingSystemDetector()
                    osDetector.QueryForProperties()
                    softwareInstall.OsVersion = osDetector.OSCaption

                    osDetector = Nothing

                    ' DefaultWebProxy applies to the whole process, so requests made later through
                    ' the default proxy also use CurrentProxy.
                    WebRequest.DefaultWebProxy = CurrentProxy

                    If webService.LogInstall(softwareInstall) Then
                        ElvaRia.Components.Configuration.CConfig.Library.SoftwareVersionSent = True
                    Else
                        Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Fail to send the software installation version to ElvaRia Online.", "{B6AFFE21-AF6B-4BF4-A3CA-BF281161A50D}")
                    End If
                End If
            Else
                Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Unable to retrieve the school's identity. The software installation version will be updated to ElvaRia Online in the next run.", "{FAF1DCF4-50F8-4F6B-9009-2725C5D925E6}")
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurs while updating installation version to Online.", "{4978C51C-433E-4190-B779-E09A2C5C656D}")
        End Try
    End Sub


#End Region
End Class

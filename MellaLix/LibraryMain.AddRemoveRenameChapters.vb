' Adds image files and video chapters to the library record open on this form, and routes the
' remove and rename commands for its list views. Each added file gets a database row first,
' because the new row ID names the copy stored under DataPath. That copy is then encrypted and
' shown as an editable list view item. Image rows are renumbered before new ones are appended,
' while each chapter number is one above the current maximum. Remove commands go to
' RemoveClkChapters when _browsingObject is a CommonFolder.CLK and to the per-media remove methods
' otherwise; rename commands start label editing on the first selected item and log any failure.
#Region " Imports "

Imports System.IO
Imports System.Data.OleDb
Imports System.Text
Imports System.xml
Imports System.Threading

Imports ElvaRia.CvControls
Imports ElvaRia.CvControls.CommonTasks
Imports ElvaRia.CvControls.Media
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Components.Ado
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Library.PdfReportGenerator
Imports VideoThumbnailCreator
Imports ElvaRia.PlayerComponent
Imports ElvaRia
Imports ElvaRia.Components.Ado.Tables
Imports ElvaRia.Addin.Package
Imports ElvaRia.Media.Metadata

#End Region

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form

#Region " Class Member Declarations "

#End Region

#Region " Methods "

    ''' <summary>
    ''' Add the selected image files to the ElvaRia system.
    ''' </summary>
    ''' <param name="intRecordId">The ID of the record to which the image files are to be added to.</param>
    ''' <param name="lpLstFiles">A collection of files to be added.</param>
    Private Sub AddImageFiles(ByVal intRecordId As Integer, ByVal lpLstFiles As ArrayList)
        ' The progress form is declared outside the Try so the Finally block can dispose it
        ' whether the loop finishes, leaves early on a copy error, or throws.
        Dim clsProgressForm As VideoProgressBar = Nothing
        ' intOrder starts at the count of existing rows after renumbering and is raised before
        ' each new row, so new images are numbered after the existing ones.
        Dim intOrder As Integer = 0

        'general variables
        Dim strSql As String = String.Empty
        ' These helpers are all created inside the Try and disposed in the Finally block, each
        ' only if it was actually created.
        Dim objImgInfPart As FenviNor.ElvaRiaVideo = Nothing
        Dim objDatabase As FenviNor.Database = Nothing
        Dim objCalculator As FenviNor.CvCalculator = Nothing
        Dim objFileCopier As FenviNor.CvFileCopier = Nothing
        Dim objCrptString As FenviNor.CvCrypto = Nothing

        ' Every failure that reaches this outer Try, apart from a thread abort, is logged and not
        ' shown, so callers never see an exception; copy errors are instead reported by message
        ' boxes inside the loop.
        Try
            'check the input values
            '**********************************************************************************
            If intRecordId <= 0 Then Return
            If lpLstFiles Is Nothing Then Return
            If lpLstFiles.Count = 0 Then Return

            'instantiate class objects
            '**********************************************************************************
            objCalculator = New FenviNor.CvCalculator()
            objFileCopier = New FenviNor.CvFileCopier()
            objCrptString = New FenviNor.CvCrypto()

            'assign the data base instance
            '**********************************************************************************
            objDatabase = New FenviNor.Database(LibraryDatabasePath)
            'assign the mark up video object
            '**********************************************************************************
            objImgInfPart = New FenviNor.ElvaRiaVideo()
            ' With EnforceConstraints off, the DataSet does not check its relations and unique
            ' constraints while only the CV_ImageFiles table is loaded and edited.
            objImgInfPart.EnforceConstraints = False
            'query the image file
            '**********************************************************************************
            strSql = "SELECT * FROM {0} WHERE ImageID = {1} ORDER BY ImageNumber, ID "
            ' Only an Integer that is already known to be positive is formatted into the SQL.
            ' Ordering by ImageNumber and then ID keeps rows with equal numbers in insertion order
            ' for the renumbering below.
            strSql = String.Format(strSql, objImgInfPart.CV_ImageFiles.TableName, intRecordId)
            objDatabase.Fill(objImgInfPart, objImgInfPart.CV_ImageFiles.TableName, strSql)

            'the following code section to ensure the image files have the correct order
            '**********************************************************************************
            For intIdx As Integer = 0 To objImgInfPart.CV_ImageFiles.Rows.Count - 1
                Dim objRow As FenviNor.ElvaRiaVideo.CV_ImageFilesRow = objImgInfPart.CV_ImageFiles.Rows(intIdx)
                objRow.ImageNumber = intIdx + 1
            Next
            objDatabase.Update(objImgInfPart, objImgInfPart.CV_ImageFiles.TableName)

            'count the current image files
            '**********************************************************************************
            intOrder = objImgInfPart.CV_ImageFiles.Rows.Count

            'initialise the progress bar
            '**********************************************************************************
            clsProgressForm = New VideoProgressBar(lpLstFiles.Count, 0)
            ' TopMost keeps the progress bar above this form, whose list view takes focus for
            ' editing after each file.
            clsProgressForm.TopMost = True
            clsProgressForm.Show()

            ' Files are processed in list order. A copy failure shows a message and leaves the
            ' loop with Exit For, while any other exception is rethrown to the outer handler and
            ' logged.
            For intIdx As Integer = 0 To lpLstFiles.Count - 1
                'prepare to collect the discriptions of the files
                '****************************************************************************************
                Dim strSrcName As String = String.Empty
                Dim strDestName As String = String.Empty

                'prepare config objects
                '****************************************************************************************
                Dim objFileInfo As FileInfo = Nothing
                Dim objBackupImg As Image = Nothing

                'prepare the row objects
                '****************************************************************************************
                Dim objInfRow As FenviNor.ElvaRiaVideo.CV_ImageFilesRow = Nothing
                Dim objItem As ListViewItem = Nothing

                Try
                    ' Nothing or empty entries are skipped before intOrder is raised, so they do
                    ' not use up an image number.
                    If lpLstFiles(intIdx) Is Nothing Then Continue For
                    If lpLstFiles(intIdx).Length = 0 Then Continue For
                    'assign the file object based on the file path
                    '****************************************************************************************
                    objFileInfo = New FileInfo(lpLstFiles(intIdx))
                    'update the current image number
                    'assign the properties to the markup part
                    '****************************************************************************************
                    intOrder += 1
                    ' The row is added and saved before the file is copied, because the ID read
                    ' back after Update is needed both for permission propagation and as the
                    ' stored file name.
                    objInfRow = objImgInfPart.CV_ImageFiles.NewCV_ImageFilesRow()
                    objInfRow.ImageID = intRecordId
                    objInfRow.ImageNumber = intOrder
                    objInfRow.ImageTitle = System.IO.Path.GetFileNameWithoutExtension(objFileInfo.Name)
                    objInfRow.FileExtension = objFileInfo.Extension
                    ' FileSize is stored in whole kilobytes using integer division: a 1,500-byte
                    ' file records 1, and any file under 1,024 bytes records 0.
                    objInfRow.FileSize = objFileInfo.Length \ (1024)
                    objInfRow.PermissionValue = 0
                    objInfRow.Rotate = 0
                    objImgInfPart.CV_ImageFiles.AddCV_ImageFilesRow(objInfRow)
                    ' Each row is saved on its own, so if a later step in the same pass fails, the
                    ' row stays in the database.
                    objDatabase.Update(objImgInfPart, objImgInfPart.CV_ImageFiles.TableName)

                    Try
                        ' Permissions are propagated from the parent CV_Videos record to the new
                        ' image row. Any failure is rethrown and ends the whole batch through the
                        ' outer handler.
                        Dim objAccessManager As New CalnoRex.AccessManager(objDatabase.DataConnection)
                        objAccessManager.PropagatePermission(objImgInfPart.CV_Videos.TableName, intRecordId, objImgInfPart.CV_ImageFiles.TableName, objInfRow.ID)
                    Catch ex As Exception
                        Throw ex
                    End Try

                    Try
                        ' The stored copy is named by row ID plus the source extension, so row 42
                        ' from photo.JPG becomes Images\42.JPG under DataPath. Two sources with
                        ' the same name therefore never collide. DataPath is concatenated
                        ' directly, so it must end with a path separator.
                        strDestName = DataPath & "Images\" & objInfRow.ID & objFileInfo.Extension
                        objFileCopier.CopyFile(objFileInfo.FullName, strDestName, True)
                    Catch ex As UnauthorizedAccessException
                        MsgBox(String.Format("The current user account does not have permission to write to ElvaRia image folder:{0}{1}{2}Images\{3}{4}Please ensure that the current user can read and write to this folder and then try again.", vbCr, vbCr, DataPath, vbCr, vbCr), MsgBoxStyle.Exclamation, Me.Text)
                        ' After any copy error the loop stops, but rows already saved, including
                        ' this one, stay in the database, and the data source reload after the
                        ' loop still runs.
                        Exit For
                    Catch ex As DirectoryNotFoundException
                        MsgBox("ElvaRia binary data directory could not be located at the following path:" & vbCrLf & vbCrLf & DataPath & "Images\" & vbCrLf & vbCrLf & "Please ensure that this folder can be accessed and then try again.", MsgBoxStyle.Exclamation, Me.Text)
                        Exit For
                    Catch ex As FileNotFoundException
                        MsgBox("An error has occurred whilst trying to locate the following image file:" & vbCrLf & vbCrLf & ex.FileName, MsgBoxStyle.Exclamation, Me.Text)
                        Exit For
                    Catch ex As IOException
                        MsgBox(String.Format("An I/O error has occurred whilst transferring the image files to ElvaRia file system. Error: -1511{0}{1}Please try again.{2}" & vbCrLf & "{3}{4}" & vbCrLf & "For more information please visit {5}", vbCr, vbCr, vbCr, CvUiUtil.GetIOExcpetionDesription(objFileInfo.FullName, strDestName, ex, "image"), vbCrLf, ElvaRia.Resources.HelpSupport), MsgBoxStyle.Critical, Me.Text)
                        Exit For
                    Catch ex As Exception
                        MsgBox(String.Format("An error has occurred whilst copying the image files to your file system. Error: -1511{0}{1}Please restart ElvaRia Publisher and try again.{2}" & vbCrLf & "{3}{4}" & vbCrLf & "For more information please visit {5}", vbCr, vbCr, vbCr, CvUiUtil.GetIOExcpetionDesription(objFileInfo.FullName, strDestName, ex, "image"), vbCrLf, ElvaRia.Resources.HelpSupport), MsgBoxStyle.Critical, Me.Text)
                        Exit For
                    End Try

                    ' The copy is encrypted in place. If it is missing, the IOException thrown
                    ' here falls outside the copy handlers and is logged by the outer handler.
                    If File.Exists(strDestName) Then
                        objCrptString.EncryptFile(strDestName)
                    Else
                        Throw New IOException(String.Format("Cannot find image file to encrypt: {0}!", strDestName))
                    End If

                    'add to the screen
                    '****************************************************************************************
                    Try
                        ' The thumbnail is made from the original source file, because the stored
                        ' copy has just been encrypted.
                        objBackupImg = Image.FromFile(objFileInfo.FullName)
                        strSrcName = DataPath & "Images\t_" & objInfRow.ID & objInfRow.FileExtension
                        ' A thumbnail left from an earlier file with the same ID is made writable
                        ' and deleted before the new one is saved.
                        If File.Exists(strSrcName) Then
                            File.SetAttributes(strSrcName, FileAttributes.Normal)
                            File.Delete(strSrcName)
                        End If
                        ' Thumbnails are 50 pixels high, with width scaled to the aspect ratio.
                        ' For a 1600 by 1200 image, 50 * 1600 / 1200 = 66.67, which becomes 67
                        ' when converted to the Integer parameter. A zero height would fail here,
                        ' and the empty Catch below ignores that.
                        Using objThumbImg As Image = objBackupImg.GetThumbnailImage(50 * objBackupImg.Width / objBackupImg.Height, 50, Nothing, Nothing)
                            objThumbImg.Save(strSrcName)
                        End Using
                    Catch ex As Exception
                        '// Incompatible image format (eg. .ico) or file corrupted.
                    End Try

                    ' Tag holds the new row ID so the item can be matched to its database row. The
                    ' placeholder text is replaced by the title straight away.
                    objItem = New ListViewItem("Enter image name", ResourceImageIndex.Txt)
                    objItem.Tag = objInfRow.ID
                    imageFilesListView.Items.Add(objItem)
                    ' Label editing is enabled and BeginEdit is called so the user can rename the
                    ' new image at once. With several files, each new item takes the selection and
                    ' the edit from the one before it.
                    imageFilesListView.LabelEdit = True
                    imageFilesListView.SelectedItems.Clear()
                    objItem.Text = objInfRow.ImageTitle
                    objItem.Selected = True
                    objItem.BeginEdit()
                    'update the progress bar
                    '****************************************************************************************
                    clsProgressForm.UpdateText(intIdx + 1)
                    clsProgressForm.UpdateDiskSpaceRemaining()
                    ' The hint label for adding images is hidden once an image has been added.
                    lblAddImageFile.Visible = False
                    Me.Refresh()
                Catch ex As System.Threading.ThreadAbortException
                    Throw ex
                Catch ex As System.Exception
                    Throw ex
                Finally
                    ' The source image is disposed in Finally so its file is released even when
                    ' thumbnail creation failed. DoEvents lets the progress form and list view
                    ' repaint between files.
                    If (objBackupImg IsNot Nothing) Then
                        objBackupImg.Dispose()
                    End If
                    System.Windows.Forms.Application.DoEvents()
                End Try
            Next intIdx

            ' Once the loop ends, the record's images are reloaded through the data source
            ' service. Any failure here, including no service being returned, is ignored.
            Try
                Dim dt As ElvaRia.Data.Local.DirectLibraryDataSource = Me.GetService(Of ElvaRia.Data.Local.DirectLibraryDataSource)()
                dt.LoadImageFile(intRecordId)
            Catch ex As Exception
            End Try


        Catch ex As Threading.ThreadAbortException
            ' Thread aborts are rethrown instead of being logged like other errors.
            Throw ex
        Catch ex As Exception
            ' The fixed identifier passed to the logger marks where this failure came from.
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while adding image files.", "{E9802BAB-8FFB-4DB8-93BA-D093BB5AF52C}")
        Finally
            'dispose of the progress form if it has been initialized
            '**********************************************************************************
            If clsProgressForm IsNot Nothing Then clsProgressForm.Dispose()

            'dispose of the class instances
            '**********************************************************************************
            If objCalculator IsNot Nothing Then objCalculator.Dispose()
            If objFileCopier IsNot Nothing Then objFileCopier.Dispose()
            If objCrptString IsNot Nothing Then objCrptString.Dispose()
            If objImgInfPart IsNot Nothing Then objImgInfPart.Dispose()
            If objDatabase IsNot Nothing Then objDatabase.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Adds each path in chapterFileNames, in array order, as a chapter of the record whose ID is
    ''' in txtSelectedRecordId. For each file it reads the highest chapter number, inserts a row one
    ''' above it, looks up the new ID, propagates permissions, copies and encrypts the file under
    ''' Files\, and adds a list item. When removeFiles is True, the source file is deleted
    ''' afterwards. Errors are reported by message box and never thrown to the caller.
    ''' </summary>
    Public Sub AddTheseChapters(ByVal chapterFileNames() As String, ByVal removeFiles As Boolean)
        Dim connectionObject As OleDbConnection = Nothing
        Dim progressForm As VideoProgressBar = Nothing
        Try
            'Make sure form is on top
            Me.Focus()

            ' One connection is shared by every command and by the permission manager. It is
            ' opened and closed around each query instead of being held open.
            Dim elvaRiaDB As New Database

            ' acquire connection object
            connectionObject = elvaRiaDB.GetConnection

            ' create command to extract current number
            Me.Cursor = Cursors.WaitCursor

            lblAddChapter.Visible = False
            Me.BringToFront()

            Me.Cursor = Cursors.WaitCursor

            Dim intChapterNo As Integer = 0

            ' The progress form is created with the total file count and the first step, 1.
            progressForm = New VideoProgressBar(chapterFileNames.Length, intChapterNo + 1)
            progressForm.Show()
            progressForm.Refresh()
            progressForm.TopMost = True

            ' intChapterNo only indexes the input array. Chapter numbers come from the database,
            ' so chapters already on the record keep their numbers.
            While (intChapterNo < chapterFileNames.Length)

                progressForm.UpdateText(intChapterNo + 1)
                progressForm.UpdateDiskSpaceRemaining()

                System.Windows.Forms.Application.DoEvents()

                Dim chapterFileExtension As String = System.IO.Path.GetExtension(chapterFileNames(intChapterNo))

                ' Max returns one row holding a null when the record has no chapters. CInt then
                ' throws, and the Catch below turns that into chapter 1. An existing maximum of 4
                ' gives chapter 5.
                Dim strSql As String = "SELECT Max(ChapterNumber) as HighestChapterNumber FROM CV_VideoChapters WHERE VideoID = ?;"

                connectionObject.Open()

                Dim cmm1 As New OleDbCommand(strSql, connectionObject)

                cmm1.CommandTimeout = 30
                ' The record ID is parsed from the text box for every command. Non-numeric text
                ' throws, and the outer handler reports it.
                cmm1.Parameters.AddWithValue("@VideoID", CInt(txtSelectedRecordId.Text))

                Dim da1 As New OleDbDataAdapter

                da1.SelectCommand = cmm1

                Dim dset1 As New DataSet()
                da1.Fill(dset1, "Chapters")

                Dim chapterTable As DataTable = dset1.Tables("Chapters")
                Dim intChapterCount As Integer
                Try
                    intChapterCount = CInt(chapterTable.Rows(0)(0)) + 1
                Catch ex As Exception
                    intChapterCount = 1
                End Try
                dset1.Dispose()
                da1.Dispose()
                cmm1.Connection.Close()

                Dim fInfo As New System.IO.FileInfo(chapterFileNames(intChapterNo))
                ' The duration from DirectShowUtils is rounded to an Integer by Convert.ToInt32.
                ' It is stored as text in ChapterTime and formatted by TimeNotation for the list.
                Dim videoDuration As Integer = System.Convert.ToInt32(CaptureAndConvert.Utilities.DirectShowUtils.Instance.GetVideoFileDuration(CaptureAndConvert.ApplicationSource.Provider, chapterFileNames(intChapterNo)))
                Dim strChapterDuration As String = System.Convert.ToString(videoDuration)

                'Add chapter to database
                strSql = "INSERT INTO CV_VideoChapters (VideoID, ChapterTitle, ChapterNumber, ChapterTime, FileExtension, FileSize) " & _
                    "VALUES (?, ?, ?, ?, ?, ?);"

                StopVideoPlayer()

                Dim cmm2 As New OleDbCommand(strSql, connectionObject)
                ' OleDb binds ? placeholders by position, so parameters must be added in the
                ' column order of the INSERT; the @ names play no part in binding.
                cmm2.Parameters.AddWithValue("@VideoID", CInt(txtSelectedRecordId.Text))
                cmm2.Parameters.AddWithValue("@ChapterTitle", "Chapter " & intChapterCount)
                cmm2.Parameters.AddWithValue("@ChapterNumber", intChapterCount)
                cmm2.Parameters.AddWithValue("@ChapterTime", strChapterDuration)
                cmm2.Parameters.AddWithValue("@FileExtension", chapterFileExtension)
                ' CInt rounds the size quotient to the nearest whole number, with halves going to
                ' the even number. The image code uses truncating integer division instead.
                cmm2.Parameters.AddWithValue("@FileSize", CInt(fInfo.Length / Div_Kb))

                cmm2.Connection.Open()

                cmm2.ExecuteNonQuery()

                cmm2.Connection.Close()

                'Check out tag
                strSql = "SELECT ID FROM CV_VideoChapters WHERE VideoID = ? AND ChapterNumber = ?;"

                Dim cmm3 As New OleDbCommand(strSql, connectionObject)

                cmm3.CommandTimeout = 30
                cmm3.Parameters.AddWithValue("@VideoID", CInt(txtSelectedRecordId.Text))
                cmm3.Parameters.AddWithValue("@ChapterNumber", intChapterCount)

                Dim da3 As New OleDbDataAdapter

                da3.SelectCommand = cmm3

                Dim dset3 As New DataSet()
                da3.Fill(dset3, "ChapterID")

                Dim chapterIDTable As DataTable = dset3.Tables("ChapterID")

                Dim curr As DataRow() = chapterIDTable.Select()

                ' The first row of the result is used. If the lookup returned no row, this
                ' indexing throws and the outer handler reports the error.
                curr(0) = chapterIDTable.Rows(0)

                'update listview chapter item
                Dim listItem As ListViewItem = New ListViewItem("Enter chapter name", ChapterImageIndex.Txt)
                ' Tag starts as the ID text and is later replaced by the raw ID value, once the
                ' file has been stored.
                listItem.Tag = curr(0).Item("ID").ToString
                chaptersListView.Items.Add(listItem)

                cmm3.Connection.Close()

                ' Permissions are propagated from the parent CV_Videos record to the new chapter
                ' before its file is copied.
                Dim manager As New CalnoRex.AccessManager(connectionObject)
                manager.PropagatePermission("CV_Videos", CInt(txtSelectedRecordId.Text), "CV_VideoChapters", CInt(curr(0).Item("ID").ToString))

                'Delete file if exist
                If (System.IO.File.Exists((DataPath & "Files\" & curr(0).Item("ID") & chapterFileExtension))) Then
                    System.IO.File.SetAttributes((DataPath & "Files\" & curr(0).Item("ID") & chapterFileExtension), System.IO.FileAttributes.Normal)
                    System.IO.File.Delete((DataPath & "Files\" & curr(0).Item("ID") & chapterFileExtension))
                End If

                Dim binPath As String = DataPath & "Files\" & curr(0).Item("ID") & chapterFileExtension

                Try
                    ' The copy overwrites any existing file. Attributes are reset to Normal so a
                    ' read-only flag copied from the source cannot block later encryption or
                    ' deletion.
                    System.IO.File.Copy(chapterFileNames(intChapterNo), binPath, True)
                    System.IO.File.SetAttributes(binPath, System.IO.FileAttributes.Normal)
                Catch ex As UnauthorizedAccessException
                    MsgBox("The current user account does not have permission to write to ElvaRia video folder:" & vbCrLf & vbCrLf & DataPath & "Files\" & vbCrLf & vbCrLf & "Please ensure that the current user can read and write to this folder and then try again.", MsgBoxStyle.Exclamation, Me.Text)
                    ' Exit While skips the remaining files after the message. This chapter's row
                    ' and list item stay, and the code after the loop still closes the progress
                    ' form and the connection.
                    Exit While
                Catch ex As DirectoryNotFoundException
                    MsgBox("ElvaRia binary data directory could not be located at the following path:" & vbCrLf & vbCrLf & DataPath & "Files\" & vbCrLf & vbCrLf & "Please ensure that this folder can be accessed and then try again.", MsgBoxStyle.Exclamation, Me.Text)
                    Exit While
                Catch ex As FileNotFoundException
                    MsgBox("An error has occurred whilst trying to locate the following video file:" & vbCrLf & vbCrLf & ex.FileName, MsgBoxStyle.Exclamation, Me.Text)
                    Exit While
                Catch ex As System.IO.IOException
                    MsgBox(String.Format("An I/O error has occurred whilst transferring the compressed video to ElvaRia file system. Error: -1511{0}" & vbCrLf & "{1}{2}" & vbCrLf & "Please try again.{3}{4}For more information please visit {5}", vbCr, CvUiUtil.GetIOExcpetionDesription(chapterFileNames(intChapterNo), binPath, ex, "video"), vbCr, vbCr, vbCr, ElvaRia.Resources.HelpSupport), MsgBoxStyle.Critical, Me.Text)
                    Exit While
                Catch ex As Exception
                    MsgBox(String.Format("An error has occurred whilst copying the video chapter to your file system. Error: -1511{0}{1}Please restart ElvaRia Publisher and try again.{2}" & vbCrLf & "{3}{4}" & vbCrLf & "For more information please visit {5}", vbCr, vbCr, vbCr, CvUiUtil.GetIOExcpetionDesription(chapterFileNames(intChapterNo), binPath, ex, "video"), vbCr, ElvaRia.Resources.HelpSupport), MsgBoxStyle.Critical, Me.Text)
                    Exit While
                End Try

                ' The stored chapter file is encrypted in place at the same path as binPath.
                Dim objEncryption As New Encryption
                objEncryption.EncryptFile(DataPath & "Files\" & curr(0).Item("ID") & chapterFileExtension)

                chaptersListView.LabelEdit = True
                ' The last list item is the one added in this pass. Its Tag, text and duration
                ' subitem are set only after the file has been stored.
                chaptersListView.Items(chaptersListView.Items.Count - 1).Tag = curr(0).Item("ID")
                chaptersListView.Items(chaptersListView.Items.Count - 1).Text = "Chapter " & intChapterCount
                chaptersListView.Items(chaptersListView.Items.Count - 1).SubItems.Add(TimeNotation(videoDuration))
                chaptersListView.Items(chaptersListView.Items.Count - 1).Selected = True

                Me.Refresh()

                'Remove orignal file
                '*******************************************************************************************************
                If removeFiles Then
                    If System.IO.File.Exists(chapterFileNames(intChapterNo)) Then
                        System.IO.File.SetAttributes(chapterFileNames(intChapterNo), System.IO.FileAttributes.Normal)
                        Try
                            System.IO.File.Delete(chapterFileNames(intChapterNo))
                        Catch exp As Exception
                        End Try
                        GC.Collect()
                    End If
                End If
                '*********************************************************************************************************

                intChapterNo += 1

                System.Windows.Forms.Application.DoEvents()

            End While

            ' progressForm is set to Nothing so the Finally block does not close it a second time.
            progressForm.Close()
            progressForm = Nothing
            Me.Cursor = Cursors.Default
            connectionObject.Close()
            connectionObject.Dispose()
        Catch ex As Exception
            ' Any failure outside the copy handlers ends the batch here with error code -1510.
            ' Chapters already added stay in place.
            MsgBox(String.Format("An error has occurred whilst adding a chapter to ElvaRia. Error: -1510{0}" & vbCrLf & "Error: {1}{2}" & vbCrLf & "Please restart ElvaRia Publisher and try again.{3}{4}" & vbCrLf & "For more information please visit {5}", _
                vbCr, ex.Message, vbCr, vbCr, vbCr, ElvaRia.Resources.HelpSupport), MsgBoxStyle.Critical, Me.Text)
        Finally
            If progressForm IsNot Nothing Then progressForm.Close()
            If connectionObject IsNot Nothing Then connectionObject.Dispose()
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#Region "Remove Chapter"

    ''' <summary>
    ''' Uses RemoveClkChapters on the video chapter list when _browsingObject is a CommonFolder.CLK,
    ''' and RemoveChapter(False) otherwise.
    ''' </summary>
    Private Sub RemoveChapterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles removeChapterButton.Click
        If (TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK) Then
            RemoveClkChapters(chaptersListView)
        Else
            RemoveChapter(False)
        End If
    End Sub

    ''' <summary>
    ''' Same routing for the audio chapter list: RemoveClkChapters for a CommonFolder.CLK, otherwise
    ''' AudioRemoveChapter.
    ''' </summary>
    Private Sub AudioRemoveChapterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles audioRemoveChapterButton.Click
        If (TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK) Then
            RemoveClkChapters(audioChaptersListView)
        Else
            AudioRemoveChapter()
        End If
    End Sub

    Private Sub ImageRemoveFileButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles imageRemoveFileButton.Click
        ImageRemoveFile()
    End Sub


    ''' <summary>
    ''' Only the first selected episode is removed. Its Tag is indexed, and element 0 is converted
    ''' to the episode ID passed to RemoveEpisode. When the list becomes empty, the hint label for
    ''' adding episodes is shown again.
    ''' </summary>
    Private Sub RemovePodcastButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnPodcastDelete.Click
        If podcastEpisodeListView.SelectedItems.Count() > 0 Then
            Dim podcastCacheDirectory As String = Application.StartupPath & "\PodcastManagerCache\"
            Dim pdManager As New DalneZo.PodcastChannelManager(LibraryDatabasePath, podcastCacheDirectory)
            pdManager.RemoveEpisode(CInt(podcastEpisodeListView.SelectedItems(0).Tag(0)))
            podcastEpisodeListView.Items.Remove(podcastEpisodeListView.SelectedItems(0))
            If podcastEpisodeListView.Items.Count = 0 Then podcastAddEpisodeLabel.Visible = True
        End If
    End Sub

#End Region

#Region " Remove file menu items & right click actions "

    ''' <summary>
    ''' Repeats the remove button's routing, so the context menu and the button behave the same way.
    ''' </summary>
    Private Sub DeleteChapterMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteChapterMenuItem.Click
        If (TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK) Then
            RemoveClkChapters(chaptersListView)
        Else
            RemoveChapter(False)
        End If
    End Sub

    ''' <summary>
    ''' This overload has the event signature but no Handles clause, so it runs only when attached
    ''' as a handler. It routes the same way as the audio remove button.
    ''' </summary>
    Private Sub AudioRemoveChapter(ByVal sender As Object, ByVal e As System.EventArgs)
        If (TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK) Then
            RemoveClkChapters(audioChaptersListView)
        Else
            AudioRemoveChapter()
        End If
    End Sub

    Private Sub ImageRemoveFile(ByVal sender As Object, ByVal e As System.EventArgs)
        ImageRemoveFile()
    End Sub

    ''' <summary>
    ''' With nothing selected, SelectedItems(0) throws; the error is logged and no rename starts.
    ''' </summary>
    Private Sub RenameChapter(ByVal sender As Object, ByVal e As System.EventArgs) Handles RenameChapterMenuItem.Click
        Try
            chaptersListView.SelectedItems(0).BeginEdit()
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{21F0EDB5-2BCB-4520-91BA-9F59E35FFCFA}")
        End Try
    End Sub

    ''' <summary>
    ''' Starts editing the first selected audio chapter. With no selection, the failure is logged
    ''' instead.
    ''' </summary>
    Private Sub AudioRenameChapter(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            audioChaptersListView.SelectedItems(0).BeginEdit()
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{856B04C1-03FE-471C-846F-311DCE0BC1B6}")
        End Try
    End Sub

    ''' <summary>
    ''' Starts editing the first selected image file, logging the failure when nothing is selected.
    ''' </summary>
    Private Sub ImageRenameFile(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            imageFilesListView.SelectedItems(0).BeginEdit()
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{6C68CB42-58B7-4782-BF73-FFD68A5C4373}")
        End Try
    End Sub

    ''' <summary>
    ''' Starts editing the first selected video resource. An empty selection is logged, not shown.
    ''' </summary>
    Private Sub RenameResource(ByVal sender As Object, ByVal e As System.EventArgs) Handles RenameResurceMenuItem.Click
        Try
            videoResourcesListView.SelectedItems(0).BeginEdit()
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{AAFCED5D-4F54-4052-AFE0-883D4673A956}")
        End Try
    End Sub

    Private Sub AudioRenameResource(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            audioResourcesListView.SelectedItems(0).BeginEdit()
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{09BEADE9-119D-4769-9F14-55C476742498}")
        End Try
    End Sub

    ''' <summary>
    ''' Image resources follow the same pattern: edit the first selected item, or log when there is
    ''' none.
    ''' </summary>
    Private Sub ImageRenameResource(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            imageResourcesListView.SelectedItems(0).BeginEdit()
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{437E6B57-1548-4352-892A-A725CC856A5D}")
        End Try
    End Sub

    Private Sub LORenameResource(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            loResourcesListView.SelectedItems(0).BeginEdit()
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{626D9EA7-37B6-4785-9A45-9857957D5094}")
        End Try
    End Sub

    ''' <summary>
    ''' Podcast resources follow the same pattern, each handler logging with its own fixed
    ''' identifier.
    ''' </summary>
    Private Sub PodcastRenameResource(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            podcastResourceListView.SelectedItems(0).BeginEdit()
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{2896348C-A082-46BE-8638-EE93E7063163}")
        End Try
    End Sub

#End Region 'Remove file menu items & right click actions " 

#End Region 'Methods 

End Class

Imports System.Collections.Concurrent
Imports System.Data.OleDb
Imports System.IO
Imports System.Threading
Imports System.Xml
Imports CaptureAndConvert.Utilities

Imports ElvaRia.Data.Local
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Extensions
Imports ElvaRia.Upload.Forms.ViewModels
Imports ElvaRia.Upload.Forms.Views
Imports FenviNor

''' <summary>
''' Imports a packaged video into the local library on a thread-pool thread: it loads the package,
''' reads its embedded XML into a DataSet, creates a CV_Videos record, then adds chapters, subtitles
''' and resources and copies each packaged file into the data folder. CopyRecordMainInfo runs first
''' because it sets NewRecordID, which every later insert, file name and permission call uses.
''' Progress entries are registered by key in CreateMainDisplayer and fetched with the same keys by
''' the copy methods, while a progress window bound to viewModel runs on the UI thread. The work
''' ends by raising ImportCompleted with a new TreeNode, or ImportAborted with the exception.
''' </summary>
Friend Class CVPackageImporterAsync
    Implements IServiceProvider

    ''' <summary>
    ''' Child container built over the constructor's provider; lookups it cannot answer fall through
    ''' to that parent provider, which is where this class gets its data source, temp-file
    ''' controller and crypto service.
    ''' </summary>
    Dim services As System.ComponentModel.Design.ServiceContainer

    ''' <summary>
    ''' Returns Nothing when no container exists; otherwise the container answers, falling back to
    ''' its parent provider.
    ''' </summary>
    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
        If Me.services Is Nothing Then
            Return Nothing
        Else
            Return Me.services.GetService(serviceType)
        End If
    End Function

    ''' <summary>
    ''' Chunk size in bytes (64 KiB) for CopyFileByBuffer; a file is copied in pieces of this size
    ''' so progress can be reported after each piece.
    ''' </summary>
    Private Const MAX_DATA_BUFFER_READ As Long = 65536
    Private appPath As String = Application.StartupPath & "\"
    ''' <summary>
    ''' Library data folder with a trailing backslash added; CopyRecordMainInfo trims trailing
    ''' backslashes again before building the cover image path, so that path never gets a doubled
    ''' separator.
    ''' </summary>
    Private dataPath As String =
            LibraryMain.DataPath & "\"

    ''' <summary>
    ''' Tree node for the imported record; stays Nothing until the import finishes and is built on
    ''' the UI thread just before ImportCompleted is raised.
    ''' </summary>
    Private newNode As TreeNode

    ''' <summary>
    ''' Latch set by GetDiskSpace when WMI reports the data drive as not found; once set, later
    ''' local disk queries return 0 without asking WMI again for the life of this instance.
    ''' </summary>
    Private stopGettingDiskInfo As Boolean

    ''' <summary>
    ''' Progress view model for the current import, created after the main record is written; the
    ''' chapter and resource loops write the free disk space into it before each copy.
    ''' </summary>
    Private viewModel As LibraryTraditionalProgressViewModel

    ''' <summary>
    ''' Package being imported; set at the start of the worker and cleared in its Finally block, so
    ''' TerminateTranscoding only acts while an import is running.
    ''' </summary>
    Dim CVMovieFile As CVPackageFile = Nothing

    ''' <summary>
    ''' Raised on the thread-pool thread with the failing exception, so handlers that touch UI must
    ''' marshal to the UI thread themselves.
    ''' </summary>
    Public Event ImportAborted As EventHandler(Of ProcessAbortedEventArgs)
    ''' <summary>
    ''' Raised through UiInvokeExtension.Dispatch after the record and its files are in place.
    ''' </summary>
    Public Event ImportCompleted As EventHandler(Of ImportCompletedEventArgs)

    Public Property PatchFileList As List(Of String)
    ''' <summary>
    ''' Path of the package to import; must be set before CopyElvaRiaFilesAsync is called, since the
    ''' worker reads it for loading and again for the series, tag and cache updates.
    ''' </summary>
    Public Property FileName As String
    ''' <summary>
    ''' Node under which the record is imported; its Tag is read as the category ID for the new
    ''' record and for permission propagation, and the node is returned as ParentNode in
    ''' ImportCompleted.
    ''' </summary>
    Public Property SelectedNode As TreeNode
    ''' <summary>
    ''' ID of the CV_Videos row created by CopyRecordMainInfo; every chapter, resource, cover image
    ''' and cache update in the same import keys on it.
    ''' </summary>
    Public Property NewRecordID As Integer
    ''' <summary>
    ''' Title read from the package's VideoDetails row, or empty if absent; used as the new tree
    ''' node's text.
    ''' </summary>
    Public Property NewRecordTitle As String

    Protected Overridable Sub OnImportAborted(e As ProcessAbortedEventArgs)
        RaiseEvent ImportAborted(Me, e)
    End Sub

    Protected Overridable Sub OnImportCompleted(e As ImportCompletedEventArgs)
        RaiseEvent ImportCompleted(Me, e)
    End Sub

    ''' <summary>
    ''' Payload of ImportCompleted: the created record's ID, the tree node made for it, and the node
    ''' it should be placed under.
    ''' </summary>
    Public Class ImportCompletedEventArgs
        Inherits EventArgs

        Public Property RecordId As Integer
        Public Property NewNode As TreeNode
        Public Property ParentNode As TreeNode
    End Class

    ''' <summary>
    ''' The container wraps the given provider, so services registered higher up are reachable
    ''' through GetService.
    ''' </summary>
    Public Sub New(ByVal parentProvider As IServiceProvider)
        Me.services = New System.ComponentModel.Design.ServiceContainer(parentProvider)
    End Sub

    ''' <summary>
    ''' Returns Nothing until an import has completed.
    ''' </summary>
    Public Function GetNewNode() As TreeNode
        Return Me.newNode
    End Function

    ''' <summary>
    ''' Queues the whole import on the thread pool and returns immediately; results arrive only
    ''' through ImportCompleted or ImportAborted.
    ''' </summary>
    Public Sub CopyElvaRiaFilesAsync()
        ThreadPool.QueueUserWorkItem(Sub()
                                         Try
                                             ' One connection from Database is passed to every
                                             ' copy step, so all inserts and updates of this
                                             ' import go through it.
                                             Dim db As New Database
                                             Dim conn As OleDbConnection = db.GetConnection

                                             ' Read a clk package
                                             Dim dsLib As New DataSet

                                             ' Passing Me lets the package file reach this
                                             ' instance's services.
                                             CVMovieFile = New CVPackageFile(Me)
                                             Dim DirectLibraryDataSource =
                                                    Me.GetService(Of ElvaRia.Data.Local.DirectLibraryDataSource)()
                                             ' Only loading, XML reading and the main record fall
                                             ' under these handlers; failures here show a message
                                             ' and are rethrown to the outer handler, which raises
                                             ' ImportAborted.
                                             Try
                                                 CVMovieFile.LoadFile(Me.FileName)

                                                 'Copy main database information
                                                 Dim reader As XmlReader =
                                                         XmlReader.Create(New StreamReader(CVMovieFile.GetXMLFile()))
                                                 ' ReadXml infers tables from the package XML; later
                                                 ' steps look up VideoDetails, VideoChapters,
                                                 ' VideoChapterSubtitles and Resources by name and
                                                 ' treat any that are absent as empty.
                                                 dsLib.ReadXml(reader)
                                                 CopyRecordMainInfo(CVMovieFile, dsLib, conn)
                                             Catch exOleDb As OleDbException
                                                 MessageBox.Show("Cannot copy video information to database. " &
                                                                 "Please make sure the database is accessible." &
                                                                 String.Format("{0}{0}Error: {1}", vbCrLf, exOleDb.Message),
                                                                 "ElvaRia Publisher",
                                                                 MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                 Throw exOleDb
                                             Catch ex As Exception
                                                 ' The general-case message is shown through
                                                 ' UiInvokeExtension.Dispatch so the dialog is
                                                 ' created on the UI thread.
                                                 UiInvokeExtension.Dispatch(Sub()
                                                                                MessageBox.Show("Cannot copy video information to database." &
                                                                                                String.Format("{0}{0}Error: {1}", vbCrLf, ex.Message),
                                                                                                "ElvaRia Publisher",
                                                                                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                                            End Sub)
                                                 Throw ex
                                             End Try

                                             ' The displayer must be built after the DataSet is
                                             ' filled, since it registers one entry per chapter,
                                             ' subtitle and resource row found there.
                                             Dim displayer = CreateMainDisplayer(dsLib, CVMovieFile)

                                             Me.viewModel =
                                                 New LibraryTraditionalProgressViewModel With {
                                                     .MainMessage = "Importing package...",
                                                     .Progress = 0,
                                                     .ProgressMessage = "",
                                                     .Title = "Importing package"
                                                 }
                                             Me.viewModel.SetProgressDisplayer(displayer)
                                             Dim progressView As LibraryTraditionalProgressView = Nothing
                                             ' The view is created and shown on the UI thread;
                                             ' progressView is captured so it can be disposed the
                                             ' same way after the copies.
                                             UiInvokeExtension.Dispatch(Sub()
                                                                            progressView =
                                                                                New LibraryTraditionalProgressView With
                                                                                    {.ShowInTaskbar = True,
                                                                                    .TopMost = False,
                                                                                    .ViewModel = Me.viewModel}
                                                                            progressView.Show()
                                                                        End Sub)

                                             'Copy Chapter Information
                                             Me.CopyRecordChapterInfo(CVMovieFile, dsLib, conn, displayer)

                                             ' Copy resource information
                                             Me.CopyRecordResourceInfo(CVMovieFile, dsLib, conn, displayer)

                                             ' Closed once chapters and resources are copied; the
                                             ' series, tag and cache updates below run without a
                                             ' progress window.
                                             UiInvokeExtension.Dispatch(Sub() progressView.Dispose())
                                             ' Failures in these follow-up updates are only
                                             ' written to the console and do not abort the import,
                                             ' so the record and files stay in place.
                                             Try
                                                 LibraryMain.UpdateRecordSeriesAndTagInfo(NewRecordID, Me.FileName)

                                                 LibraryMain.UpdateRecordCacheData(NewRecordID, Me.FileName)
                                                 DirectLibraryDataSource.LoadRecordContent(NewRecordID, FenviNor.ClkPackage.ObjectType.Video)
                                             Catch ex As Exception
                                                 Console.WriteLine(ex.ToString())
                                             End Try

                                             ' The completion node and event are produced on the
                                             ' UI thread; an exception from a handler is logged
                                             ' here and does not turn into ImportAborted.
                                             UiInvokeExtension.Dispatch(Sub()
                                                                            Try
                                                                                ' Tag carries the new record ID and the text the
                                                                                ' imported title.
                                                                                newNode = New TreeNode With {
                                                                                    .ImageIndex = 0,
                                                                                    .SelectedImageIndex = 0,
                                                                                    .Text = NewRecordTitle,
                                                                                    .Tag = NewRecordID
                                                                                }
                                                                                Me.OnImportCompleted(New ImportCompletedEventArgs With {
                                                                                    .NewNode = newNode,
                                                                                    .ParentNode = SelectedNode,
                                                                                    .RecordId = NewRecordID
                                                                                })
                                                                            Catch ex As Exception
                                                                                GeneralLog.RecordMessage(ex, Nothing, "{02AF0EDE-292E-477A-A85F-90B0E7D1EEB2}")
                                                                            End Try
                                                                        End Sub)
                                         Catch exAbort As Exception
                                             ' Any exception that escaped the steps above,
                                             ' including those rethrown by the copy methods after
                                             ' their message boxes, ends here.
                                             Me.OnImportAborted(New ProcessAbortedEventArgs(exAbort))
                                         Finally
                                             ' Cleared on every path so TerminateTranscoding has
                                             ' nothing to stop after the worker ends.
                                             Me.CVMovieFile = Nothing
                                         End Try
                                     End Sub)
    End Sub

    ''' <summary>
    ''' Can be called from another thread while an import runs; it forwards to the package's
    ''' StopTranscoding and does nothing when no import is in progress.
    ''' </summary>
    Public Sub TerminateTranscoding()
        If Me.CVMovieFile IsNot Nothing Then
            Me.CVMovieFile.StopTranscoding()
        End If
    End Sub

    ''' <summary>
    ''' Builds one progress entry per packaged file the import will touch, keyed by a prefix plus
    ''' the file name as written in the XML; CopyRecordChapterInfo, UpdateSubtitle and
    ''' CopyRecordResourceInfo look the entries up with the same strings, so a key changed here must
    ''' change there too.
    ''' </summary>
    Private Function CreateMainDisplayer(ByVal dsLib As DataSet, ByVal ctrlPkg As CVPackageFile) As MultipleDataProcessDisplayer

        Dim mainDisplayer As New MultipleDataProcessDisplayer

        If dsLib.Tables.Contains("VideoChapters") Then

            For Each row As DataRow In dsLib.Tables("VideoChapters").Rows
                Dim fileName As String = CStr(row("ChapterFile"))
                Dim chapterPackFileInfo As CVPackagedFileInfo = ctrlPkg.FindFile(fileName)

                ' TotalData is the packaged length, so progress for an entry is measured against
                ' the file's size inside the package.
                Dim extractDisplayer =
                        New SingleDataProcessDisplayer With {
                            .TotalData = chapterPackFileInfo.Length
                        }
                mainDisplayer.AddDisplayer("chapter_extract_" & fileName, extractDisplayer)
                mainDisplayer.AddDisplayer("chapter_import_" & fileName,
                                           New SingleProgressDisplayer)
                ' Only chapters whose extension is .mp4, in any letter case, get an extra
                ' conversion entry, e.g. "1.MP4" gets "chapter_conversion_mp4_1.MP4".
                If System.IO.Path.GetExtension(fileName).ToLower() = ".mp4" Then
                    mainDisplayer.AddDisplayer("chapter_conversion_mp4_" & fileName,
                                               New SingleProgressDisplayer)
                End If
            Next
        End If

        If dsLib.Tables.Contains("VideoChapterSubtitles") Then
            For Each row As DataRow In dsLib.Tables("VideoChapterSubtitles").Rows
                Dim fileName As String = CStr(row("SubtitleFile"))
                Dim subtitlePackFileInfo As CVPackagedFileInfo = ctrlPkg.FindFile(fileName)
                Dim subtitleDisplayer As New SingleDataProcessDisplayer With
                {
                    .TotalData = subtitlePackFileInfo.Length
                }
                mainDisplayer.AddDisplayer("chapter_subtitle_" & fileName, subtitleDisplayer)
            Next
        End If

        If dsLib.Tables.Contains("Resources") Then
            For Each row As DataRow In dsLib.Tables("Resources").Rows
                Dim fileName As String = CStr(row("Filename"))
                Dim resourcePackFileInfo As CVPackagedFileInfo = ctrlPkg.FindFile(fileName)
                ' Resources not present in the package get no entry; CopyRecordResourceInfo skips
                ' the same rows, so it never asks for a missing key.
                If resourcePackFileInfo IsNot Nothing Then
                    Dim resourceDisplayer As New SingleDataProcessDisplayer With
                {
                    .TotalData = resourcePackFileInfo.Length
                }

                    mainDisplayer.AddDisplayer("resource_" & fileName, resourceDisplayer)
                End If
            Next
        End If

        Return mainDisplayer
    End Function

    ''' <summary>
    ''' Creates the CV_Videos row from the first VideoDetails row and sets NewRecordID and
    ''' NewRecordTitle; any exception is logged and rethrown so the caller aborts the import.
    ''' </summary>
    Private Sub CopyRecordMainInfo(ByVal ctrlPkg As CVPackageFile, ByVal dsClk As DataSet, ByVal dbConn As OleDbConnection)
        Dim strQuery As String = Nothing
        Dim newCoverImage As String = Nothing
        Dim coverImageTargetLocation As String = Nothing
        Try
            ' A package without VideoDetails, or with an empty table, is rejected before anything
            ' is written to the database.
            If Not dsClk.Tables.Contains("VideoDetails") Then
                Throw New Exception("No video data found in the clk file. The file may have been corrupted.")
            End If
            Dim dt As DataTable = dsClk.Tables("VideoDetails")
            If dt.Rows.Count <= 0 Then
                Throw New Exception("No video details found in the clk file. The file may have been corrupted.")
            End If
            Dim row As DataRow = dt.Rows(0)

            'Insert a placeholder record in CV_Videos
            strQuery = "INSERT INTO CV_Videos (VideoTitle, CoverImageFile, ObjectTypeID, Attributes) VALUES " _
                & "('-1','-1', 1, 1);"
            ' The row is inserted with '-1' placeholders first so its autonumber ID can be found
            ' and used for the cover image file name before the real values are written.
            Database.ExecuteNonQuery(strQuery, dbConn)

            'Get new record ID
            strQuery = "SELECT ID FROM CV_Videos WHERE  " _
                & "VideoTitle = '-1' AND CoverImageFile = '-1' ORDER BY ID DESC;"
            ' Descending ID order puts the most recent placeholder first, so the row just inserted
            ' is the one read back.
            NewRecordID = Database.ExecuteScalar(Of Integer)(strQuery, dbConn)
            Try
                NewRecordTitle = Convert.ToString(row("VideoTitle"))
            Catch
                NewRecordTitle = String.Empty
            End Try

            'Get the location and home status of the new video
            Dim newVideoLocation As Integer = 0
            Try
                ' A Tag that is Nothing or not numeric leaves the location at 0, which skips the
                ' folder lookup below and stores CategoryID 0.
                newVideoLocation = CInt(SelectedNode.Tag)
            Catch
            End Try
            Dim newVideoHomeStatus As Integer = 0

            If newVideoLocation > 0 Then
                Try
                    strQuery = String.Format("SELECT HomeStatus FROM CV_Categories WHERE ID={0};",
                                             newVideoLocation)
                    Dim folderHomeStatus As Integer =
                        Database.ExecuteScalar(Of Integer)(strQuery, dbConn)
                    ' Only the lowest bit of the folder's HomeStatus is inherited: a folder value
                    ' of 3 gives the video 1, a value of 2 gives 0.
                    If (folderHomeStatus And 1) > 0 Then
                        newVideoHomeStatus = 1
                    End If
                Catch ex As Exception
                    ' A failed lookup is logged and the video keeps HomeStatus 0.
                    GeneralLog.RecordMessage(ex, Nothing, "{8F1E33FF-DBDC-4972-82B6-B456BFE3D574}")
                End Try
            End If

            'propagate permission from categories to folder records
            Dim accessMgr As New CalnoRex.AccessManager(dbConn)
            ' Copies the category's permissions to the new video; the Tag is converted directly
            ' here, so a Tag that cannot become an Integer ends the method through the outer
            ' handler.
            accessMgr.PropagatePermission("CV_Categories", CType(SelectedNode.Tag, Integer),
                                          "CV_Videos", NewRecordID)

            'Save new cover image file
            Try
                ' The CoverImage value names a file inside the package; an absent column leaves it
                ' empty and no cover is copied.
                newCoverImage = Convert.ToString(row("CoverImage"))
            Catch
            End Try
            If Not String.IsNullOrEmpty(newCoverImage) Then
                ' Target is the CoverImages folder under the data path, named by record ID plus
                ' the packaged extension: ID 12 with "cover.jpg" gives ...\CoverImages\12.jpg.
                coverImageTargetLocation = String.Format("{0}\{1}{2}{3}", dataPath.TrimEnd("\"c),
                                                         "CoverImages\", NewRecordID, System.IO.Path.GetExtension(newCoverImage))
                ' Resetting attributes to Normal lets an existing read-only file at that path be
                ' overwritten by the copy.
                If IO.File.Exists(coverImageTargetLocation) Then
                    IO.File.SetAttributes(coverImageTargetLocation, IO.FileAttributes.Normal)
                End If
                ctrlPkg.Copy(newCoverImage, coverImageTargetLocation, Nothing)
            End If

            Dim title As String = String.Empty
            Try
                ' Each text value has single quotes doubled because it is embedded in a quoted SQL
                ' literal; a column missing from the row leaves the value empty.
                title = Replace(row("VideoTitle").ToString(), "'", "''")
            Catch
            End Try

            Dim coverImage As String = String.Empty
            Try
                ' CoverImageFile is set only when the cover had an extension and the copy left a
                ' file at the target, and it stores just the file name, such as "12.jpg".
                If Not String.IsNullOrEmpty(newCoverImage) AndAlso Not String.IsNullOrEmpty(System.IO.Path.GetExtension(newCoverImage)) AndAlso
                        System.IO.File.Exists(coverImageTargetLocation) Then
                    coverImage = Replace(NewRecordID &
                                         System.IO.Path.GetExtension(row("CoverImage").ToString()), "'", "''")
                End If
            Catch
            End Try

            Dim duration As String = String.Empty
            Try
                duration = Replace(row("Duration").ToString(), "'", "''")
            Catch
            End Try

            Dim year As String = String.Empty
            Try
                year = Replace(row("ProdYear").ToString(), "'", "''")
            Catch
            End Try

            Dim producer As String = String.Empty
            Try
                producer = Replace(row("Producer").ToString(), "'", "''")
            Catch
            End Try

            Dim itemCode As String = String.Empty
            Try
                itemCode = Replace(row("ItemCode").ToString(), "'", "''")
            Catch
            End Try

            Dim distributor As String = String.Empty
            Try
                distributor = Replace(row("Distributor").ToString(), "'", "''")
            Catch

            End Try

            Dim description As String = String.Empty
            Try
                description = Replace(row("Description").ToString(), "'", "''")
                If Not String.IsNullOrEmpty(description) Then
                    ' Non-empty descriptions pass through FormatLineBreak before storage.
                    description = description.FormatLineBreak()
                End If
            Catch
            End Try

            Dim level As String = String.Empty
            Try
                level = Replace(row("Level").ToString(), "'", "''")
            Catch
            End Try

            Dim tempLocationRef As String = String.Empty
            Try
                ' Rnd() returns values in [0,1), so the first factor is normally between 2 and 11.
                ' Worked example: Rnd() 0.42 times 10 rounds up to 5, plus 1 gives 6; with record
                ' ID 12 this stores 6 × 12 × 8379 = 603288 as text.
                tempLocationRef = CStr(CLng(Math.Ceiling(Rnd() * 10) + 1) * NewRecordID * 8379)
            Catch
            End Try

            ' One UPDATE replaces the placeholders with the package values; [Exists] is bracketed
            ' because EXISTS is an SQL keyword and is set to 0, and CategoryID and HomeStatus come
            ' from the selected node.
            strQuery = String.Format("UPDATE CV_Videos SET VideoTitle ='{0}', CoverImageFile = " _
                                     & "'{1}', Duration ='{2}', ProdYear ='{3}', Producer ='{4}', " _
                                     & "ItemCode ='{5}', Distributor ='{6}', Description ='{7}', " _
                                     & "GradeLevel ='{8}', [Exists] = 0, LocationRef = '{9}', " _
                                     & "CategoryID ={10}, HomeStatus={11} WHERE ID ={12};",
                                     title, coverImage, duration,
                                     year, producer, itemCode, distributor,
                                     description, level, tempLocationRef, newVideoLocation, newVideoHomeStatus, NewRecordID)
            Database.ExecuteNonQuery(strQuery, dbConn)

            Try
                ' Source, Publisher, IntendedAudienceValue and AudienceRatingID are optional
                ' columns, each written in its own statement whose failure is ignored, so a
                ' package lacking them, or holding a bad value, still imports.
                If (row.Table.Columns.Contains("Source") AndAlso Not TypeOf (row("Source")) Is DBNull) Then
                    strQuery = String.Format("UPDATE CV_Videos SET Source ='{0}' WHERE ID = {1};",
                                             Replace(CStr(row("Source")), "'", "''"), NewRecordID)
                    Database.ExecuteNonQuery(strQuery, dbConn)
                End If
            Catch
                'ignore this error
            End Try

            Try
                If (row.Table.Columns.Contains("Publisher") AndAlso Not TypeOf (row("Publisher")) Is DBNull) Then
                    strQuery = String.Format("UPDATE CV_Videos SET [Publisher] ='{0}' WHERE ID = {1};",
                                             Replace(CStr(row("Publisher")), "'", "''"), NewRecordID)
                    Database.ExecuteNonQuery(strQuery, dbConn)
                End If
            Catch
                'ignore this error
            End Try


            Try
                If (row.Table.Columns.Contains("IntendedAudienceValue") AndAlso Not TypeOf (row("IntendedAudienceValue")) Is DBNull) Then
                    ' The value is forced through CInt, so a non-numeric entry throws and is
                    ' skipped by the empty handler.
                    strQuery = String.Format("UPDATE CV_Videos SET [IntendedAudienceValue] ='{0}' WHERE ID={1};",
                                             Replace(CStr(CInt(row("IntendedAudienceValue"))), "'", "''"), NewRecordID)
                    Database.ExecuteNonQuery(strQuery, dbConn)
                End If
            Catch
                'ignore this error
            End Try
            Try
                If (row.Table.Columns.Contains("AudienceRatingID") AndAlso Not TypeOf (row("AudienceRatingID")) Is DBNull) Then
                    strQuery = String.Format("UPDATE CV_Videos SET [AudienceRatingID] ='{0}' WHERE ID={1};",
                                             Replace(CStr(CInt(row("AudienceRatingID"))), "'", "''"), NewRecordID)
                    Database.ExecuteNonQuery(strQuery, dbConn)
                End If
            Catch
                'ignore this error
            End Try
        Catch ex As Exception
            ' Logged and rethrown unchanged so the caller's OleDbException or general handler
            ' picks it up by type.
            GeneralLog.RecordMessage(ex, Nothing, "{4A1866C6-A73B-4708-AE39-AD92BD723744}")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Adds each VideoChapters row as a CV_VideoChapters row, extracts the chapter's file to a temp
    ''' file, fills duration, subtitle, size, permission and checksum, and copies the file into the
    ''' library; a package with no chapter table adds nothing.
    ''' </summary>
    Private Sub CopyRecordChapterInfo(ByVal ctrlPkg As CVPackageFile, ByVal dsClk As DataSet,
                                      ByVal dbConn As OleDbConnection, ByVal mainDisplayer As MultipleDataProcessDisplayer)
        Dim chapterTable As DataTable = Nothing
        Dim subtitleTable As DataTable = Nothing

        Dim extractedTempFile As String = Nothing

        Try
            If dsClk.Tables.Contains("VideoChapters") Then
                chapterTable = dsClk.Tables("VideoChapters")
            End If
            If dsClk.Tables.Contains("VideoChapterSubtitles") Then
                subtitleTable = dsClk.Tables("VideoChapterSubtitles")
            End If

            If chapterTable Is Nothing Then
                Exit Sub
            End If

            ' The temp-file controller comes from the service chain; each extracted chapter gets a
            ' fresh temp file with the chapter's extension.
            Dim tempFileCtrl As CvTempFileController = Me.GetService(Of CvTempFileController)()

            Try
                ' Rows are taken in table order, and the loop index gives the chapter order: the
                ' first row is chapter 1.
                Dim rows As DataRow() = chapterTable.Select()
                For i As Integer = 0 To rows.Length - 1
                    Dim row As DataRow = rows(i)
                    'Set chapter information
                    Dim chapterId As Integer
                    ' Holds the video record ID, not a chapter count; it is passed as the recordId
                    ' of AddChapterToDatabase and UpdatePermission.
                    Dim chapterNumber As Integer = NewRecordID
                    Dim chapterOrder As Integer = i + 1
                    Dim chapterFileName As String = CStr(row("ChapterFile"))
                    Dim chapterTitle As String = CStr(row("ChapterTitle"))
                    Dim extension As String = IO.Path.GetExtension(chapterFileName).ToLower()

                    Dim extractDisplayer As ElvaRia.Upload.Components.IProgressDisplayer =
                            mainDisplayer.GetDisplayer("chapter_extract_" & chapterFileName)
                    Dim extractionTitle As String = "Chapter " & chapterOrder

                    extractDisplayer.Message = "Adding Chapter " & chapterOrder & " to database..."
                    ' The chapter row is inserted before any file work because its ID names the
                    ' library and subtitle files.
                    chapterId =
                        AddChapterToDatabase(dbConn, chapterNumber, chapterOrder, chapterTitle, extension)

                    viewModel.EmptySpace = GetDiskSpace()
                    extractedTempFile = tempFileCtrl.GetTempFile(extension, False)
                    extractDisplayer.Message = String.Format("Extracting {0}...", extractionTitle)

                    ' The chapter is extracted first because UpdateDuration may read the duration
                    ' from the extracted file and UpdateFileSize measures it.
                    ctrlPkg.CopyWithDisplayer(chapterFileName, extractedTempFile, extractDisplayer, extractionTitle)
                    UpdateDuration(dbConn, row, chapterId, extractedTempFile)

                    UpdateSubtitle(dbConn, ctrlPkg, subtitleTable, chapterFileName, chapterId, mainDisplayer)
                    ' Size is taken from the temp file, before the library copy is encrypted.
                    UpdateFileSize(dbConn, chapterId, extractedTempFile)
                    UpdatePermission(dbConn, chapterNumber, chapterId)
                    UpdateChecksum(dbConn, chapterId, row)

                    Dim importDisplayer As ElvaRia.Upload.Components.IProgressDisplayer = mainDisplayer.GetDisplayer("chapter_import_" & _
                                                                                           chapterFileName)
                    ' Copies to DataPath\Files\<chapterId><extension> and encrypts it there; the
                    ' temp file is deleted only after that succeeds, so a failure before this
                    ' point leaves the temp file in place.
                    CopyFileToLibrary(extractedTempFile, chapterId, extension, importDisplayer, extractionTitle)
                    CvTempFileController.DeleteFile(extractedTempFile)
                Next
                chapterTable.Dispose()
            Catch ex As Exception
                Console.WriteLine(ex.Message)
                ' Rethrown with its type intact so the outer handlers below can choose a message
                ' by exception type.
                Throw
            End Try
        Catch exOleDb As OleDbException
            ' Each handler shows a message and rethrows, which reaches the worker's outer handler
            ' and raises ImportAborted.
            MessageBox.Show("ElvaRia Publisher could not access the database while copying the video chapter data to " _
                            & "the ElvaRia database." _
                            & String.Format("{0}{0}Error: {1}", vbCrLf, exOleDb.Message), "ElvaRia Publisher",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Throw exOleDb
        Catch ex As IO.IOException
            ' The IO and general messages describe extractedTempFile, the last temp file assigned,
            ' through CvUiUtil.GetIOExcpetionDesription.
            MessageBox.Show("ElvaRia Publisher could not copy the video chapter file to ElvaRia." _
                            & String.Format("{0}{0}{1}", vbCrLf, CvUiUtil.GetIOExcpetionDesription(extractedTempFile, Nothing, ex, "video")),
                            "ElvaRia Publisher",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Throw ex
        Catch ex As Exception
            MessageBox.Show("ElvaRia Publisher encountered an error while copying video chapter to " _
                            & "ElvaRia." _
                            & String.Format("{0}{0}{1}", vbCrLf, CvUiUtil.GetIOExcpetionDesription(extractedTempFile, Nothing, ex, "video")),
                            "ElvaRia Publisher", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Inserts a chapter row and reads back its ID by VideoID and ChapterNumber; the caller passes
    ''' the chapter order as number, which is distinct within one import of a new video, so the pair
    ''' finds the row just inserted.
    ''' </summary>
    Private Function AddChapterToDatabase(ByVal dbConn As OleDbConnection, ByVal recordId As Integer, ByVal number As Integer,
                                ByVal title As String, ByVal extension As String) As Integer
        Database.ExecuteNonQuery(String.Format("INSERT INTO CV_VideoChapters (VideoID, ChapterNumber, ChapterTitle, FileExtension)" _
                                               & " VALUES ({0},{1},'{2}','{3}');",
                                               recordId, number, Replace(title, "'", "''"), Replace(extension, "'", "''")), dbConn)

        Return Database.ExecuteScalar(Of Integer)(String.Format("SELECT ID FROM CV_VideoChapters WHERE VideoID={0} AND ChapterNumber ={1};",
                                                                 recordId, number), dbConn)
    End Function

    ''' <summary>
    ''' Adds a CV_Resources row for each Resources entry whose file exists in the package, copies
    ''' the file to the Resources folder, and stores its size; entries missing from the package are
    ''' skipped without a message.
    ''' </summary>
    Private Sub CopyRecordResourceInfo(ByVal ctrlPkg As CVPackageFile, ByVal dsClk As DataSet, ByVal dbConn As OleDbConnection,
                                       ByVal mainDisplayer As MultipleDataProcessDisplayer)


        Dim resourceTable As DataTable = Nothing


        ' The DataTableCollection indexer returns Nothing for an absent table name, so a package
        ' without resources skips the whole block.
        If dsClk.Tables("Resources") IsNot Nothing Then
            resourceTable = dsClk.Tables("Resources")
        End If


        If resourceTable IsNot Nothing Then
            Try
                Dim rows As DataRow() = resourceTable.Select()
                For i As Integer = 0 To rows.Length - 1
                    Dim row As DataRow = rows(i)
                    ' resourceOrder counts every row, including skipped ones: if the second of
                    ' three resources is missing from the package, the stored orders are 1 and 3.
                    Dim resourceOrder As Integer = i + 1
                    Dim strQuery As String
                    Dim fileName As String = CStr(row("Filename"))
                    Dim checksum As String = String.Empty
                    If ctrlPkg.FindFile(fileName) IsNot Nothing Then
                        ' A blank checksum is stored as an empty string.
                        If (Not String.IsNullOrWhiteSpace(CStr(row("Checksum")))) Then
                            checksum = Replace(CStr(row("Checksum")), "'", "''")
                        End If
                        ' Only the extension is stored in the Filename column, e.g. ".pdf"; the
                        ' library file itself is named by the resource ID.
                        strQuery = "INSERT INTO CV_Resources (ResourceTitle, VideoID, Filename, ResourceOrder, Checksum) " _
                            & "VALUES ('" & Replace(CStr(row("ResourceTitle")), "'", "''") & "'," _
                            & CStr(NewRecordID) & ",'" & Replace(System.IO.Path.GetExtension(CStr(row("Filename"))), "'", "''") _
                            & "', " & (i + 1) & ",'" & checksum & "');"
                        Database.ExecuteNonQuery(strQuery, dbConn)

                        ' The new ID is read back by video and title, newest first, so among
                        ' resources sharing a title the one just inserted is returned.
                        Dim resourceId As Integer = Database.ExecuteScalar(Of Integer)("SELECT ID FROM CV_Resources WHERE VideoID=" &
                                                                                        CStr(NewRecordID) & " AND ResourceTitle ='" _
                                                                                        & Replace(CStr(row("ResourceTitle")), _
                                                                                        "'", "''") & "' ORDER BY ID DESC;", dbConn)

                        'Propagate access permission from video to resource
                        Dim accMgr As New CalnoRex.AccessManager(dbConn)
                        ' Each resource inherits the video's permissions, just as the video
                        ' inherited its category's.
                        accMgr.PropagatePermission("CV_Videos", NewRecordID, "CV_Resources", resourceId)

                        'Check if resource file already exists
                        Dim resourceFileLocation As String = System.IO.Path.Combine(LibraryMain.DataPath, "Resources\", String.Format("{0}{1}", resourceId, System.IO.Path.GetExtension(CStr(row("Filename")))))
                        If System.IO.File.Exists(resourceFileLocation) Then
                            System.IO.File.SetAttributes(resourceFileLocation, IO.FileAttributes.Normal)

                        End If
                        viewModel.EmptySpace = GetDiskSpace()
                        Dim displayer As ElvaRia.Upload.Components.IProgressDisplayer = mainDisplayer.GetDisplayer("resource_" & fileName)

                        Dim title As String = String.Format("Resource {0}", resourceOrder)
                        ctrlPkg.CopyWithDisplayer(fileName, resourceFileLocation, displayer, title)

                        Dim localFileInfo As New System.IO.FileInfo(resourceFileLocation)
                        ' Size is the copied file's length divided by Div_Kb and rounded by CInt.
                        strQuery = "UPDATE CV_Resources SET FileSize = " & CInt(localFileInfo.Length / Div_Kb) _
                            & " WHERE ID =" & resourceId & ";"
                        Database.ExecuteNonQuery(strQuery, dbConn)

                    End If
                Next

            Catch exOleDb As OleDbException
                MessageBox.Show("ElvaRia Publisher could not access the database while copying the video resource data to " _
                            & "the ElvaRia database." _
                            & String.Format("{0}{0}Error: {1}", vbCrLf, exOleDb.Message), "ElvaRia Publisher",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
                Throw exOleDb
            Catch ex As IO.IOException
                ' The IO message carries no exception details, unlike the database and general
                ' messages.
                MessageBox.Show("ElvaRia Publisher could not copy the video resource file to ElvaRia.", "ElvaRia Publisher",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                Throw ex
            Catch ex As Exception
                MessageBox.Show("ElvaRia Publisher encountered an error while copying video resource to " _
                                & "ElvaRia." _
                                & String.Format("{0}{0}Error: {1}", vbCrLf, ex.Message), "ElvaRia Publisher",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                Throw ex
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when the package reads without error and has a non-empty Title; an
    ''' ArgumentException propagates to the caller, while any other failure is written to the
    ''' console and gives False.
    ''' </summary>
    Public Function ValidateElvaRiaPackage(ByVal packageLocation As String) As Boolean

        Try
            Using cvPackage As New FenviNor.ClkPackage
                cvPackage.ReadClk(packageLocation, False)

                If Not String.IsNullOrEmpty(cvPackage.Title) Then
                    Return True
                End If
            End Using
        Catch e As ArgumentException
            Throw e
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Copies a file in MAX_DATA_BUFFER_READ chunks, updating the displayer after every chunk; when
    ''' deleteDestFile is set, an existing destination is made writable and deleted first.
    ''' </summary>
    Private Sub CopyFileByBuffer(ByVal srcFilePath As String, ByVal destFilePath As String,
                                 ByVal deleteDestFile As Boolean, ByVal displayer As ElvaRia.Upload.Components.IProgressDisplayer, ByVal title As String)
        Try
            If deleteDestFile Then
                If IO.File.Exists(destFilePath) Then
                    IO.File.SetAttributes(destFilePath, IO.FileAttributes.Normal)
                    IO.File.Delete(destFilePath)
                End If
            End If

            Using source As New System.IO.FileStream(srcFilePath, IO.FileMode.Open, IO.FileAccess.Read)

                Using sourceReader As New System.IO.BinaryReader(source)
                    ' FileMode.Create truncates any existing destination, so the copy starts from
                    ' an empty file even when deleteDestFile is False.
                    Using dest As New System.IO.FileStream(destFilePath, IO.FileMode.Create)

                        Dim readSize As Long = 0
                        Dim remainSize As Long = source.Length
                        Dim buffer As Byte() = Nothing


                        ' Worked example: a 150,000-byte file is read as 65,536, 65,536 and 18,928
                        ' bytes, reporting 44%, 87% and 100%. An empty source skips the loop and
                        ' leaves an empty destination with no progress reported.
                        Do While (remainSize > 0)
                            If remainSize > MAX_DATA_BUFFER_READ Then
                                readSize = MAX_DATA_BUFFER_READ
                            Else
                                readSize = remainSize
                            End If

                            buffer = sourceReader.ReadBytes(CInt(readSize))


                            dest.Write(buffer, 0, CInt(readSize))
                            remainSize = remainSize - readSize
                            ' Progress is the fraction copied, 0 to 1; the percentage in the
                            ' message is that value times 100, rounded by CInt.
                            displayer.Progress = ((source.Length - remainSize) / source.Length)

                            If Not String.IsNullOrEmpty(title) Then
                                Dim percentage As Integer = CInt(displayer.Progress * 100)
                                displayer.Message = String.Format("Saving {0}... {1}%", title, percentage)
                            End If
                        Loop
                        dest.Flush()

                    End Using
                End Using
            End Using

        Catch ex As Exception
            ' Logs both paths and the overwrite flag, then rethrows so the chapter import's
            ' handlers report the failure.
            Console.WriteLine("Error occurs while copying file. Source File: " & srcFilePath & vbCrLf &
                              "Destination File: " & destFilePath & "Overwrite: " & Convert.ToString(deleteDestFile))
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes ChapterTime: the package's Duration value if it parses to a positive integer, else
    ''' the length read from the extracted file, rounded up; if both fail, 0 is stored. E.g. "125"
    ''' stores 125, and a missing value with a file length of 124.2 also stores 125.
    ''' </summary>
    Private Sub UpdateDuration(ByVal dbConn As OleDbConnection, ByVal chapterRow As DataRow, ByVal chapterId As Integer,
                               ByVal filePath As String)
        '1.If the duration exists in clk file
        Dim duration As Integer = 0
        If chapterRow.Table.Columns.Contains("Duration") AndAlso Not TypeOf (chapterRow("Duration")) Is DBNull Then
            Integer.TryParse(CStr(chapterRow("Duration")), duration)
        End If

        '2.If failed, get it from video file
        Try
            If duration <= 0 Then
                ' Needs the extracted file on disk, which is why CopyRecordChapterInfo calls this
                ' only after extraction.
                duration = CInt(Math.Ceiling(DirectShowUtils.Instance.GetVideoFileDuration(CaptureAndConvert.ApplicationSource.CVPublisher,
                    filePath)))
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
        Dim strQuery As String
        strQuery = String.Format("UPDATE CV_VideoChapters SET ChapterTime ={0} WHERE ID ={1};", duration, chapterId)
        Database.ExecuteNonQuery(strQuery, dbConn)

    End Sub

    ''' <summary>
    ''' Copies the first subtitle whose number matches the chapter file's to
    ''' DataPath\Subtitles\&lt;chapterId&gt;&lt;extension&gt; and flags the chapter; with no
    ''' subtitle table or no match nothing changes.
    ''' </summary>
    Private Sub UpdateSubtitle(ByVal dbConn As OleDbConnection, ByVal ctrlPkg As CVPackageFile,
                                  ByVal subtitleTable As DataTable, ByVal fileName As String, ByVal chapterId As Integer, ByVal mainDisplayer As MultipleDataProcessDisplayer)
        If subtitleTable Is Nothing Then
            Exit Sub
        End If

        ' Chapter and subtitle files are matched by their names without extension read as
        ' integers: chapter "3.mp4" matches subtitle "3.srt". A name that is not a number throws
        ' FormatException, which stops the chapter import.
        Dim chapterNumber As Integer = Convert.ToInt32(System.IO.Path.GetFileNameWithoutExtension(fileName))
        Dim subtitleFound As Boolean = False

        For Each row As DataRow In subtitleTable.Rows
            Dim currentSubtitleFile As String = CStr(row("SubtitleFile"))
            Dim subtitleNumber As Integer = Convert.ToInt32(System.IO.Path.GetFileNameWithoutExtension(currentSubtitleFile))
            If subtitleNumber = chapterNumber Then
                Dim subtitleExtension As String = System.IO.Path.GetExtension(currentSubtitleFile)
                Dim subtitlefileLocation As String = System.IO.Path.Combine(LibraryMain.DataPath, _
                    "Subtitles\" & chapterId & subtitleExtension)

                Dim displayer As ElvaRia.Upload.Components.IProgressDisplayer = mainDisplayer.GetDisplayer("chapter_subtitle_" & currentSubtitleFile)
                displayer.Message = "Copying subtitle..."

                ctrlPkg.CopyWithDisplayer(currentSubtitleFile, subtitlefileLocation, displayer, Nothing)

                subtitleFound = True
                ' Only one subtitle is copied per chapter.
                Exit For
            End If
        Next
        If subtitleFound Then
            Dim strQuery As String
            strQuery = String.Format("UPDATE CV_VideoChapters SET " _
                                     & "SubtitleAvailable = 1 WHERE ID={0};", chapterId)
            Database.ExecuteNonQuery(strQuery, dbConn)
        End If
    End Sub

    ''' <summary>
    ''' Stores the file's length divided by Div_Kb, rounded by CInt; CopyRecordChapterInfo calls it
    ''' with the unencrypted temp file.
    ''' </summary>
    Private Sub UpdateFileSize(ByVal dbConn As OleDbConnection, ByVal chapterId As Integer,
                               ByVal filePath As String)
        Dim info As New System.IO.FileInfo(filePath)
        Dim fileSize As Integer = CInt(info.Length / Div_Kb)

        Dim strQuery As String = String.Format("UPDATE CV_VideoChapters SET FileSize={0} WHERE ID={1};",
                                               fileSize, chapterId)
        Database.ExecuteNonQuery(strQuery, dbConn)

    End Sub

    ''' <summary>
    ''' recordId is the video ID; the chapter receives the video's permissions.
    ''' </summary>
    Private Sub UpdatePermission(ByVal dbConn As OleDbConnection, ByVal recordId As Integer, ByVal chapterId As Integer)
        Dim accessMgr As New CalnoRex.AccessManager(dbConn)
        accessMgr.PropagatePermission("CV_Videos", recordId, "CV_VideoChapters", chapterId)
    End Sub

    ''' <summary>
    ''' Skips missing, null and empty checksums, so the column keeps whatever it held for those
    ''' chapters.
    ''' </summary>
    Private Sub UpdateChecksum(ByVal dbConn As OleDbConnection, ByVal chapterId As Integer, ByVal chapterRow As DataRow)
        If chapterRow.Table.Columns.Contains("Checksum") AndAlso Not TypeOf (chapterRow("Checksum")) Is DBNull Then
            Dim checksum As String = CStr(chapterRow("Checksum"))
            If Not String.IsNullOrEmpty(checksum) Then
                Database.ExecuteNonQuery(String.Format("UPDATE CV_VideoChapters SET Checksum='{0}' WHERE ID={1}", Replace(checksum, "'", "''"), chapterId), dbConn)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Target name is the chapter ID plus extension in DataPath\Files, e.g. chapter 57 as ".mp4"
    ''' becomes Files\57.mp4; the file is encrypted in place only after the full plain copy is
    ''' written.
    ''' </summary>
    Private Sub CopyFileToLibrary(ByVal sourceFilePath As String, ByVal chapterId As Integer,
                                  ByVal extension As String, ByVal displayer As ElvaRia.Upload.Components.IProgressDisplayer, ByVal title As String)
        Dim copyTarget As String = System.IO.Path.Combine(LibraryMain.DataPath, "Files\" &
                                                          chapterId & extension)
        CopyFileByBuffer(sourceFilePath, copyTarget, True, displayer, title)


        Dim cryptoService As CvCrypto = Me.GetService(Of CvCrypto)()
        cryptoService.EncryptFile(copyTarget)
    End Sub

    ''' <summary>
    ''' Returns the free space reported for the data drive, or 0 on any failure; the result only
    ''' feeds viewModel.EmptySpace.
    ''' </summary>
    Private Function GetDiskSpace() As Long
        Try
            If LibraryMain.isLocalManager Then
                If stopGettingDiskInfo Then
                    Return 0
                End If
                Dim diskManagement As New Management.ManagementObject _
                    ("win32_logicaldisk.deviceid=""" & LibraryMain.DataPath.Substring(0, 2) & """")
                Try
                    diskManagement.Get()
                Catch exp As Management.ManagementException
                    ' Only a "not found" error sets the latch; other WMI errors return 0 for this
                    ' call and are tried again next time.
                    If exp.Message.Trim.ToLower = "not found" Then
                        stopGettingDiskInfo = True
                    End If
                    Return 0
                End Try

                Return CType(diskManagement.Item("FreeSpace"), Long)

            Else
                ' Without a local manager, the figure comes from SyncSocket.StartConnection20 as a
                ' decimal string; an empty reply gives 0.
                Dim syncSocket As New SyncSocket
                Dim query As String = syncSocket.StartConnection20()
                Dim sp As UInt64 = 0
                If Not String.IsNullOrEmpty(query) Then
                    sp = Convert.ToUInt64(query)
                End If
                ' CLng throws for values above Long.MaxValue, which the handler below turns into a
                ' logged 0.
                Return CLng(sp)
            End If

        Catch ex As Exception
            GeneralLog.RecordMessage(ex, Nothing, "{E8C5CD0B-FAD9-4D7D-AE50-C56D11F0B7B4}")
        End Try
        Return 0
    End Function

End Class

' Imports a folder tree into the library as nested categories and transcodes each supported media
' file. It also runs the licence-expiry check, can export invalid video ids, prepares package-file
' importers, tests tree-node ancestry and builds right-click menus for the resource, chapter and
' image list views. The directory import handles a folder's files first, then recurses into its
' visible subfolders, passing down the category id it resolved as their parent. Files go through
' one at a time, because the loop waits on a flag that the transcoder's completion handler sets.
' The expiry timer turns itself off, may export the ids in InvalidVideos, then offers renewal and
' reloads the library.
Imports System.IO
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Data.Local
Imports ElvaRia.Upload.Components
Imports FenviNor
Imports DigitalVideoRecorder
Imports Microsoft.Win32

Partial Public Class LibraryMain
    Inherits Form
    Implements ILibraryTreeView
    Implements IServiceProvider


#Region "Constants"

#End Region

#Region "Members"

#Region "Control Objects"
#End Region

#End Region

    ''' <summary>
    ''' Import the directory recursively to the library. All the child directories will go recursively into the current category.
    ''' </summary>
    ''' <param name="dataSource"></param>
    ''' <param name="dirInfo"></param>
    ''' <param name="parentCategoryId"></param>
    Private Sub ImportDirectoryRecursivelyToLibrary(dataSource As DirectLibraryDataSource, dirInfo As DirectoryInfo, parentCategoryId As Integer, progressForm As frmDVRMultipleVideoTranscodingProgressAndLog)
        ' One message variable is reused for every log line, including those written by the
        ' transcoder handlers below, which capture and overwrite it.
        Dim importResult As String = String.Empty
        ' These three values are filled by whichever branch resolves the category. They are then
        ' copied onto every package built for this folder, and categoryId becomes the parent id
        ' for the subfolder calls.
        Dim categoryId As Integer = 0
        Dim permissionValue As Integer = 0
        Dim homeStatus As Integer = 1


        ' The category list is read once per call. Each recursion level therefore sees categories
        ' that earlier levels added.
        Dim cvCategoryList = dataSource.GetLibraryCategoryList(Of CvCategory)()

        '1. Add a category by the e-portal id and name.
        '1.2 If a category with the name already exists, just use that category. Else, add a new one.
        Dim existingCategory As CvCategory = Nothing
        ' At the top level (parent id 0) only the name must match, so the first category found
        ' with that name under any parent is used. For example, a folder "Training" merges into an
        ' existing "Training" category even when that category is nested elsewhere.
        If parentCategoryId = 0 Then
            existingCategory = cvCategoryList.Values.FirstOrDefault(Function(category As CvCategory) category.Name = dirInfo.Name)
        Else
            ' Below the top level, both name and parent must match. Same-named folders under
            ' different parents therefore map to different categories.
            existingCategory = cvCategoryList.Values.FirstOrDefault(Function(category As CvCategory) category.Name = dirInfo.Name _
                      AndAlso category.ParentID = parentCategoryId)
        End If

        If existingCategory Is Nothing Then
            'Did not find a category with the same name. Create a new one.
            Dim parentCategoryPermission = dataSource.GetCategoryPermission(parentCategoryId)
            ' A new category takes its parent's permission value, and its home status is set to 1
            ' both here and in homeStatus, so the packages created below agree with it.
            categoryId = dataSource.AddNewCategory(parentCategoryId, dirInfo.Name, parentCategoryPermission, 1)
            permissionValue = parentCategoryPermission
            homeStatus = 1

            importResult = "Added a new category: " & dirInfo.Name
            Log.LoggerManager(Of ImportLogger).RecordMessage(Nothing, importResult, "{22252E15-62B8-4430-9007-0426B67F1E9C}")
            progressForm.WriteToLog(Environment.NewLine + importResult)
        Else
            'Found an existing category with the same name.
            categoryId = existingCategory.ID
            ' A merged category keeps its own permission and home status, not its parent's, and
            ' these are what the imported packages receive.
            permissionValue = existingCategory.PermissionValue
            homeStatus = existingCategory.HomeStatus

            importResult = "Found an existing category with the same name for '" & dirInfo.Name & "'. Merging with it."
            Log.LoggerManager(Of ImportLogger).RecordMessage(Nothing, importResult, "{3B319975-38BE-41E1-8E2D-6EF8A8543F5A}")
            progressForm.WriteToLog(Environment.NewLine + importResult)
        End If

        '2. Add videos under the current category to the library.
        '2.0 Check if video file file has already been imported to the current category. If yes, get the video info.
        Dim recordList = dataSource.GetRecordList(categoryId, ClkPackage.ObjectType.VideoPresentation)

        ' Hidden files are skipped. Each file that is handled calls IncrementProgress once,
        ' whether it is skipped, fails or completes.
        For Each fileItem As FileInfo In dirInfo.EnumerateFiles().Where(Function(f As FileInfo) Not f.Attributes.HasFlag(FileAttributes.Hidden))
            '2.1 Check if file can be imported. Proceed if yes.
            Dim fileExtension As String = fileItem.Extension.ToLower()
            ' The title is the file name without its extension. For example, "D:\Clips\Intro.MP4"
            ' gives the title "Intro" and the extension ".mp4". The title drives both the
            ' duplicate check and the package title.
            Dim viewerTitle As String = System.IO.Path.GetFileNameWithoutExtension(fileItem.Name)
            Dim fileName As String = fileItem.Name
            Dim packageType As ClkPackage.ObjectType = ClkPackage.ObjectType.VideoPresentation
            Dim videoPath As String = fileItem.FullName

            importResult = "Processing '" & videoPath & "'..."
            Log.LoggerManager(Of ImportLogger).RecordMessage(Nothing, importResult, "{0753617A-1870-42A1-84C2-7BFAC7D67CB7}")
            progressForm.WriteToLog(Environment.NewLine + importResult)
            progressForm.SetTitle("Processing '" & fileName & "'...")

            'VA-3559 H.264 import fail due to file path > 250 characters
            If videoPath.Length > MAX_PATH Then
                ' A path longer than MAX_PATH is rejected before any transcoding starts. Like
                ' every other skip in this loop, it logs the message, advances the progress once
                ' and moves to the next file.
                importResult = "ERROR: Path is too long. Please copy the file directory to a shorter path or trim its file name."
                Log.LoggerManager(Of ImportLogger).RecordMessage(Nothing, importResult, "{827AFC51-3F2E-440B-AFA6-0E05A5B8B21F}")
                progressForm.WriteToLog(importResult)
                progressForm.IncrementProgress()
                Continue For
            End If

            ' Only extensions that PlaybackInfo accepts go on. Everything else is logged as
            ' unsupported and counted.
            If Not PlaybackInfo.IsValidCVVideo(fileExtension) Then
                '2.1.1 Do not recognize file extension. Ignore.
                importResult = "Unsupported file, ignoring..."
                Log.LoggerManager(Of ImportLogger).RecordMessage(Nothing, importResult, "{F8D79DF7-C103-46E8-8646-4446509BE08B}")
                progressForm.WriteToLog(importResult)
                progressForm.IncrementProgress()
                Continue For
            End If

            ' Only .mp3 and .m4a become audio packages. Every other accepted extension stays a
            ' video presentation.
            If fileExtension = ".mp3" OrElse fileExtension = ".m4a" Then
                packageType = ClkPackage.ObjectType.AudioPresentation
            End If

            '2.2 Check if the category already has media of the same name.
            If recordList IsNot Nothing AndAlso recordList.Any(Function(videoInfo As CvdbRecord) videoInfo.Title = viewerTitle) Then
                ' The match is exact, case-sensitive equality on the title. A file whose base name
                ' equals an existing record's title in this category is not imported again.
                importResult = "Found media with same name. Continuing to next."
                Log.LoggerManager(Of ImportLogger).RecordMessage(Nothing, importResult, "{E572E3A3-F4D2-43D2-9139-1BA56D9A8979}")
                progressForm.WriteToLog(importResult)
                progressForm.IncrementProgress()
                Continue For
            End If

            ' The new package carries the resolved category id, the package type chosen above, the
            ' category's permission and home status, and the file's base name as its title.
            Dim clkFile As New ClkPackage
            clkFile.ID = -1
            clkFile.CategoryID = categoryId
            clkFile.Package_Type = packageType
            clkFile.Attributes = 1
            clkFile.IsExportable = True
            clkFile.PermissionValue = permissionValue
            clkFile.HomeStatus = homeStatus
            clkFile.Title = viewerTitle
            Dim isEncoded As Boolean = False
            '3. Copy file and save its info to the library. Run video in a separate thread.
            Dim transcoder As New DVRVideoTranscoder(clkFile, DataPath, videoPath, Nothing)
            If transcoder Is Nothing Then
                '3.1 This should not happen but just in case. Report to importing form and move on to the next file.
                importResult = "ERROR: Unexpected failure to create transcoder."
                Log.LoggerManager(Of ImportLogger).RecordMessage(Nothing, importResult, "{FF11E617-6F1E-4C7C-A3F2-E3DDF2584D80}")
                progressForm.WriteToLog(importResult)
                progressForm.IncrementProgress()
                Continue For
            End If

            ' On a transcoding error the handler logs the reason, cancels this transcoder and
            ' advances the progress for the current file.
            AddHandler transcoder.TranscodingError, Sub(videoTranscodeErr As String)
                                                        '3.1.1 Handle transcoding error. Log it, cancel the transcoder and move on to the next file.
                                                        importResult = "ERROR: Transcoding of video failed. Reason: " & videoTranscodeErr
                                                        Log.LoggerManager(Of ImportLogger).RecordMessage(Nothing, importResult, "{6A60187A-04F8-461A-BB94-B294121D4254}")
                                                        progressForm.WriteToLog(importResult)
                                                        transcoder.Cancel()
                                                        progressForm.IncrementProgress()
                                                    End Sub

            ' On completion the handler logs success and sets the captured isEncoded flag. Setting
            ' that flag is what releases the wait loop after BeginOptimizeVideo, so the import can
            ' move to the next file.
            AddHandler transcoder.TranscodingCompleted,
                Sub(sourceClkPkg As ClkPackage, tempVideoAndChapterData As ClkPackage, transcodingForm As frmDVRVideoTranscodingProgress)
                    '3.2 Handle transcoding complete. Log it and move on to the next file.
                    importResult = "Transcoding of video completed successfully."
                    Log.LoggerManager(Of ImportLogger).RecordMessage(Nothing, importResult, "{85A6EDEE-FC3F-4091-96E7-5658E3B2F169}")
                    progressForm.WriteToLog(importResult)
                    isEncoded = True
                    progressForm.IncrementProgress()
                End Sub


            ' The three calls differ only in the fifth argument and the package type. The fifth
            ' argument is True for audio and for video that VideoUtility reports as H.264 MP4, and
            ' False for other video.
            Dim result = 0
            If packageType = ClkPackage.ObjectType.AudioPresentation Then
                result = transcoder.BeginEditVideo(clkFile.Title, 1, True, True, True, ClkPackage.ObjectType.AudioPresentation)
            Else
                'VA-3605 Fix 'H.264 option is actually ignored'
                If VideoUtility.IsH264MP4Video(videoPath) Then
                    result = transcoder.BeginEditVideo(clkFile.Title, 1, True, True, True, ClkPackage.ObjectType.VideoPresentation)
                Else
                    result = transcoder.BeginEditVideo(clkFile.Title, 1, True, True, False, ClkPackage.ObjectType.VideoPresentation)
                End If
            End If

            'If the action transcoder.BeginEditVideo didn't return success, (probably an invalid video), 
            'report error to the ip form, set transcoder = null, and continue to the next file.
            'If something happened to the transcoder being used, BeginOptimizeVideo will throw and exception, which can not be handled.
            If result <> 0 Then
                ' Any nonzero result is treated as failure. The transcoder reference is dropped,
                ' the file is logged as not importable and counted, and the loop continues without
                ' starting optimisation.
                If transcoder IsNot Nothing Then
                    transcoder = Nothing
                End If

                importResult = "Unable to import due to error. File may not be valid."
                Log.LoggerManager(Of ImportLogger).RecordMessage(Nothing, importResult, "{5CE688A9-5521-4514-80BE-7011CAA5BC5A}")
                progressForm.WriteToLog(importResult)
                progressForm.IncrementProgress()
                Continue For
            End If

            ' Optimisation starts here and the thread then waits. The folder's files are therefore
            ' processed one after another, and subfolders are entered only after every file in
            ' this folder has finished.
            transcoder.BeginOptimizeVideo(False, packageType)
            While Not isEncoded
                ' The cancel flag is checked on every pass of the wait. When it is set, the
                ' current transcoder is cancelled and the exception unwinds every recursion level,
                ' so no further files or folders are imported; callers must catch it.
                If progressForm.HasCancelledAllImports Then
                    importResult = "=============== All queued imports CANCELLED ==============="
                    Log.LoggerManager(Of ImportLogger).RecordMessage(Nothing, importResult, "{A6DB2365-8623-4A27-9463-6E701D71469D}")
                    progressForm.WriteToLog(Environment.NewLine + importResult)
                    transcoder.Cancel()
                    progressForm.SetTitle("Cancelled")
                    Throw New Exception("User cancelled all imports")
                End If
            End While
        Next

        '4. Recursively travers all child directories, from step 1.
        For Each e In dirInfo.EnumerateDirectories().Where(Function(f As DirectoryInfo) Not f.Attributes.HasFlag(FileAttributes.Hidden))
            ' Subfolders reuse this folder's category id as their parent, so they always take the
            ' name-and-parent matching branch.
            ImportDirectoryRecursivelyToLibrary(dataSource, e, categoryId, progressForm)
        Next

    End Sub


    ''' <summary>
    ''' Builds an importer for one package file bound to the target tree node and patch list. It
    ''' returns Nothing when validation returns False, with no message, or when validation throws,
    ''' after showing an error box. Callers must check for Nothing before starting an import.
    ''' </summary>
    Private Function CreatePackageFileImporter(filePath As String, targetNode As TreeNode, patchFileList As List(Of String)) As CVPackageImporterAsync
        Dim fileImporter As CVPackageImporterAsync = New CVPackageImporterAsync(Me)
        fileImporter.FileName = filePath
        fileImporter.SelectedNode = targetNode
        fileImporter.PatchFileList = patchFileList

        Try
            If Not fileImporter.ValidateElvaRiaPackage(filePath) Then
                Return Nothing
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "The source package file is not a valid ElvaRia Video package. Or the file is corrupted.", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

        ' The completion and abort handlers are attached only after validation passes, so a
        ' rejected importer never raises events on this form.
        AddHandler fileImporter.ImportCompleted, AddressOf OnFileCopyCompleteAsync
        AddHandler fileImporter.ImportAborted, AddressOf OnFileCopyAbortedAsync

        Return fileImporter
    End Function

    ''' <summary>
    ''' Returns True when node1 is a proper ancestor of node2, by walking up node2's parents. For
    ''' example, in A &gt; B &gt; C, ContainsNode(A, C) checks C's parent B (not A), then B's parent
    ''' A and returns True. A node is not its own ancestor: ContainsNode(C, C) returns False, as
    ''' does any call where node2 is a root or Nothing.
    ''' </summary>
    Private Function ContainsNode(node1 As TreeNode, node2 As TreeNode) As Boolean
        If (node2 Is Nothing) OrElse (node2.Parent Is Nothing) Then
            Return False
        End If

        If node2.Parent.Equals(node1) Then
            Return True
        End If

        Return ContainsNode(node1, node2.Parent)
    End Function

    Private Sub expiredVideoCheckTimer_Tick(sender As Object, e As EventArgs) Handles expiredVideoCheckTimer.Tick
        ' The timer is turned off first so that the dialogs below are not stacked by further
        ' ticks. Nothing in this handler turns it back on, and any exception is swallowed.
        expiredVideoCheckTimer.Enabled = False

        Try
            ' The count is taken once and used for the wording of the message.
            Dim expiredVideoCount = InvalidVideos.Count
            If expiredVideoCount > 0 Then
                ' The export offer runs whenever expired videos exist, before and independently of
                ' the renewal prompt.
                TryToExportInvalidVideos()

                Dim msg As String = Nothing
                ' Renewal is offered only when isLocalManager is set. Otherwise the tick ends
                ' after the export step.
                If isLocalManager Then
                    ' The wording is chosen by count. With 3 expired videos, {0} becomes 3 and
                    ' each {1} becomes a line break, giving two blank-line gaps.
                    If expiredVideoCount > 1 Then
                        msg = String.Format("The content licences of {0} videos in your ElvaRia library have expired. To ensure continued access to all the content, please renew the licences of these videos.{1}{1}Note that this process may take several minutes to complete.{1}{1}Would you like to renew them now?", expiredVideoCount, vbNewLine)
                    Else
                        msg = String.Format("The licence of a video in your ElvaRia library has expired. To ensure continued access to all the content, please renew the licence of that video.{0}{0}Note that this process may take several minutes to complete.{0}{0}Would you like to renew it now?", vbNewLine)
                    End If

                    If MsgBox(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, DefaultApplicationTitle) = MsgBoxResult.Yes Then
                        Dim fLicenseManager As Subscriptions = New Subscriptions(isLocalManager, LibraryDatabasePath, InvalidVideos.Count)
                        ' The library is reloaded, revalidated and the tree refreshed only when
                        ' Renew returns True. A declined prompt or a failed renewal leaves the
                        ' current view as it is.
                        If fLicenseManager.Renew() Then
                            Dim libraryDataSource = ElvaRia.Upload.Components.ServiceProviderExtension.GetService(Of DirectLibraryDataSource)(Me)
                            libraryDataSource.LoadAllLibraryContent()
                            ValidateLicensedVideos(libraryDataSource)
                            RefreshTreeViewInThread()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the registry value exists and parses to an integer greater than 0.
    ''' For example, "1" gives True, while "0", a non-numeric text, a missing key or a missing value
    ''' give False. The key is opened read-only, and any exception is logged and also yields False.
    ''' </summary>
    Private Function AllowExportInvalidVideos() As Boolean
        Try
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\ElvaRia\ElvaRia Library", False)
                If key IsNot Nothing Then
                    Dim allowValue As Integer = 0
                    Dim value As Object = key.GetValue("AllowExportInvalidVideos")
                    If (value IsNot Nothing) AndAlso Integer.TryParse(CStr(value), allowValue) Then
                        Return allowValue > 0
                    End If
                End If
            End Using

            Return False
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{BD094DF9-1430-47EF-A495-6F1CA5C9E448}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Offers to write the InvalidVideos ids to a temporary text file and open it, but only when
    ''' AllowExportInvalidVideos permits it. Any exception is logged and not rethrown.
    ''' </summary>
    Private Sub TryToExportInvalidVideos()
        Try
            If AllowExportInvalidVideos() Then
                ' The MsgBox result is cast to DialogResult. Yes and No have the same numeric
                ' values in both enumerations (6 and 7), so the comparisons below match the button
                ' pressed.
                Dim result As DialogResult = CType(MsgBox("Do you want to export the invalid videos to SQL, or plain text? Yes to sql, No to plain text, Cancel to canel export.", MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, DefaultApplicationTitle), DialogResult)

                Dim content As String = Nothing

                ' Yes builds a single SQL statement over all the ids. For ids 3 and 7 the loop
                ' gives "3, 7, ", TrimEnd leaves "3, 7", and the result is SELECT * FROM CV_Videos
                ' WHERE ID IN (3, 7);
                If result = DialogResult.Yes Then
                    Dim videoId As String = "{F5A5102A-D44E-4F3F-B7E8-610DCC17AEC5}"

                    Dim sql As String = $"SELECT * FROM CV_Videos WHERE ID IN ({videoId})"
                    Dim list As String = String.Empty

                    For Each id In InvalidVideos
                        list = $"{list}{id}, "
                    Next

                    ' TrimEnd strips the trailing comma and space left by the loop. With no ids
                    ' the list stays empty, content stays Nothing and no file is written.
                    list = list.TrimEnd(","c, " "c)

                    If Not String.IsNullOrEmpty(list) Then
                        content = $"{sql.Replace(videoId, list)};"
                    End If
                ElseIf result = DialogResult.No Then
                    ' No writes one id per line. Any other answer leaves content as Nothing, so
                    ' nothing is written.
                    content = String.Empty

                    For Each id In InvalidVideos
                        content = $"{content}{id.ToString()}{vbCrLf}"
                    Next
                End If

                If Not String.IsNullOrEmpty(content) Then
                    ' GetTempFileName creates an empty file. FileMode.Create then reuses it and
                    ' writes the content, and the file is left in the temp folder after it is
                    ' opened.
                    Dim filePath As String = Path.GetTempFileName()

                    Using stream As FileStream = New FileStream(filePath, FileMode.Create)
                        Using writer As StreamWriter = New StreamWriter(stream)
                            writer.WriteLine(content)
                        End Using
                    End Using

                    ' The file is opened for viewing after both writers are disposed, so the text
                    ' is flushed before the editor reads it.
                    Process.Start("notepad.exe", filePath)
                End If
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{9BF87D89-BE48-47C3-9FE4-F5C0EAFCB127}")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the video resource list's context menu on each right click, depending on whether
    ''' the pointer is over an item. The menu is assigned during MouseDown so that the menu shown
    ''' for this click matches the hit test. Empty space offers only Add; an item adds Open, Save
    ''' As, Delete and Rename, with separators.
    ''' </summary>
    Private Sub VideoResourcesListView_MouseDown(sender As Object, e As MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            Dim hitTest As ListViewItem = videoResourcesListView.GetItemAt(e.X, e.Y)
            If hitTest Is Nothing Then
                Dim popupMenu As ContextMenu = New ContextMenu()
                Dim itemAdd As MenuItem = New MenuItem()
                itemAdd.Text = "Add &Resource"
                popupMenu.MenuItems.Add(itemAdd)

                AddHandler itemAdd.Click, AddressOf AddResource
                videoResourcesListView.ContextMenu = popupMenu
            Else
                Dim selItem As ListViewItem = videoResourcesListView.GetItemAt(e.X, e.Y)
                Dim popupMenu As ContextMenu = New ContextMenu()
                Dim itemOpen As MenuItem = New MenuItem()
                Dim itemSaveAs As MenuItem = New MenuItem()
                Dim itemAdd As MenuItem = New MenuItem()
                Dim itemDelete As MenuItem = New MenuItem()
                Dim itemRename As MenuItem = New MenuItem()

                itemOpen.Text = "Open"
                popupMenu.MenuItems.Add(itemOpen)

                itemSaveAs.Text = "Save As..."
                popupMenu.MenuItems.Add(itemSaveAs)
                popupMenu.MenuItems.Add("-")

                itemAdd.Text = "Add &Resource"
                popupMenu.MenuItems.Add(itemAdd)

                itemDelete.Text = "Delete &Resource"
                popupMenu.MenuItems.Add(itemDelete)

                popupMenu.MenuItems.Add("-")
                itemRename.Text = "Rename"
                popupMenu.MenuItems.Add(itemRename)

                ' Open reuses the list's double-click handler. Every item's Click handler is
                ' attached to a new MenuItem each time, so earlier menus keep their own handlers.
                AddHandler itemOpen.Click, AddressOf VideoResources_DblClick
                AddHandler itemSaveAs.Click, AddressOf SaveResource
                AddHandler itemAdd.Click, AddressOf AddResource
                AddHandler itemDelete.Click, AddressOf RemoveResource
                AddHandler itemRename.Click, AddressOf RenameResource

                videoResourcesListView.ContextMenu = popupMenu
            End If
        End If
    End Sub

#Region "Audio"

    ''' <summary>
    ''' Same pattern for audio chapters. Empty space offers Add Chapter; an item offers Play, Add,
    ''' Delete and Rename. Both branches swallow any exception, so a failure leaves the previous
    ''' menu assigned.
    ''' </summary>
    Private Sub audioChaptersListView_MouseDown(sender As Object, e As MouseEventArgs) Handles audioChaptersListView.MouseDown
        If e.Button = MouseButtons.Right Then
            Dim hitTest As ListViewItem = audioChaptersListView.GetItemAt(e.X, e.Y)
            If hitTest Is Nothing Then
                Try
                    Dim selItem As ListViewItem = audioChaptersListView.GetItemAt(e.X, e.Y)
                    Dim popupMenu As ContextMenu = New ContextMenu()
                    Dim itemAdd As MenuItem = New MenuItem()
                    itemAdd.Text = "Add Chapter"
                    popupMenu.MenuItems.Add(itemAdd)
                    AddHandler itemAdd.Click, AddressOf AudioAddChapter
                    audioChaptersListView.ContextMenu = popupMenu
                Catch ex As Exception

                End Try
            Else
                Try

                    Dim selItem As ListViewItem = audioChaptersListView.GetItemAt(e.X, e.Y)
                    Dim popupMenu As ContextMenu = New ContextMenu()
                    Dim itemPlay As MenuItem = New MenuItem()
                    Dim itemAdd As MenuItem = New MenuItem()
                    Dim itemRename As MenuItem = New MenuItem()
                    Dim itemDelete As MenuItem = New MenuItem()

                    itemPlay.Text = "Play"
                    popupMenu.MenuItems.Add(itemPlay)
                    popupMenu.MenuItems.Add("-")
                    itemAdd.Text = "Add Chapter"
                    popupMenu.MenuItems.Add(itemAdd)
                    itemDelete.Text = "Delete Chapter"
                    popupMenu.MenuItems.Add(itemDelete)
                    popupMenu.MenuItems.Add("-")
                    itemRename.Text = "Rename"
                    popupMenu.MenuItems.Add(itemRename)


                    AddHandler itemAdd.Click, AddressOf AudioAddChapter
                    AddHandler itemPlay.Click, AddressOf AudioPlayChapter
                    AddHandler itemDelete.Click, AddressOf AudioRemoveChapter
                    AddHandler itemRename.Click, AddressOf AudioRenameChapter
                    audioChaptersListView.ContextMenu = popupMenu
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the video resource menu but wires the audio resource handlers. This handler has no
    ''' exception guard, unlike the chapter and image file handlers.
    ''' </summary>
    Private Sub audioResourcesListView_MouseDown(sender As Object, e As MouseEventArgs) Handles audioResourcesListView.MouseDown
        If e.Button = MouseButtons.Right Then
            Dim hitTest As ListViewItem = audioResourcesListView.GetItemAt(e.X, e.Y)
            If hitTest Is Nothing Then
                Dim popupMenu As ContextMenu = New ContextMenu()
                Dim itemAdd As MenuItem = New MenuItem()
                itemAdd.Text = "Add &Resource"
                popupMenu.MenuItems.Add(itemAdd)
                AddHandler itemAdd.Click, AddressOf AudioAddResource
                audioResourcesListView.ContextMenu = popupMenu
            Else
                Dim selItem As ListViewItem = audioResourcesListView.GetItemAt(e.X, e.Y)
                Dim popupMenu As ContextMenu = New ContextMenu()
                Dim itemOpen As MenuItem = New MenuItem()
                Dim itemSaveAs As MenuItem = New MenuItem()
                Dim itemAdd As MenuItem = New MenuItem()
                Dim itemDelete As MenuItem = New MenuItem()
                Dim itemRename As MenuItem = New MenuItem()

                itemOpen.Text = "Open"
                popupMenu.MenuItems.Add(itemOpen)
                itemSaveAs.Text = "Save As..."
                popupMenu.MenuItems.Add(itemSaveAs)
                popupMenu.MenuItems.Add("-")
                itemAdd.Text = "Add &Resource"
                popupMenu.MenuItems.Add(itemAdd)
                itemDelete.Text = "Delete &Resource"
                popupMenu.MenuItems.Add(itemDelete)
                popupMenu.MenuItems.Add("-")
                itemRename.Text = "Rename"
                popupMenu.MenuItems.Add(itemRename)

                AddHandler itemOpen.Click, AddressOf AudioResources_DblClick
                AddHandler itemSaveAs.Click, AddressOf AudioSaveResource
                AddHandler itemAdd.Click, AddressOf AudioAddResource
                AddHandler itemDelete.Click, AddressOf AudioRemoveResource
                AddHandler itemRename.Click, AddressOf AudioRenameResource
                audioResourcesListView.ContextMenu = popupMenu
            End If
        End If
    End Sub

#End Region

#Region "Image"

    ''' <summary>
    ''' Image files follow the chapter pattern. Empty space offers Add Image; an item offers Open,
    ''' Add, Delete and Rename, and Open reuses the list's double-click handler. Exceptions are
    ''' swallowed in both branches.
    ''' </summary>
    Private Sub imageFilesListView_MouseDown(sender As Object, e As MouseEventArgs) Handles imageFilesListView.MouseDown
        If e.Button = MouseButtons.Right Then
            Dim hitTest As ListViewItem = imageFilesListView.GetItemAt(e.X, e.Y)

            If hitTest Is Nothing Then
                Try
                    Dim selItem As ListViewItem = imageFilesListView.GetItemAt(e.X, e.Y)
                    Dim popupMenu As ContextMenu = New ContextMenu()
                    Dim itemAdd As MenuItem = New MenuItem()
                    itemAdd.Text = "Add Image"
                    popupMenu.MenuItems.Add(itemAdd)
                    AddHandler itemAdd.Click, AddressOf ImageAddFile
                    imageFilesListView.ContextMenu = popupMenu
                Catch ex As Exception

                End Try
            Else
                Try
                    Dim selItem As ListViewItem = imageFilesListView.GetItemAt(e.X, e.Y)
                    Dim popupMenu As ContextMenu = New ContextMenu()
                    Dim itemOpen As MenuItem = New MenuItem()
                    Dim itemAdd As MenuItem = New MenuItem()
                    Dim itemRename As MenuItem = New MenuItem()
                    Dim itemDelete As MenuItem = New MenuItem()

                    itemOpen.Text = "Open"
                    popupMenu.MenuItems.Add(itemOpen)
                    popupMenu.MenuItems.Add("-")
                    itemAdd.Text = "Add Image"
                    popupMenu.MenuItems.Add(itemAdd)
                    itemDelete.Text = "Delete Image"
                    popupMenu.MenuItems.Add(itemDelete)
                    popupMenu.MenuItems.Add("-")
                    itemRename.Text = "Rename"
                    popupMenu.MenuItems.Add(itemRename)


                    AddHandler itemAdd.Click, AddressOf ImageAddFile
                    AddHandler itemOpen.Click, AddressOf imageFilesListView_DoubleClick
                    AddHandler itemDelete.Click, AddressOf ImageRemoveFile
                    AddHandler itemRename.Click, AddressOf ImageRenameFile
                    imageFilesListView.ContextMenu = popupMenu
                Catch ex As Exception
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Mirrors the video resource menu for image resources, wiring Open, Save As, Add, Delete and
    ''' Rename to the image resource handlers.
    ''' </summary>
    Private Sub imageResourcesListView_MouseDown(sender As Object, e As MouseEventArgs) Handles imageResourcesListView.MouseDown
        If e.Button = MouseButtons.Right Then
            Dim hitTest As ListViewItem = imageResourcesListView.GetItemAt(e.X, e.Y)
            If hitTest Is Nothing Then
                Dim popupMenu As ContextMenu = New ContextMenu()
                Dim itemAdd As MenuItem = New MenuItem()
                itemAdd.Text = "Add &Resource"
                popupMenu.MenuItems.Add(itemAdd)
                AddHandler itemAdd.Click, AddressOf ImageAddResource
                imageResourcesListView.ContextMenu = popupMenu
            Else
                Dim selItem As ListViewItem = imageResourcesListView.GetItemAt(e.X, e.Y)
                Dim popupMenu As ContextMenu = New ContextMenu()
                Dim itemOpen As MenuItem = New MenuItem()
                Dim itemSaveAs As MenuItem = New MenuItem()
                Dim itemAdd As MenuItem = New MenuItem()
                Dim itemDelete As MenuItem = New MenuItem()
                Dim itemRename As MenuItem = New MenuItem()

                itemOpen.Text = "Open"
                popupMenu.MenuItems.Add(itemOpen)
                itemSaveAs.Text = "Save As..."
                popupMenu.MenuItems.Add(itemSaveAs)
                popupMenu.MenuItems.Add("-")
                itemAdd.Text = "Add &Resource"
                popupMenu.MenuItems.Add(itemAdd)
                itemDelete.Text = "Delete &Resource"
                popupMenu.MenuItems.Add(itemDelete)
                popupMenu.MenuItems.Add("-")
                itemRename.Text = "Rename"
                popupMenu.MenuItems.Add(itemRename)

                AddHandler itemOpen.Click, AddressOf ImageResources_DblClick
                AddHandler itemSaveAs.Click, AddressOf ImageSaveResource
                AddHandler itemAdd.Click, AddressOf ImageAddResource
                AddHandler itemDelete.Click, AddressOf ImageRemoveResource
                AddHandler itemRename.Click, AddressOf ImageRenameResource
                imageResourcesListView.ContextMenu = popupMenu
            End If
        End If
    End Sub

#End Region

#Region "file and video import"
#End Region

End Class

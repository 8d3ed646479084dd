Imports System.IO
Imports System.Xml.Linq
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Data.Local
Imports FenviNor
Imports FenviNor.Log

''' <summary>
''' Working-item (shared folder) editing, the DVR window state, audio durations and the shared
''' paths other classes read.
''' </summary>
Partial Public Class LibraryMain

    ''' <summary>Sub folders of the data path: audio files and resource files.</summary>
    Public Const LANAudioPath As String = "Audio"
    Public Const LANResourcesPath As String = "Resources"

    ''' <summary>Set after a licence key was accepted, so the next expiry tick checks the videos again.</summary>
    Public Shared ReValidateLicensedVideos As Boolean = False
    ''' <summary>Number of library videos whose licence is valid (total minus InvalidVideos).</summary>
    Public Shared availableVideos As Integer = 0

#Region "Working item resources"

    Private Sub ShiftCLKResourceUp(ByVal sourceClk As CLK)
        ShiftCLKResource(sourceClk, -1)
    End Sub

    Private Sub ShiftCLKResourceDown(ByVal sourceClk As CLK)
        ShiftCLKResource(sourceClk, 1)
    End Sub

    ''' <summary>
    ''' Moves the selected resource of the package one place (offset -1 up, +1 down), saves the
    ''' package and selects the resource again at its new place.
    ''' </summary>
    Private Sub ShiftCLKResource(ByVal sourceClk As CLK, ByVal offset As Integer)
        Try
            If sourceClk Is Nothing Then Return
            Dim targetListView As ListView = If(sourceClk.ObjectTypeValue = CLK.OBJECT_TYPE.AUDIO, audioResourcesListView, videoResourcesListView)
            If targetListView.SelectedItems.Count = 0 Then Return
            Dim listViewItemIndex As Integer = targetListView.SelectedItems(0).Index
            Dim targetResource As CLKFileItem = CType(targetListView.SelectedItems(0).Tag, CLKFileItem)
            Dim position As Integer = sourceClk.Resources.IndexOf(targetResource)
            Dim newPosition As Integer = position + offset
            If position < 0 OrElse newPosition < 0 OrElse newPosition >= sourceClk.Resources.Count Then
                targetListView.Focus()
                Return
            End If

            sourceClk.Resources(position) = sourceClk.Resources(newPosition)
            sourceClk.Resources(newPosition) = targetResource
            sourceClk.Save.Save(sourceClk.BaseUrl, SaveOptions.None)
            libraryTreeView.SelectedNode.Tag = sourceClk

            RefreshCLKResources(sourceClk)
            targetListView.Items(listViewItemIndex + offset).Selected = True
            targetListView.Items(listViewItemIndex + offset).EnsureVisible()
            targetListView.Focus()
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{6D7E8F90-A1B2-43C4-95D6-E7F8091A2B3C}")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected working item: its .clk file and the folder of its files beside it,
    ''' after the user confirms.
    ''' </summary>
    Private Sub DeleteWorkingFolderItem()
        Dim node As TreeNode = libraryTreeView.SelectedNode
        If node Is Nothing Then Return
        Dim clk = TryCast(node.Tag, CLK)
        If clk Is Nothing OrElse String.IsNullOrEmpty(clk.BaseUrl) Then Return

        If MsgBox(String.Format("Are you sure you want to delete '{0}' from the shared folder?", clk.Title), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Me.Text) <> MsgBoxResult.Yes Then Return

        Try
            Cursor = Cursors.WaitCursor
            StopVideoPlayer()
            Dim filesDirPath As String = Path.Combine(Path.GetDirectoryName(clk.BaseUrl), Path.GetFileNameWithoutExtension(clk.BaseUrl))
            If Directory.Exists(filesDirPath) Then Directory.Delete(filesDirPath, True)
            If File.Exists(clk.BaseUrl) Then
                File.SetAttributes(clk.BaseUrl, FileAttributes.Normal)
                File.Delete(clk.BaseUrl)
            End If
            node.Remove()
            _browsingObject = Nothing
        Catch ex As Exception
            MsgBox(String.Format("ElvaRia Publisher could not delete the selected item.{0}Error: {1}", vbCrLf, ex.Message), MsgBoxStyle.Exclamation, Me.Text)
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{7E8F90A1-B2C3-44D5-A6E7-F8091A2B3C4D}")
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Fills the shared root (the first node below the library root) with one node per enabled
    ''' shared folder and, below each, its packages: every catalogue "&lt;name&gt;.xml" under
    ''' DataPath\Shared\folder path that has the folder "&lt;name&gt;" of its files beside it.
    ''' </summary>
    Private Sub LoadShareFolderItems(ByVal globalRootNode As TreeNode)
        Dim sharedRootNode As TreeNode = globalRootNode.Nodes.Cast(Of TreeNode)().FirstOrDefault(Function(n) n.Tag Is RootFolder.Instance)
        If sharedRootNode Is Nothing Then Return

        For Each folder In _sharedFolders.Where(Function(f) f.IsEnabled)
            Dim folderNode As TreeNode = Nothing
            Dim packages As New List(Of CLK)
            Try
                Dim folderPath As String = Path.Combine(DataPath, "Shared", folder.Path)
                If Directory.Exists(folderPath) Then
                    For Each clkFilePath In Directory.GetFiles(folderPath, "*.xml", SearchOption.AllDirectories).Where(AddressOf RemoteService.IsCatalogue)
                        Try
                            Dim package As CLK = CLK.LoadXml(clkFilePath)
                            package.BaseUrl = clkFilePath
                            packages.Add(package)
                        Catch ex As Exception
                            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, String.Format("Cannot read the working item {0}.", clkFilePath), "{8F90A1B2-C3D4-45E6-B7F8-091A2B3C4D5E}")
                        End Try
                    Next
                End If
            Catch ex As Exception
                Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{90A1B2C3-D4E5-46F7-8091-A2B3C4D5E6F7}")
            End Try

            Dispatch(Sub()
                         folderNode = New TreeNode With {.Text = folder.Name, .Tag = folder, .ImageIndex = ElvaRia.CvImageList.ImageIndexes.Share, .SelectedImageIndex = ElvaRia.CvImageList.ImageIndexes.Share}
                         sharedRootNode.Nodes.Add(folderNode)
                     End Sub)
            For Each package As CLK In packages.OrderBy(Function(c) c.Title)
                Dim item As CLK = package
                Dispatch(Sub() AddCLK(folder, item))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Imports every package below a shared folder node into the library category node: packages
    ''' become records (ImportCLKToLibrary), sub folders become categories of the same name
    ''' (reused when the category already has one).
    ''' </summary>
    Private Sub ImportBulkMediaStoreContentsToLibrary(ByVal srcNode As TreeNode, ByVal destinationNode As TreeNode)
        If srcNode Is Nothing OrElse destinationNode Is Nothing Then Return
        Dim datasource = Me.GetService(Of DirectLibraryDataSource)()
        For Each childNode As TreeNode In srcNode.Nodes.Cast(Of TreeNode)().ToList()
            If TypeOf childNode.Tag Is CLK Then
                ImportCLKToLibrary(childNode, destinationNode, datasource)
            ElseIf childNode.Nodes.Count > 0 Then
                Dim subCategoryNode As TreeNode = If(CategoryExists(childNode.Text, destinationNode), CreateNewCategory(destinationNode, childNode.Text))
                ImportBulkMediaStoreContentsToLibrary(childNode, subCategoryNode)
            End If
        Next
    End Sub

#End Region

#Region "Binary data folder menu items"

    Private _menuOpenBinaryFolder As MenuItem
    Private _menuSeparatorBeforeOpenBinaryPath As MenuItem

    ''' <summary>
    ''' Tools > Open Binary Data Folder (shown with binary content removal): opens the library's
    ''' data folder. Created and placed after Binary Content Removal on first use.
    ''' </summary>
    Private ReadOnly Property menuOpenBinaryFolder As MenuItem
        Get
            EnsureBinaryFolderMenuItems()
            Return _menuOpenBinaryFolder
        End Get
    End Property

    Private ReadOnly Property menuSeparatorBeforeOpenBinaryPath As MenuItem
        Get
            EnsureBinaryFolderMenuItems()
            Return _menuSeparatorBeforeOpenBinaryPath
        End Get
    End Property

    Private Sub EnsureBinaryFolderMenuItems()
        If _menuOpenBinaryFolder IsNot Nothing Then Return
        _menuSeparatorBeforeOpenBinaryPath = New MenuItem("-") With {.Visible = False}
        _menuOpenBinaryFolder = New MenuItem("Open Binary Data Folder...") With {.Visible = False}
        AddHandler _menuOpenBinaryFolder.Click, Sub(sender, e)
                                                     If Not String.IsNullOrEmpty(DataPath) AndAlso Directory.Exists(DataPath) Then Process.Start(DataPath)
                                                 End Sub
        Dim position As Integer = toolsMenuItem.MenuItems.IndexOf(binaryContentDeletionMenuItem) + 1
        toolsMenuItem.MenuItems.Add(position, _menuSeparatorBeforeOpenBinaryPath)
        toolsMenuItem.MenuItems.Add(position + 1, _menuOpenBinaryFolder)
    End Sub

#End Region

#Region "Helpers"

    Private Function IsDVRDisposed(ByVal dvr As Form) As Boolean
        Return dvr Is Nothing OrElse dvr.IsDisposed OrElse dvr.Disposing
    End Function

    ''' <summary>Manual synchronisation needs the Intel encoder, which Windows XP (5.x) lacks.</summary>
    Private Function IsIntelEncoderSupported() As Boolean
        Dim os As OperatingSystem = Environment.OSVersion
        Return Not (os.Platform = PlatformID.Win32NT AndAlso os.Version.Major < 6)
    End Function

    ''' <summary>The total length of an audio record's chapters, as hh:mm:ss.</summary>
    Private Function UpdateAudioDuration(ByVal recordId As Integer) As String
        Dim totalSeconds As Integer = 0
        Dim datasource = Me.GetService(Of DirectLibraryDataSource)()
        If datasource IsNot Nothing Then
            datasource.LoadAudioChapter(recordId)
            totalSeconds = datasource.RawData.CV_AudioChapters.Where(Function(row) row.AudioID = recordId).Sum(Function(row) row.ChapterTime)
            Using writer As New CvdbWriter(LibraryDatabasePath)
                writer.UpdateVideoDuration(recordId, TimeNotation(totalSeconds), datasource.RawData)
            End Using
        End If
        Return TimeNotation(totalSeconds)
    End Function

    ''' <summary>Length of an audio file in whole seconds (0 when it can't be read).</summary>
    Private Function CalculateAudioDuration(ByVal filePath As String) As Integer
        Try
            Using calculator As New CvCalculator()
                Return CInt(Math.Round(calculator.CalculateVideoDuration(filePath)))
            End Using
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, String.Format("Cannot read the duration of {0}.", filePath), "{A1B2C3D4-E5F6-4708-9A1B-2C3D4E5F6071}")
            Return 0
        End Try
    End Function

    ''' <summary>An owned form of type T (reused when open), initialised with this window's services.</summary>
    Private Function GetChildForm(Of T As {New, Form})(ByVal parentProvider As IServiceProvider) As T
        Return GetLibraryChildForm(Of T)(Nothing)
    End Function

    ''' <summary>
    ''' Media Store items live in a folder named after their asset ID (ShareDataImporter.GetFileName
    ''' keeps only its digits), so the ID is the name of the folder holding the .clk file.
    ''' </summary>
    Private Function ParseTermUpdateAssetId(ByVal baseUrl As String) As ULong
        Dim assetId As ULong = 0
        If String.IsNullOrEmpty(baseUrl) Then Return 0
        ULong.TryParse(Path.GetFileName(Path.GetDirectoryName(baseUrl)), assetId)
        Return assetId
    End Function

    ''' <summary>Records in the package that it was imported as library record newRecordId, and saves it.</summary>
    Private Sub UpdateClkImportInfo(ByVal srcNode As TreeNode, ByVal srcClk As CLK, ByVal newRecordId As Integer)
        srcClk.ImportedRecordId = newRecordId
        srcClk.Save.Save(srcClk.BaseUrl, SaveOptions.None)
        srcNode.Tag = srcClk
    End Sub

#End Region

End Class

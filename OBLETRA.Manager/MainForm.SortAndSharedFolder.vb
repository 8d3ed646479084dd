' Handles the transcode-queue menu, the search result ordering and the saving of finished imports.
' The convert menu works from the focused queue row's TCQTag and starts an import whose mode
' depends on the row's audio content and on standalone mode. The ordering menu installs one of the
' Lucene hit comparators in _sortHandler, flips each menu item's Tag and icon for the next click,
' and then runs the search again. Saving output follows one of two paths. SaveToSharedFolder and
' SaveSubtitlesToSharedFolder move encrypted chapters into a unique shared folder with a CLK XML
' file beside it. SaveFiles and SaveSubtitles move or merge the outputs into a user directory, and
' they build their target names through GenerateFullPath.
Imports System.Threading
Imports System.Xml
Imports System.Xml.Xsl
Imports CaptureAndConvert
Imports CaptureAndConvert.CCDeviceSource
Imports CaptureAndConvert.Utilities
Imports ElvaRia.Base
Imports ElvaRia.Base.API247
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Components.ConfigFile
Imports ElvaRia.Components.MediaEditor.Srt
Imports ElvaRia.IO
Imports ElvaRia.Upload.Components
Imports Lucene.Net
Imports Lucene.Net.Store
Imports Lucene.Net.Documents
Imports Lucene.Net.Analysis.Standard
Imports Lucene.Net.Index
Imports Lucene.Net.QueryParsers
Imports Lucene.Net.Search
Imports Microsoft.Win32
Imports Lucene.Net.Search.CustomOrderedHits
Imports ElvaRia.Components.MediaEditor
Imports System.IO
Imports System.Text.RegularExpressions
Imports OBLETRA.Manager.TCQTagEx
Imports ElvaRia.VideoStitcher
Imports ElvaRia.Components
Imports ElvaRia.Components.Configuration
Imports System.ComponentModel
Imports Lucene.Net.QueryParsers.QueryParser
Imports ElvaRia.Resources
Imports ElvaRia.Components.ProfileManager

Partial Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IServiceProvider

#Region "Searching"

#End Region

#Region "Transcoding"
    ''' <summary>
    ''' Runs each time the convert menu opens for the focused queue row. Most items get Visible
    ''' copied from Enabled, so a disabled item is also hidden. The cancel branch is the exception:
    ''' it disables everything but leaves some visibility unchanged.
    ''' </summary>
    Private Sub convertDropDownMenu_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles convertDropDownMenu.Opening
        Dim enableImport = False
        ' The focused row's Tag is cast with CType, so a row whose Tag is not a TCQTag throws
        ' InvalidCastException here.
        Dim dd = CType(transcodeQueueForAShowTable.TableModel.Rows(transcodeQueueForAShowTable.FocusedCell.Row).Tag, TCQTag).EqTag
        ' Find calls dd.ShowDropDownMenu as the predicate, which gives the first matching
        ' sub-channel or Nothing.
        Dim subChannel = dd.OBLETRA.SubChannelList.Find(AddressOf dd.ShowDropDownMenu)
        ' Import is offered only when a matching sub-channel allows the output menu and the
        ' application is not in standalone mode.
        If Not IsNothing(subChannel) AndAlso subChannel.ShowDropDownOutputMenu() Then
            If (Not Envt.Standalone) Then
                enableImport = True
            End If
        End If

        miImport.Enabled = enableImport
        miImport.Visible = miImport.Enabled

        ' When the focused cell already shows the Cancel action, the row is busy. Every item is
        ' disabled and the method returns before the normal visibility rules below.
        If transcodeQueueForAShowTable.TableModel.Rows(transcodeQueueForAShowTable.FocusedCell.Row).Cells(transcodeQueueForAShowTable.FocusedCell.Column).Text = GetActionStr(Actions.Cancel) Then
            ' DABT devices hide all video exports. A standalone, non-DABT row hides MP3 and shows
            ' the standalone MPEG4 item, which is disabled in this state.
            If dd.OBLETRA.IsDABTDevice Then
                miExportWMV.Visible = False
                miExportMPEG4_240.Visible = False
                miExportMPEG4_720.Visible = False
                miExportMPEG4_Standalone.Visible = False
            ElseIf Envt.Standalone Then
                miExportMPEG4_Standalone.Visible = True
                miExportMP3_32k.Visible = False
                miExportMP3_128k.Visible = False
            End If

            miImport.Enabled = False
            miExportWMV.Enabled = False
            miExportMPEG4_240.Enabled = False
            miExportMPEG4_720.Enabled = False
            miExportMP3_32k.Enabled = False
            miExportMP3_128k.Enabled = False
            miExportMPEG4_Standalone.Enabled = False

            Return
        End If
        ' The standalone MPEG4 export needs standalone mode and a non-DABT device. Trace for a
        ' standalone, non-DABT row: enableImport stays False, so the 240 and 720 MPEG4 items and
        ' both MP3 items are hidden, and only the standalone MPEG4 item shows.
        miExportMPEG4_Standalone.Enabled = Envt.Standalone AndAlso (Not dd.OBLETRA.IsDABTDevice)
        miExportMPEG4_Standalone.Visible = miExportMPEG4_Standalone.Enabled
        miExportMPEG4_240.Enabled = enableImport
        miExportMPEG4_240.Visible = miExportMPEG4_240.Enabled
        miExportMPEG4_720.Enabled = enableImport
        miExportMPEG4_720.Visible = miExportMPEG4_720.Enabled

        ' DABT devices get both MP3 exports even when import is not enabled.
        miExportMP3_32k.Enabled = enableImport OrElse dd.OBLETRA.IsDABTDevice
        miExportMP3_32k.Visible = miExportMP3_32k.Enabled
        miExportMP3_128k.Enabled = enableImport OrElse dd.OBLETRA.IsDABTDevice
        miExportMP3_128k.Visible = miExportMP3_128k.Enabled
        ' WMV output is controlled only by configuration, whatever the device or mode.
        miExportWMV.Visible = CConfig.TalmeNex.EnableWMVOutput
        miExportWMV.Enabled = CConfig.TalmeNex.EnableWMVOutput
    End Sub

    Private Sub ImportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miImport.Click
        ' Any exception from choosing or starting the import is logged and shown as a system-modal
        ' message, so it does not leave the click handler.
        Try
            CheckAndStartImport()
        Catch ex As Exception
            LogException(ex)
            MsgBox("ElvaRia 24-7 Manager encountered an error whilst transcoding a video." + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, Me.Text)
        End Try
    End Sub

    ''' <summary>
    ''' Works out the transcode mode for the focused queue row and passes it to StartImport.
    ''' </summary>
    Private Sub CheckAndStartImport()
        Dim eqtag As EQTag = CType(transcodeQueueForAShowTable.TableModel.Rows(transcodeQueueForAShowTable.FocusedCell.Row).Tag, TCQTag).EqTag
        ' For OGG sources the container is probed, and IsAudioOnly is set before the audio-only
        ' check below runs.
        If eqtag.AudioEncodeType = CaptureAndConvert.AudioEncodingType.OGG Then
            eqtag.IsAudioOnly = DirectShowUtils.Instance.ContainerHasAudioDataOnly(GetApplicationSource(), eqtag.FileName, eqtag.AudioEncodeType)
        End If
        Dim transCodeMode As TCQTransCodeMode = TCQTransCodeMode.MPEG4
        If eqtag.IsVideoContainsAudioDataOnly() Then
            transCodeMode = TCQTransCodeMode.MP3
        End If
        ' TCQTransCodeMode is combined as flags. For example, an audio-only source in standalone
        ' mode starts with MP3 Or SaveFiles.
        If Envt.Standalone Then
            transCodeMode = transCodeMode Or TCQTransCodeMode.SaveFiles
        End If
        StartImport(transCodeMode)
    End Sub


    Private Sub CancelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Passes straight to CancelImport with no extra checks.
        CancelImport()
    End Sub

#End Region

#Region "Search control"

    ''' <summary>
    ''' Each public Sort* function has the (hits, x, y) shape stored in _sortHandler, where x and y
    ''' are indexes into the Lucene hits.
    ''' </summary>
    Public Function SortByBroadDateAsc(ByVal hits As Search.Hits, ByVal x As Integer, ByVal y As Integer) As Integer
        Return SortByBroadDate(hits, x, y, True)
    End Function

    Public Function SortByBroadDateDesc(ByVal hits As Search.Hits, ByVal x As Integer, ByVal y As Integer) As Integer
        Return SortByBroadDate(hits, x, y, False)
    End Function

    Public Function SortByChannelAsc(ByVal hits As Search.Hits, ByVal x As Integer, ByVal y As Integer) As Integer
        Return SortByChannel(hits, x, y, True)
    End Function

    Public Function SortByChannelDesc(ByVal hits As Search.Hits, ByVal x As Integer, ByVal y As Integer) As Integer
        Return SortByChannel(hits, x, y, False)
    End Function

    Private Function SortByChannel(ByVal hits As Search.Hits, ByVal x As Integer, ByVal y As Integer, ByVal Asc As Boolean) As Integer
        ' Asc becomes a multiplier of 1 or -1, and negating the comparison reverses the order. For
        ' example, "abc" against "ABD" gives a negative result ascending and a positive one
        ' descending.
        Dim iAsc = CInt(IIf(Asc = False, -1, 1))
        Dim strChannelX As String = hits.Doc(x).[Get]("channel")
        Dim strChannelY As String = hits.Doc(y).[Get]("channel")
        ' Channels compare ordinally without regard to case. By StringComparer's rules a missing
        ' field, read as Nothing, sorts before any string.
        Return StringComparer.OrdinalIgnoreCase.Compare(strChannelX, strChannelY) * iAsc
    End Function

    Public Function SortByTitleAsc(ByVal hits As Search.Hits, ByVal x As Integer, ByVal y As Integer) As Integer
        Return SortByTitle(hits, x, y, True)
    End Function

    Public Function SortByTitleDesc(ByVal hits As Search.Hits, ByVal x As Integer, ByVal y As Integer) As Integer
        Return SortByTitle(hits, x, y, False)
    End Function

    Private Function SortByTitle(ByVal hits As Search.Hits, ByVal x As Integer, ByVal y As Integer, ByVal Asc As Boolean) As Integer
        Dim iAsc = CInt(IIf(Asc = False, -1, 1))
        Dim strTitleX As String = hits.Doc(x).[Get]("title")
        Dim strTitleY As String = hits.Doc(y).[Get]("title")
        Return StringComparer.OrdinalIgnoreCase.Compare(strTitleX, strTitleY) * iAsc
    End Function

    ''' <summary>
    ''' Builds the sort key from the broadcastdate field plus only the hour and minute of
    ''' broadcasttimestart, so seconds are dropped. A start time of 14:35:50 adds 14 hours and 35
    ''' minutes. CDate parses both fields using the current culture.
    ''' </summary>
    Private Function ToDateTime(ByVal Doc As Document) As Date
        Dim d As Date = CDate(Doc.[Get]("broadcastdate"))
        Dim broadTime As Date = CDate(Doc.[Get]("broadcasttimestart"))
        Return d.AddHours(broadTime.Hour).AddMinutes(broadTime.Minute)
    End Function

    Private Function SortByBroadDate(ByVal hits As Search.Hits, ByVal x As Integer, ByVal y As Integer, ByVal Asc As Boolean) As Integer
        Dim iAsc = CInt(IIf(Asc = False, -1, 1))
        Dim dateX = ToDateTime(hits.Doc(x))
        Dim dateY = ToDateTime(hits.Doc(y))
        ' Comparer.Default compares the boxed Date values through their own IComparable, and the
        ' direction multiplier is then applied.
        Return System.Collections.Comparer.[Default].Compare(dateX, dateY) * iAsc
    End Function

#End Region

#Region "Ordering menu"

    ''' <summary>
    ''' When the second search box has text, the cached search text is cleared and that text is
    ''' copied into the first box, before the reordered search runs again.
    ''' </summary>
    Private Sub clearPreSearch()
        If (txtSearch2.Text <> "") Then
            _searchtext = ""
            txtSearch1.Text = txtSearch2.Text
        End If
    End Sub


    ''' <summary>
    ''' The menu item's Tag holds the order to apply on this click. The matching comparator is
    ''' installed, then Tag and icon are flipped for the next click. Because InitializeSearchMenu
    ''' sets this Tag to DESC, the first click keeps descending order and the second click switches
    ''' to ascending.
    ''' </summary>
    Private Sub SetBroadcastDateOrder()
        clearPreSearch()
        If CInt(ToolStripMenuItemBroadcastDate.Tag) = Order.ASC Then
            _sortHandler = AddressOf SortByBroadDateAsc
            ToolStripMenuItemBroadcastDate.Tag = Order.DESC
            ToolStripMenuItemBroadcastDate.Image = iconImageList.Images(11)
        Else
            _sortHandler = AddressOf SortByBroadDateDesc
            ToolStripMenuItemBroadcastDate.Tag = Order.ASC
            ToolStripMenuItemBroadcastDate.Image = iconImageList.Images(10)
        End If
        ' Runs the search again with empty text so the results are rebuilt using the new
        ' _sortHandler.
        SearchSubtitle("", Nothing)
    End Sub

    Private Sub SetTitleOrder()
        clearPreSearch()
        ' The title Tag starts as ASC, so the first click here sorts titles ascending.
        If CInt(ToolStripMenuItemTitle.Tag) = Order.ASC Then
            _sortHandler = AddressOf SortByTitleAsc
            ToolStripMenuItemTitle.Tag = Order.DESC
            ToolStripMenuItemTitle.Image = iconImageList.Images(11)
        Else
            _sortHandler = AddressOf SortByTitleDesc
            ToolStripMenuItemTitle.Tag = Order.ASC
            ToolStripMenuItemTitle.Image = iconImageList.Images(10)
        End If
        SearchSubtitle("", Nothing)
    End Sub

    Private Sub SetChannelOrder()
        clearPreSearch()
        ' Same toggle as for titles: the first click after initialisation sorts channels
        ' ascending.
        If CInt(ToolStripMenuItemChannel.Tag) = Order.ASC Then
            _sortHandler = AddressOf SortByChannelAsc
            ToolStripMenuItemChannel.Tag = Order.DESC
            ToolStripMenuItemChannel.Image = iconImageList.Images(11)
        Else
            _sortHandler = AddressOf SortByChannelDesc
            ToolStripMenuItemChannel.Tag = Order.ASC
            ToolStripMenuItemChannel.Image = iconImageList.Images(10)
        End If
        SearchSubtitle("", Nothing)
    End Sub

    Private Sub pictureBoxOrderBy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pictureBoxOrderBy.Click
        ' Opens the ordering menu just below the picture box, aligned with its left edge.
        conMenuSearch.Show(pictureBoxOrderBy, New Point(0, pictureBoxOrderBy.Height))
    End Sub

    Private Sub pictureBoxOrderBy_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pictureBoxOrderBy.MouseEnter
        pictureBoxOrderBy.Cursor = Cursors.Hand
    End Sub

    Private Sub pictureBoxOrderBy_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pictureBoxOrderBy.MouseLeave
        pictureBoxOrderBy.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Must run before any Set*Order call, because those read the Tags set here with CInt. The
    ''' starting order is broadcast date, descending.
    ''' </summary>
    Private Sub InitializeSearchMenu()
        _sortHandler = AddressOf SortByBroadDateDesc
        ToolStripMenuItemBroadcastDate.Tag = Order.DESC
        ToolStripMenuItemBroadcastDate.Image = iconImageList.Images(11)
        ToolStripMenuItemTitle.Tag = Order.ASC
        ToolStripMenuItemTitle.Image = iconImageList.Images(10)
        ToolStripMenuItemChannel.Tag = Order.ASC
        ToolStripMenuItemChannel.Image = iconImageList.Images(10)
    End Sub

    Private Sub ToolStripMenuItemBroadcastDate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemBroadcastDate.Click
        SetBroadcastDateOrder()
    End Sub

    Private Sub ToolStripMenuItemChannel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemChannel.Click
        SetChannelOrder()
    End Sub

    Private Sub ToolStripMenuItemTitle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemTitle.Click
        SetTitleOrder()
    End Sub

    Private Sub channelLabel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblSelectedChannel.Resize
        ' Keeps the following labels 5 pixels to the right of the channel label. The live-stream
        ' icon is placed in that chain only while it is visible.
        If pbLiveStream.Visible Then
            pbLiveStream.Left = lblSelectedChannel.Left + lblSelectedChannel.Width + 5
            lblDiskSpace.Left = pbLiveStream.Left + pbLiveStream.Width + 5
        Else
            lblDiskSpace.Left = lblSelectedChannel.Left + lblSelectedChannel.Width + 5
        End If

    End Sub

#End Region

#Region "Shared folder"

    ''' <summary>
    ''' The return type is Object because no As clause is given, so callers use CStr. The title is
    ''' escaped first, and then "name", "name(1)", "name(2)"... are tried in turn. Both the folder
    ''' and the sibling .xml file must be absent, because SaveToSharedFolder creates both.
    ''' </summary>
    Private Function GetUniqueFolderName(ByVal videoTitle As String, ByVal dir As String)
        'get a unique folder name, if needed, attach (1), (2),... to the folder name
        Dim folderName = ElvaRia.IO.LongPath.EscapeFileName(videoTitle, "", True)
        Dim uniqueName As String = folderName
        Dim i As Integer = 0
        While (True)
            Dim folderPath = ElvaRia.IO.LongPath.Combine(dir, uniqueName)
            Dim filePath = folderPath + ".xml"
            'if folder name and file name conform is unique, then break out
            If (Not ElvaRia.IO.LongPathDirectory.Exists(folderPath) AndAlso Not ElvaRia.IO.LongPathFile.Exists(filePath)) Then
                Return uniqueName
            End If
            i += 1
            ' For example, if "News" or "News.xml" already exists in dir, the next candidate is
            ' "News(1)".
            uniqueName = String.Format("{0}({1})", folderName, i)
        End While
    End Function

    ''' <summary>
    ''' Creates a unique folder under DataPath\Shared\&lt;247 folder path&gt;. It moves and encrypts
    ''' each imported video there, writes the CLK XML beside the folder and registers the CLK.
    ''' targetFolder is returned ByRef so that subtitles can follow. The only return value is True;
    ''' failures surface as exceptions.
    ''' </summary>
    Private Function SaveToSharedFolder(ByVal tcTag As TCQTag, ByRef targetFolder As String) As Boolean
        Dim ratingInt = 0
        ' When the rating is not in the country list, IndexOf returns -1, so ratingInt becomes 0.
        ratingInt = Array.IndexOf(_culture.GetRatingsByCountry(_culture.CountryCode), tcTag.Rating) + 1 '0 unknown, 1 general, ...

        Dim newClk As New CLK With {.Title = tcTag.VideoTitle, .Audience = 0}

        ' StartTimeStamp is taken as a tick count added to DateTime.MinValue, and only the date
        ' part is kept below.
        Dim broadcastDate As DateTime = DateTime.MinValue : broadcastDate = broadcastDate.Add(New TimeSpan(tcTag.StartTimeStamp))
        With newClk
            .BroadcastDate = broadcastDate.Date
            .Description = tcTag.Description
            .LocalRefFactor = 8379
            .Rating = ratingInt
            .Source = tcTag.Source
            .Year = tcTag.ProductionYear
        End With

        Dim baseDir = ElvaRia.IO.LongPath.Combine(Envt.DataPath, "Shared", DirectCast(_247Folder.Instance, IFolder).Path)
        Dim folderName As String = CStr(GetUniqueFolderName(newClk.Title, baseDir))
        targetFolder = ElvaRia.IO.LongPath.Combine(baseDir, folderName)
        ElvaRia.IO.LongPathDirectory.Create(targetFolder)
        ' The CLK XML is a sibling file named after the folder, not a file inside it.
        Dim clkPath = targetFolder + ".xml"

        Dim enc As New Encryption
        Dim calculator As New FenviNor.CvCalculator
        Dim totalDuration = 0
        Dim chapterNames = GetChapterNames(tcTag)
        For i = 0 To tcTag.ImportingVideoFileList.Count - 1 'all imported videos
            Dim videoFile = tcTag.ImportingVideoFileList(i)
            ' Chapter files are renamed by their 1-based position with the original extension. For
            ' example, the third file "c.mp4" becomes "3.mp4", and its chapter Path becomes
            ' "folderName\3.mp4", relative to baseDir. chapterNames must have at least as many
            ' entries as there are files.
            Dim fileName = String.Format("{0}{1}", i + 1, IO.Path.GetExtension(videoFile))

            Dim videoChapter As New CLKChapter With {.Title = CStr(chapterNames(i)), .Path = folderName & "\" & fileName}
            With videoChapter
                ' Duration and MD5 are read from the source file before the move, so the checksum
                ' covers the unencrypted content.
                .Duration = CInt(VideoUtility.GetVideoDuration(videoFile, False))
                totalDuration += .Duration
                .Checksum = calculator.MD5CalcFile(tcTag.ImportingVideoFileList(i))
            End With
            newClk.Chapters.Add(videoChapter)

            fileName = System.IO.Path.Combine(targetFolder, fileName)
            ' Any existing file with the target name is removed first, because File.Move throws
            ' when the destination exists. Encryption then happens in place on the moved file.
            If IO.File.Exists(fileName) Then
                IO.File.Delete(fileName)
            End If
            IO.File.Move(tcTag.ImportingVideoFileList(i), fileName)
            enc.EncryptFile(fileName)
        Next

        newClk.Duration = DurationUtils.ToReadableDuration(totalDuration)
        newClk.BaseUrl = clkPath
        ' BaseUrl and Duration are set before Save builds the XML document, so both appear in the
        ' written file.
        Dim clkDoc = newClk.Save
        clkDoc.Save(clkPath, SaveOptions.None)

        SharedFolderService.AddCLK(_247Folder.Instance, newClk)

        Return True
    End Function

    ''' <summary>
    ''' if SRT files are generated, save them into Shared folder
    ''' </summary>
    Private Function SaveSubtitlesToSharedFolder(ByVal targetFolder As String, ByVal subtitleFileList As ArrayList, ByRef numberOfSrtImported As Integer) As Boolean
        Try
            ' The count is reset first and increases once per successful move. After an exception
            ' it therefore reports the files already moved, while the method returns False.
            numberOfSrtImported = 0
            ' An empty list counts as failure here, which differs from SaveSubtitles, where an
            ' empty set returns True.
            If subtitleFileList.Count = 0 Then
                Log("Subtitle file list size is 0!")
                Return False
            End If

            For i = 0 To subtitleFileList.Count - 1
                ' Subtitles are numbered 1.srt, 2.srt... in list order, the same numbering
                ' SaveToSharedFolder gives the video chapters.
                Dim srtFileName = IO.Path.Combine(targetFolder, (i + 1).ToString & ".srt")
                IO.File.Move(CType(subtitleFileList(i), String), srtFileName)
                numberOfSrtImported += 1
            Next
            Return True

        Catch ex As Exception
            LogException(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Standalone output goes to the user's target directory, or to My Documents when none is set.
    ''' MPEG4 output with more than one file is merged into one file; otherwise each file is moved.
    ''' </summary>
    Private Function SaveFiles(ByVal tcTag As TCQTag) As Boolean
        Dim success = False
        Dim targetDir As String
        'When saving files to standalone, the target folder is specified by user.
        If String.IsNullOrEmpty(tcTag.TargetDirectory) Then
            targetDir = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Else
            targetDir = tcTag.TargetDirectory
        End If

        ' CreateDirectory also creates any missing parent folders.
        If Not System.IO.Directory.Exists(targetDir) Then
            System.IO.Directory.CreateDirectory(targetDir)
        End If

        If (tcTag.TransCodeMode And TCQTransCodeMode.MPEG4) = TCQTransCodeMode.MPEG4 AndAlso tcTag.ImportingVideoFileList.Count > 1 Then
            Log("Start merging videos...")
            Dim fileName = String.Format("{0}{1}", tcTag.OutputFileNamePrefix, tcTag.OutputFileExtension)
            Dim filePath As String = GenerateFullPath(targetDir, fileName)
            success = MergeVideos(tcTag.ImportingVideoFileList, filePath)
        Else
            For i = 0 To tcTag.ImportingVideoFileList.Count - 1
                ' With prefix "Show", extension ".mp4" and sources "a.mp4" and "b.mp4", the
                ' outputs are "Show_a.mp4" and "Show_b.mp4". A single source gives just
                ' "Show.mp4".
                Dim fileName = String.Format("{0}_{1}{2}", tcTag.OutputFileNamePrefix, System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetFileName(tcTag.ImportingVideoFileList(i))), tcTag.OutputFileExtension)
                If (tcTag.ImportingVideoFileList.Count = 1) Then 'just use the prefix if only one file

                    fileName = String.Format("{0}{1}", tcTag.OutputFileNamePrefix, tcTag.OutputFileExtension)
                End If
                Dim filePath As String = GenerateFullPath(targetDir, fileName) 'generate the full output path

                ' Move errors are not caught here, so they reach the caller, and files moved
                ' earlier stay moved.
                System.IO.File.Move(tcTag.ImportingVideoFileList(i), filePath) 'move the file to the output path
                Log("Successfully output file: " & filePath)
            Next
            success = True
        End If

        Return success
    End Function

    ''' <summary>
    ''' Removes \ / : * ? " &lt; &gt; | from the file name only, not from dirPath. For example, "A:
    ''' B?" becomes "A B". An existing target is deleted so the later Move does not fail. If that
    ''' delete fails, it is logged and the path is still returned.
    ''' </summary>
    Private Function GenerateFullPath(ByVal dirPath As String, ByVal fileName As String) As String
        Dim rgs = New Regex("[\\\/\:\*\?\""\<\>\|]")
        Dim finalFileName = rgs.Replace(fileName, String.Empty)
        Dim filePath As String = System.IO.Path.Combine(dirPath, finalFileName)
        Try
            If System.IO.File.Exists(filePath) Then
                System.IO.File.Delete(filePath)
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
        Return filePath
    End Function

    ''' <summary>
    ''' Converts each chapter to a .ts file next to its source, then stitches the .ts files into
    ''' outputFilePath. Each stage is polled every 150 ms until GetProgress reaches 100, which
    ''' blocks the calling thread. Returns True only when the stitch completes.
    ''' </summary>
    Private Function MergeVideos(chapterFilePaths As List(Of String), outputFilePath As String) As Boolean
        Dim success As Boolean = False
        Dim stitcher As ElvaRia.VideoStitcher.VideoStitcher = Nothing
        Dim transportChapterFilePaths As List(Of String) = Nothing
        Try
            Try
                stitcher = New ElvaRia.VideoStitcher.VideoStitcher()
            Catch ex As FFMpegProcessLoadException
                ' If the stitcher cannot load its process, the user is told and False is returned.
                ' The source chapters are kept.
                MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.[Error])
                Return success
            End Try

            If stitcher IsNot Nothing Then
                If transportChapterFilePaths Is Nothing Then
                    transportChapterFilePaths = New List(Of String)()
                End If
                For Each chapterFilePath As String In chapterFilePaths
                    Log(String.Format("Converting to mpeg transport streams for video {0}", chapterFilePath))
                    Dim transportChapterFilePath As String = System.IO.Path.ChangeExtension(chapterFilePath, ".ts")
                    stitcher.ConvertMp4ToTs(chapterFilePath, transportChapterFilePath)

                    Try
                        Dim progress As Integer = 0
                        ' The loop ends only when progress reaches 100 or GetProgress throws
                        ' OperationFailedException.
                        While progress < 100
                            progress = stitcher.GetProgress()
                            Thread.Sleep(150)
                        End While
                    Catch ex As OperationFailedException
                        MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.[Error])
                        Return success
                    End Try

                    ' A .ts path is recorded only after its conversion has finished.
                    transportChapterFilePaths.Add(transportChapterFilePath)
                Next
                stitcher.Stitch(transportChapterFilePaths, outputFilePath, True)
                Try
                    Dim stitchProgress As Integer = 0
                    While stitchProgress < 100
                        stitchProgress = stitcher.GetProgress()
                        Thread.Sleep(150)
                    End While
                Catch ex As OperationFailedException
                    MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.[Error])
                    Return success
                End Try

                success = True
            End If
        Catch ex As Exception
            LogException(ex)
        Finally
            ' Runs on every exit path, including the early Returns after an error message.
            stitcher = Nothing
            If transportChapterFilePaths IsNot Nothing Then
                CleanupFiles(transportChapterFilePaths)
            End If
            ' The source chapter files are deleted only when the merge succeeded. The .ts files
            ' are removed first.
            If success Then
                CleanupFiles(chapterFilePaths)
            End If
        End Try
        Return success
    End Function

    Private Sub CleanupFiles(filesForDelete As List(Of String))
        ' Each deletion is attempted on its own. Missing files are skipped, and a failed delete is
        ' logged without stopping the rest.
        For Each filePath As String In filesForDelete
            Try
                If System.IO.File.Exists(filePath) Then
                    System.IO.File.Delete(filePath)
                End If
            Catch ex As Exception
                LogException(ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' if SRT files are generated, save them into the target folder
    ''' </summary>
    Private Function SaveSubtitles(ByVal tcTag As TCQTag, ByVal sourceSrtInfo As Queue(Of ChapterSrtInfo), ByRef numberOfSrtImported As Integer)
        Try
            ' Only entries with SrtAvailable count here. If there are none, the method reports
            ' success with a count of 0.
            If sourceSrtInfo.Where(Function(subtitle As ChapterSrtInfo) subtitle.SrtAvailable).Select(Function(subtitle As ChapterSrtInfo) subtitle).ToList().Count = 0 Then
                Log("Subtitle file list size is 0!")
                numberOfSrtImported = 0
                Return True
            End If

            numberOfSrtImported = 0
            Dim success As Boolean = False
            Dim targetDir As String
            'When saving files to standalone, the target folder is specified by user.
            If String.IsNullOrEmpty(tcTag.TargetDirectory) Then
                targetDir = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            Else
                targetDir = tcTag.TargetDirectory
            End If
            ' The merge branch checks the total number of entries, whether or not each has
            ' subtitles. numberOfSrtImported is 1 only after a successful merge.
            If (tcTag.TransCodeMode And TCQTransCodeMode.MPEG4) = TCQTransCodeMode.MPEG4 AndAlso sourceSrtInfo.Count > 1 Then
                Log("Start merging video subtitles...")
                Dim fileName = String.Format("{0}.srt", tcTag.OutputFileNamePrefix)
                Dim filePath As String = GenerateFullPath(targetDir, fileName)
                success = MergeSubtitles(sourceSrtInfo, filePath)
                ' One merged file is reported only if MergeSubtitles succeeds.
                If success Then
                    numberOfSrtImported = 1
                End If
            Else
                For i = 0 To sourceSrtInfo.Count - 1
                    ' Entries without subtitles, or whose file is missing, are skipped, but their
                    ' positions still take up numbers.
                    If Not sourceSrtInfo.ElementAtOrDefault(i).SrtAvailable OrElse Not System.IO.File.Exists(sourceSrtInfo.ElementAtOrDefault(i).SrtFilePath) Then
                        Continue For
                    End If
                    ' Numbers are two-digit and 1-based. If only chapters 1 and 3 have subtitles,
                    ' the files are "Show.01.srt" and "Show.03.srt". A queue with a single entry
                    ' gives "Show.srt".
                    Dim fileName = String.Format("{0}.{1:D2}.srt", tcTag.OutputFileNamePrefix, i + 1)
                    If (sourceSrtInfo.Count = 1) Then
                        fileName = String.Format("{0}.srt", tcTag.OutputFileNamePrefix)
                    End If
                    Dim filePath As String = GenerateFullPath(targetDir, fileName)

                    System.IO.File.Move(sourceSrtInfo.ElementAtOrDefault(i).SrtFilePath, filePath)
                    numberOfSrtImported += 1
                Next
                ' This branch reports success even when every entry was skipped.
                success = True
            End If
            Return success
        Catch ex As Exception
            ' Exceptions are logged and False is returned. Moves done before the failure are kept
            ' and counted in numberOfSrtImported.
            LogException(ex)
            Return False
        End Try
    End Function

#End Region

End Class

Partial Class MainForm
    Inherits System.Windows.Forms.Form
    Implements System.IServiceProvider

#Region "Windows Form Designer generated code"
    Friend WithEvents RemoveShowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miExportWMV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miExportMPEG4_240 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents outputFileSaveDialog As System.Windows.Forms.SaveFileDialog
    Private WithEvents TVRecordingsPanel As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

    Friend WithEvents lblDiskSpace As System.Windows.Forms.Label
    Private WithEvents lblSelectedChannel As System.Windows.Forms.Label
    Friend WithEvents btnSearch1 As System.Windows.Forms.Button

    Private WithEvents edqRefreshLabel As System.Windows.Forms.Label
    Private WithEvents PBLine2 As System.Windows.Forms.PictureBox
    Private WithEvents LabelAvailPrograms As System.Windows.Forms.Label
    Private WithEvents PBLine As System.Windows.Forms.PictureBox
    Private WithEvents tcqRefreshLabel As System.Windows.Forms.Label
    Private WithEvents transcodeQueueForAShowTable As XPTable.Models.Table
    Private WithEvents LabelAvailTVRec As System.Windows.Forms.Label
    Private WithEvents editingQueueTable As XPTable.Models.Table
    Private WithEvents ToolTip As System.Windows.Forms.ToolTip
    Private WithEvents searchResultButtonPanel As OBLETRA.Manager.SearchResultDeviceControl
    Private WithEvents pbLiveStream As System.Windows.Forms.PictureBox
    Friend WithEvents miExportMP3_32k As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miExportMPEG4_720 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miExportMP3_128k As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miExportMPEG4_Standalone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents labelVersion As System.Windows.Forms.Label
    Friend WithEvents picBoxFootPedalSettings As System.Windows.Forms.Button
    Friend WithEvents videoSettingsButton As System.Windows.Forms.Button
    Friend WithEvents transcodeQueueForShowsButton As System.Windows.Forms.Button
    Friend WithEvents txtSearch1 As OBLETRA.Manager.CV247TextBox
    Friend WithEvents txtSearch2 As OBLETRA.Manager.CV247TextBox
    Private WithEvents channelLabelsPanel As OBLETRA.Manager.CV247Panel
    Private WithEvents editingQueueTableModel As XPTable.Models.TableModel
    Private WithEvents editingQueueColumnModel As XPTable.Models.ColumnModel
    Private WithEvents editQueueDay As XPTable.Models.TextColumn
    Private WithEvents editQueueDate As XPTable.Models.TextColumn
    Private WithEvents editQueueTime As XPTable.Models.TextColumn
    Private WithEvents editQueueFindShow As XPTable.Models.ButtonColumn
    Private WithEvents BackgroundPanel As OBLETRA.Manager.CV247Panel
    Private WithEvents PB247Logo As System.Windows.Forms.PictureBox
    Private WithEvents LabelConversionQueue As System.Windows.Forms.Label
    Private WithEvents colCnvQueueAction As XPTable.Models.ButtonColumn
    Private WithEvents colCnvQueueTitle As XPTable.Models.TextColumn
    Private WithEvents colCnvQueueLocation As XPTable.Models.TextColumn
    Private WithEvents colCnvQueueStatus As XPTable.Models.TextColumn
    Private WithEvents colCnvQueueProgress As XPTable.Models.ProgressBarColumn
    Private WithEvents colTrsQueueTitle As XPTable.Models.TextColumn
    Private WithEvents colTrsQueueStatus As XPTable.Models.TextColumn
#End Region

    Public ReadOnly Property AssemblyVersion() As System.Version
        Get
            Return _assemblyVersion
        End Get
    End Property

    Public Sub New()
        lastStartTime = Nothing
        lastStartDate = Nothing
        lastStopTime = Nothing
        lastStopDate = Nothing
        lastSubChannel = Nothing
        CV247HostList = Nothing
        convertThreadStartedEvent = New System.Threading.ManualResetEvent(True)
        progressForAShowThreadStartedEvent = New System.Threading.ManualResetEvent(True)
        animatingConversionQueuePanel = AnimatingConversionQueuePanelOpts.Stopped
        iconImageList = New System.Windows.Forms.ImageList()
        WM_247IPH = RegisterWindowMessage("NORVOTIXIPH")
        WM_247IPL = RegisterWindowMessage("NORVOTIXIPL")
        lastDeviceSearchPanel = Nothing
        isLivePreviewOpened = False
        blSearching = False
        _searchRoot = New Object()

        InitializeComponent()

        For i As Integer = 0 To 13
            iconImageList.Images.Add(CType(My.Resources.MainFormImageList.ResourceManager.GetObject("_" & CStr(i), My.Resources.MainFormImageList.Culture), System.Drawing.Bitmap))
        Next

        isDebugOn = False
        isEarlierVersion = False
        CV247HostList = New System.Collections.Generic.List(Of CV247Host)(3)
        InitCV247HostList()
        isExit = False
        _isStartUpError = False
        convertQueueList = System.Collections.ArrayList.Synchronized(New System.Collections.ArrayList())
        timeSignal = New System.Threading.AutoResetEvent(False)
        _videoEncoder = Nothing
        transcodeErrorIcon = CType(iconImageList.Images(0), System.Drawing.Bitmap)
        submitShowEnabledIcon = CType(iconImageList.Images(1), System.Drawing.Bitmap)
        submitShowDisabledIcon = CType(iconImageList.Images(2), System.Drawing.Bitmap)
        fakeRecordedFileIcon = CType(iconImageList.Images(4), System.Drawing.Bitmap)
        srtImportingErrorIcon = CType(iconImageList.Images(6), System.Drawing.Bitmap)
        missingRecordedFileIcon = CType(iconImageList.Images(6), System.Drawing.Bitmap)
        goodRecordedFileIcon = CType(iconImageList.Images(7), System.Drawing.Bitmap)
        interruptedReordedFileIcon = CType(iconImageList.Images(8), System.Drawing.Bitmap)
        is247CaptureXmlFileValid = True
        importedVideoChapterIDList = New System.Collections.ArrayList()
        largestLocalShowID = 0L
        disableActionRowID = 0L
        _disableTranscodeForAShowTableContextMenu = False

        Try
            StartupLogging()
        Catch ex As System.Exception
        End Try

        InitializeOptions()
        InitializeSearchMenu()

        If IsFootPedalDetected() Then
            picBoxFootPedalSettings.Visible = True
            channelLabelsPanel.Height = picBoxFootPedalSettings.Location.Y - channelLabelsPanel.Location.Y - 15
        Else
            channelLabelsPanel.Height = transcodeQueueForShowsButton.Location.Y - channelLabelsPanel.Location.Y - 15
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class

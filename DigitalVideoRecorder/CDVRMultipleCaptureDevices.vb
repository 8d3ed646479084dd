' Main recorder window form, holding the state its other partial parts share: the parent form,
' data and database paths, server address, context menus, converter and tuner-wait bookkeeping.
' Either constructor loads the designer controls first, then stores its arguments, builds the
' context menus, creates the log-file lock and styles the two start buttons. CreateLogWriter keeps
' a rolling text log made of divider-separated sessions and registers it with Logger. The
' remaining helpers build open-dialog filter strings and start an index rebuild for the file
' selected in the second list view.
Imports CalbeVex
Imports ElvaRia.DVDRIP.BLL
Imports CaptureAndConvert.VideoEditor
Imports CaptureAndConvert.Utilities
Imports ElvaRia.Components.MediaEditor.VideoConversion

Partial Public Class CDVRMultipleCaptureDevices : Inherits System.Windows.Forms.Form

    Public Event OnTranscodeVideoError As TranscodeVideoErrorHandler
    Public Event CompressionComplete As CompressionCompleteEventHandler
    ''' <summary>
    ''' Shared events belong to the class rather than to one window, so handlers attached here
    ''' receive raises from any instance.
    ''' </summary>
    Public Shared Event LowHDSpaceEvent As LowHDSpaceHander
    Public Shared Event DVBTChannelScanInit As System.EventHandler


    ''' <summary>
    ''' Six ToolTip slots, all empty until assigned elsewhere.
    ''' </summary>
    Private tooltips() As System.Windows.Forms.ToolTip = {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing}
    Private currentTabpageIndex As Short = 0
    Private allDevices As List(Of KeyValuePair(Of OBLETRA.XmlDVRTunerAction, Boolean)) = Nothing
    Private deviceControls As New List(Of CDVRRecordControl)

    Private base As Object
    Private DataPath As String
    Private DatabasePath As String
    Private serverIP As String
    Private isLocalManager As Boolean
    Private categoryID As Integer = 0
    Private inputFilePath As String = ""
    Private th As System.Threading.Thread = Nothing
    Private cvbls As CVBasicLoadScreen

    Private emptyEditContextMenu As System.Windows.Forms.ContextMenu
    Private optimiseContextMenu As System.Windows.Forms.ContextMenu
    Private optimiseContextMenuAbortConversion As System.Windows.Forms.ContextMenu

    Private _dvdRipper As DVDRipper
    Private convertMessage As String = ""
    Private useDirectShowEditor As Boolean = True
    Public IsExternalVideo As Boolean = False
    Private lastClickedStep2LVI As System.Windows.Forms.ListViewItem
    Private lastCVStatusStr As String = Nothing
    Private VideoSettingsContextMenu As System.Windows.Forms.ContextMenu

    Private _osd As OperatingSystemDetector

    Private _isClosingDVR As Boolean = False
    Public ReadOnly Property IsClosingDVR() As Boolean
        Get
            Return _isClosingDVR
        End Get
    End Property

    Private Property AbortAllConversion As Boolean = False
    Private Property TranscodingList As IList(Of TunerOptimiseItem)

    Private converter As IVideoConverter = Nothing
    Private cvEventListWaitForTunerQueueStart As New Dictionary(Of Integer, System.Threading.ManualResetEvent)

    Friend WithEvents optimisationStatusLabel As System.Windows.Forms.LinkLabel

    Private Property ExitDVR As Boolean = False
    Private Property DVRAbortedFileList As List(Of String) = New List(Of String)

    Private _indexBuildStatus As String

    ''' <summary>
    ''' Shared, so every instance of the form locks on this same object.
    ''' </summary>
    Private Shared TunerInitSyncLockObj As Object = New Object()

    ''' <summary>
    ''' Builds the filter from the supported-extension list, read twice. For ".avi" and ".mpg" the
    ''' first loop gives "*.avi; *.mpg; ". After trimming, this becomes "Media files (all
    ''' types)|*.avi; *.mpg". The second loop appends "|AVI files (*.avi)|*.avi|MPG files
    ''' (*.mpg)|*.mpg".
    ''' </summary>
    Private Function GetOpenVideoFileDialogFilterText() As String
        Dim s As String = String.Empty
        For Each sf As String In PlaybackInfo.GetCVSupportedFileList
            s = s & String.Format("*{0}; ", sf)
        Next
        ' Trim drops the trailing space first, so TrimEnd can then remove the final semicolon.
        s = s.Trim.TrimEnd(";"c)
        s = String.Format("Media files (all types)|{0}", s)


        For Each sf As String In PlaybackInfo.GetCVSupportedFileList
            ' Trim("."c) strips the dot only for the display label; the pattern keeps the
            ' extension exactly as listed.
            s = String.Format("{0}|{1} files (*{2})|*{2}", s, sf.Trim("."c).ToUpper, sf)
        Next
        Return s
    End Function

    Private Function GetOpenVideoFileDialogFilterTextInFixGroup() As String
        'use this list so that user will be
        'able to watch the video file that he dragged from external source
        'dragging an external MPG into Edit, then view it
        Return "AVI Video Files|*.avi|MPEG Video Files|*.mpg;*.mpeg;*.mpe;*.m1v;*.m2v;*.vob|" & _
        "DivX Video Files|*.divx|DVR-MS Video Files|*.dvr-ms|Windows Video Files|*.wmv;*.asf|" & _
        "Common Video Formats|*.avi;*.mpg;*.divx;*.dvr-ms;*.mpeg;*.mpe;*.m1v;*.m2v;*.wmv;*.asf;*.mp4;*.mov"
    End Function

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' InitializeComponent must run first, because the lines after it touch designer-created
    ''' controls such as safeModeCheckBox and the start buttons.
    ''' </summary>
    Public Sub New(ByRef baseForm As Object, ByVal categoryID As Integer, ByVal DataPath As String, _
                   ByVal DatabasePath As String, ByVal isLocalManager As Boolean, ByVal serverIP As String)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Try
        Catch ex As Exception

        End Try

        CheckAndInitializeDVRInSmallScreen()
        safeModeCheckBox.Visible = False

        ' baseForm is typed Object, so members on it are resolved late, at run time.
        Me.base = baseForm
        Me.categoryID = categoryID
        Me.DataPath = DataPath
        Me.DatabasePath = DatabasePath
        Me.isLocalManager = isLocalManager
        Me.serverIP = serverIP

        IniMenuItem()

        'Added this to remove exception in case a user has custom colours for buttons
        Try
            ' If() evaluates only the chosen branch, so a Nothing base yields an empty string
            ' without touching CVTrayIcon. A base lacking that member throws, and the Catch falls
            ' back to an empty string.
            Me.lastCVStatusStr = Convert.ToString(If(Not IsNothing(Me.base), Me.base.CVTrayIcon.Text, String.Empty))
        Catch ex As Exception
            LogException(ex)
            Me.lastCVStatusStr = String.Empty
        End Try
        ' The lock is created per window and handed out through VideoRecordLogXmlLock, so callers
        ' that share this window coordinate on one lock.
        _videoRecordLogXmlLock = New System.Threading.ReaderWriterLock
        _osd = New OperatingSystemDetector

        ' Text and both background images are assigned before SetButtonColors is called on the
        ' button.
        startEditButton.TextToDraw = startEditButton.Text
        startEditButton.BackgroundImageEnabled = My.Resources.button_168x64
        startEditButton.BackgroundImageDisabled = My.Resources.button_168x64disabled
        startEditButton.SetButtonColors()

        startOptimiseButton.TextToDraw = startOptimiseButton.Text
        startOptimiseButton.BackgroundImageEnabled = My.Resources.button_168x64
        startOptimiseButton.BackgroundImageDisabled = My.Resources.button_168x64disabled
        startOptimiseButton.SetButtonColors()
    End Sub

    ''' <summary>
    ''' Same setup as the other constructor, but it also keeps inputFilePath and starts hidden. It
    ''' never sets lastCVStatusStr, which therefore stays Nothing.
    ''' </summary>
    Public Sub New(ByRef baseForm As Object, ByVal categoryID As Integer, ByVal inputFilePath As String _
                    , ByVal DataPath As String, ByVal DatabasePath As String, ByVal isLocalManager As Boolean, ByVal serverIP As String)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Try
        Catch ex As Exception

        End Try

        CheckAndInitializeDVRInSmallScreen()
        safeModeCheckBox.Visible = False

        Me.base = baseForm
        Me.categoryID = categoryID
        Me.inputFilePath = inputFilePath
        Me.DataPath = DataPath
        Me.DatabasePath = DatabasePath
        Me.isLocalManager = isLocalManager
        Me.serverIP = serverIP
        Me.Visible = False

        IniMenuItem()

        _videoRecordLogXmlLock = New System.Threading.ReaderWriterLock
        _osd = New OperatingSystemDetector

        startEditButton.TextToDraw = startEditButton.Text
        startEditButton.BackgroundImageEnabled = My.Resources.button_168x64
        startEditButton.BackgroundImageDisabled = My.Resources.button_168x64disabled
        startEditButton.SetButtonColors()


        startOptimiseButton.TextToDraw = startOptimiseButton.Text
        startOptimiseButton.BackgroundImageEnabled = My.Resources.button_168x64
        startOptimiseButton.BackgroundImageDisabled = My.Resources.button_168x64disabled
        startOptimiseButton.SetButtonColors()


    End Sub

    ''' <summary>
    ''' Nothing until a constructor runs.
    ''' </summary>
    Private _videoRecordLogXmlLock As System.Threading.ReaderWriterLock
    Public ReadOnly Property VideoRecordLogXmlLock() As System.Threading.ReaderWriterLock
        Get
            Return _videoRecordLogXmlLock
        End Get
    End Property


    ''' <summary>
    ''' Set only by CreateLogWriter and exposed read-only through LogWriter.
    ''' </summary>
    Private _logWriter As System.Diagnostics.TextWriterTraceListener
    Public ReadOnly Property LogWriter() As System.Diagnostics.TextWriterTraceListener
        Get
            Return _logWriter
        End Get
    End Property

    Public ReadOnly Property LibraryDataPath() As String
        Get
            Return DataPath
        End Get
    End Property

    ''' <summary>
    ''' Reads the whole log, splits it into items at divider lines and, when there are more than
    ''' nine, rewrites only the last nine. It then writes a fresh divider for the new session and
    ''' registers the writer as a trace listener.
    ''' </summary>
    Private Sub CreateLogWriter()
        Dim fileName As String = System.IO.Path.Combine(CalbeVex.CalbeVex.Instance.GetDVRServiceLogDirectoryInfo.FullName, "ElvaRiaDVRLog.txt")
        Dim tmpFile As New System.IO.FileStream(fileName, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite)
        Dim mReader As New System.IO.StreamReader(tmpFile)

        ' The kept items plus the divider written at the end leave at most ten sessions in the
        ' file.
        Dim MAX_LOG_ITEM_COUNT As Integer = 9

        'impossible to have equal signs except in the divider line
        'use it as the contents does not occur in the main log file
        Dim dividerLine As String = New String("="c, 150)

        Dim listOfLogItem As New List(Of List(Of String))


        Dim Line As String = Nothing
        Dim ListOfOneLogItem As New List(Of String)

        Do
            Line = mReader.ReadLine()
            If Not Line Is Nothing Then

                ' A divider closes the item in progress and becomes the first line of the next
                ' one. The Count check avoids an empty item when the file opens with a divider.
                If Line = dividerLine AndAlso ListOfOneLogItem.Count > 0 Then
                    listOfLogItem.Add(ListOfOneLogItem)
                    ListOfOneLogItem = New List(Of String)
                End If

                ListOfOneLogItem.Add(Line)
            End If
        Loop Until Line Is Nothing

        ' The last item has no divider after it, so it is added once the read loop ends.
        If ListOfOneLogItem.Count > 0 Then
            listOfLogItem.Add(ListOfOneLogItem)
        End If

        Dim cacheFileWriter As System.IO.StreamWriter
        ' Example: with 12 items, the loop below rewrites items 3 through 11, which are the newest
        ' nine.
        If listOfLogItem.Count > MAX_LOG_ITEM_COUNT Then
            tmpFile.Close()
            ' FileMode.Create truncates the existing file before the kept items are written back.
            tmpFile = New System.IO.FileStream(fileName, IO.FileMode.Create, IO.FileAccess.ReadWrite)

            cacheFileWriter = New System.IO.StreamWriter(tmpFile)
            ' AutoFlush pushes every trace line to disk as it is written.
            cacheFileWriter.AutoFlush = True

            For logItemIndex As Integer = listOfLogItem.Count - MAX_LOG_ITEM_COUNT To listOfLogItem.Count - 1
                For Each logLine As String In listOfLogItem.Item(logItemIndex)
                    cacheFileWriter.WriteLine(logLine)
                Next
            Next


        Else
            ' The writer continues from where reading stopped, which after reading to the end is
            ' the file's end, so new lines are appended.
            cacheFileWriter = New System.IO.StreamWriter(tmpFile)
            cacheFileWriter.AutoFlush = True
        End If

        cacheFileWriter.WriteLine(dividerLine)

        _logWriter = New System.Diagnostics.TextWriterTraceListener(cacheFileWriter)
        ' Logger output from here on also goes to this file.
        Logger.AddLogFile(_logWriter)
    End Sub


    ''' <summary>
    ''' Uses only the first selected item. Its Tag must hold a TunerScheduleItem; any other Tag
    ''' makes DirectCast throw, which the Catch logs and reports in a message box.
    ''' </summary>
    Private Sub RebuildMpegIndex(ByVal sender As Object, ByVal e As System.EventArgs) Handles RebuildIndexToolStripMenuItem.Click
        Try

            If Me.step2ListView.SelectedItems.Count > 0 Then
                Dim selectedFile As TunerScheduleItem = DirectCast(Me.step2ListView.SelectedItems(0).Tag, TunerScheduleItem)
                BeginBuildIndex(selectedFile.m_tuner.OutputFile)
            End If

        Catch ex As Exception
            LogException(ex)
            MsgBox("The ElvaRia Digital Video Recorder has detected an error whilst re-building index file of the selected video." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
        End Try
    End Sub

    ''' <summary>
    ''' Called from both constructors after InitializeComponent. The empty-list menu also receives
    ''' the DVD ripper entries, and the abort menu holds only Cancel.
    ''' </summary>
    Private Sub IniMenuItem()

        emptyEditContextMenu = New ContextMenu
        emptyEditContextMenu.MenuItems.Add("Add an Existing Digital Recording", New EventHandler(AddressOf addExistingRecording))
        emptyEditContextMenu.MenuItems.Add("Refresh", New EventHandler(AddressOf refreshEditList))

        InitDvdRipperMenu(emptyEditContextMenu)

        optimiseContextMenu = New ContextMenu
        optimiseContextMenu.MenuItems.Add("Add to the Library", New EventHandler(AddressOf startOptimiseItem))
        optimiseContextMenu.MenuItems.Add("Remove", New EventHandler(AddressOf removeOptimiseItem))
        optimiseContextMenuAbortConversion = New ContextMenu
        optimiseContextMenuAbortConversion.MenuItems.Add("Cancel", New EventHandler(AddressOf CancelVideoImportation))

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit dispose, not during finalization, and
        ' MyBase.Dispose always runs.
        If disposing Then
            LnLog("CDVRMultipleCaptureDevices.Disposing...")
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods attach to these controls through Handles clauses.
    ''' </summary>
    Friend WithEvents startEditButton As DVRButton
    ''' <summary>
    ''' Items in this list carry a TunerScheduleItem in Tag, which RebuildMpegIndex relies on.
    ''' </summary>
    Public WithEvents step2ListView As DVRListView
    Public WithEvents step3ListView As DVRListView
    Friend WithEvents editQueueItemColumnHeader As ColumnHeader

#End Region
End Class

' Runs a Windows Forms window that backs up the library server's database and data to a folder the
' user picks, and that sets up a backup schedule. On load it reads the saved CvBackupConfiguration
' and fills the controls. If the saved target folder exists, it starts a CVBackup query on
' queryDetailThread to fill in the pending counts. Begin Backup saves the settings and then runs
' CVBackup.BeginBackup on backupDataThread. Each CVBackup reports back through the
' IBackupProgressDisplayer methods at the end of the class and through started, finished and
' aborted events, which swap the Begin and Stop buttons and restore the form. Each Start method
' aborts the earlier thread of its kind first, closing the form aborts both threads, and
' ScheduleApplyButton being enabled marks settings that have not been saved.
Imports ElvaRia.CVControls
Imports FenviNor
Imports FenviNor.Log
Imports System.ComponentModel

''' <summary>
''' The form hands itself to every CVBackup it creates as the progress displayer, so the backup code
''' writes straight into this form's labels and progress bar.
''' </summary>
Public Class CVBackupForm
    Inherits System.Windows.Forms.Form
    Implements IBackupProgressDisplayer

    ''' <summary>
    ''' Stays False until the first backup of this session begins, so any RestoreBackupForm call
    ''' before then disables the schedule group box.
    ''' </summary>
    Private scheduleEnabledBeforeBackupProcess As Boolean
    ''' <summary>
    ''' Holds the thread running CVBackup.DisplayBackupJobDetails; it is replaced on each query and
    ''' is not cleared after an abort.
    ''' </summary>
    Private queryDetailThread As Threading.Thread
    ''' <summary>
    ''' Holds the thread running CVBackup.BeginBackup; the Closing handler reads its ThreadState to
    ''' decide whether to warn the user.
    ''' </summary>
    Private backupDataThread As Threading.Thread
    ''' <summary>
    ''' Holds the target folder last loaded or saved; SaveConfiguration asks for confirmation only
    ''' when this is non-empty and differs from the text box.
    ''' </summary>
    Private origBackupPath As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Form Event Handlers "


    ''' <summary>
    ''' The steps run in a fixed order: load settings, fill controls, set tooltips, read server
    ''' paths, then disable Apply and query. Setting the target text, the radio buttons, the combo
    ''' selection and the check box all fire handlers that enable ScheduleApplyButton, so Apply is
    ''' disabled only after all of them and a freshly opened form shows no unsaved changes. The
    ''' server paths are filled before the user can pick a target, because the drive checks compare
    ''' against lblDataDirPath and lblDbFilePath.
    ''' </summary>
    Private Sub CVBackupForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ManifestFileWriter.WriteManifest()

        ' Get the current backup configuration. If there is one
        Dim configuration As New CvBackupConfiguration()
        Dim configFilePath As String
        ' When no path comes back or the file is missing, the configuration keeps the defaults of
        ' a new CvBackupConfiguration.
        configFilePath = CvBackupConfiguration.GetConfigurationFilePath()
        If ((Not String.IsNullOrEmpty(configFilePath)) AndAlso (IO.File.Exists(configFilePath) = True)) Then
            configuration.LoadConfiguration()
        End If

        ' Populate the controls
        If (Not String.IsNullOrEmpty(configuration.TargetDirPath)) Then
            ' Only a non-empty saved path is remembered, so the first save of a target never asks
            ' about changing the path.
            Me.origBackupPath = configuration.TargetDirPath
        End If
        Me.txtBackupTargetPath.Text = configuration.TargetDirPath
        ' Begin Backup starts disabled when there is no target; picking or typing a valid folder
        ' enables it.
        If (String.IsNullOrEmpty(configuration.TargetDirPath)) Then
            Me.beginBackupButton.Enabled = False
        Else
            Me.beginBackupButton.Enabled = True
        End If
        ' Any frequency other than "Daily" or "Weekly", including an empty or unknown value,
        ' selects Monthly.
        If (configuration.ScheduleFrequency = "Daily") Then
            Me.ScheduleDailyRadio.Checked = True
        ElseIf (configuration.ScheduleFrequency = "Weekly") Then
            Me.ScheduleWeeklyRadio.Checked = True
        Else
            Me.ScheduleMonthlyRadio.Checked = True
        End If
        ' The group box follows the saved flag here; later ticks are mirrored by
        ' ScheduleCheckBox_CheckedChanged.
        Me.scheduleCheckBox.Checked = configuration.IsScheduled
        Me.scheduleGroupBox.Enabled = configuration.IsScheduled
        ' Selects the combo entry whose text equals the saved time string and stops at the first
        ' match.
        For iIndex As Integer = 0 To Me.ScheduleTimeCombo.Items.Count - 1
            If Me.ScheduleTimeCombo.Items.Item(iIndex) = configuration.ScheduleTimeString Then
                Me.ScheduleTimeCombo.SelectedItem = Me.ScheduleTimeCombo.Items.Item(iIndex)
                Exit For
            End If
        Next
        ' A saved time with no matching entry falls back to the first entry; this assumes the
        ' combo holds at least one item.
        If (Me.ScheduleTimeCombo.SelectedItem Is Nothing) Then
            Me.ScheduleTimeCombo.SelectedItem = Me.ScheduleTimeCombo.Items.Item(0)
        End If

        ' Set the tooltips for the progress status
        Me.progressToolTip.SetToolTip(Me.chapterProgressLabel, "Video files being backed up in this session")
        Me.progressToolTip.SetToolTip(Me.audioProgressLabel, "Audio files being backed up in this session")
        Me.progressToolTip.SetToolTip(Me.imageProgressLabel, "Image files being backed up in this session")
        Me.progressToolTip.SetToolTip(Me.loProgressLabel, "Learning Object files being backed up in this session")
        Me.progressToolTip.SetToolTip(Me.resourceProgressLabel, "Resource files being backed up in this session")
        Me.progressToolTip.SetToolTip(Me.coverProgressLabel, "Cover Image files being backed up in this session")
        Me.progressToolTip.SetToolTip(Me.subtitleProgressLabel, "Subtitle files being backed up in this session")
        Me.progressToolTip.SetToolTip(Me.lblLocalCacheChapterInProgress, "Local Cache files being backed up in this session")
        Me.progressToolTip.SetToolTip(Me.chapterTotalLabel, "Total pending video files since last backup")
        Me.progressToolTip.SetToolTip(Me.audioTotalLabel, "Total pending audio files since last backup")
        Me.progressToolTip.SetToolTip(Me.imageTotalLabel, "Total pending image files since last backup")
        Me.progressToolTip.SetToolTip(Me.loTotalLabel, "Total pending learning object files since last backup")
        Me.progressToolTip.SetToolTip(Me.resourceTotalLabel, "Total pending resource files since last backup")
        Me.progressToolTip.SetToolTip(Me.coverTotalLabel, "Total pending cover image files since last backup")
        Me.progressToolTip.SetToolTip(Me.subtitleTotalLabel, "Total pending subtitle files since last backup")
        Me.progressToolTip.SetToolTip(Me.lblLocalCacheTotalChaptersInProgress, "Total pending local cache files since last backup")
        Me.progressToolTip.SetToolTip(Me.totalChaptersLabel, "Total video files to backup")
        Me.progressToolTip.SetToolTip(Me.totalAudioLabel, "Total audio files to backup")
        Me.progressToolTip.SetToolTip(Me.totalImageLabel, "Total image files to backup")
        Me.progressToolTip.SetToolTip(Me.totalLoLabel, "Total learning object files to backup")
        Me.progressToolTip.SetToolTip(Me.totalResourcesLabel, "Total resource files to backup")
        Me.progressToolTip.SetToolTip(Me.totalCoversLabel, "Total cover image files to backup")
        Me.progressToolTip.SetToolTip(Me.totalSubtitlesLabel, "Total subtitle files to backup")
        Me.progressToolTip.SetToolTip(Me.lblLocalCacheTotalChapters, "Total local cache files to backup")

        ' Get the paths for the ElvaRia database and data
        Using vNet As New FenviNor.CvNetEx()
            ' These two paths are the reference drives for the target checks in
            ' selectTargetPathButton_Click and txtBackupTargetPath_Leave.
            Me.lblDbFilePath.Text = vNet.GetLibraryServerDatabasePath()
            Me.lblDataDirPath.Text = vNet.GetLibraryServerDataPath()

            Dim LocalCachPath As String = vNet.GetLibraryServerLocalCachePath

            ' When no separate local cache path is set up, the data directory is shown as the
            ' local cache location.
            If (String.IsNullOrEmpty(LocalCachPath)) Then
                Me.txtLocalCachDirPath.Text = Me.lblDataDirPath.Text
            Else
                Me.txtLocalCachDirPath.Text = LocalCachPath
            End If
        End Using

        ' Disable the schedule apply button
        Me.ScheduleApplyButton.Enabled = False

        ' Query for backup statistics
        If (Not String.IsNullOrEmpty(configuration.TargetDirPath)) Then
            ' Details are queried only for a target that exists; a missing one shows a warning and
            ' leaves the count labels as they were.
            If System.IO.Directory.Exists(configuration.TargetDirPath) Then
                StartQueryBackupDetails()
            Else
                Dim strMsg As String = String.Empty

                ' {0} is a line break and {1} is the configured path, so the path appears on its
                ' own line with a blank line before and after it.
                strMsg = String.Format("ElvaRia Backup Utility cannot find the backup target path:{0}{0}{1}{0}{0}If it is a mapped driver path, please use the full UNC path instead.", vbNewLine, configuration.TargetDirPath)
                MessageBox.Show(Me, strMsg, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            ' With no target configured, this puts the buttons and group boxes into the idle,
            ' not-running layout.
            RestoreBackupForm()
        End If

    End Sub

    ''' <summary>
    ''' Both worker threads are foreground threads, so they are aborted here so that they do not
    ''' keep running after the window is gone.
    ''' </summary>
    Private Sub CVBackupForm_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed
        Me.StopBackupData()
        Me.StopQueryBackupDetails()
    End Sub

    ''' <summary>
    ''' Warns only when backupDataThread exists and its state has neither the Aborted nor the
    ''' Stopped flag. For example, a running thread (state 0) or one waiting in a sleep or join
    ''' counts as running, while a finished one (Stopped) does not. Answering No cancels the close,
    ''' and a running query thread never triggers the warning.
    ''' </summary>
    Private Sub CVBackupForm_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim CurrentBackupRunning As Boolean = False
        Try
            If (Me.backupDataThread IsNot Nothing) AndAlso _
                    (((Me.backupDataThread.ThreadState And (Threading.ThreadState.Aborted Or Threading.ThreadState.Stopped)) = 0)) Then
                CurrentBackupRunning = True
            End If
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{6A52F70D-359A-4D82-8696-D7CA0B0C3C75}")
        End Try
        If (CurrentBackupRunning = True) Then
            If (MsgBox("Closing the ElvaRia Backup Utility will cancel the current backup process." & vbCrLf & vbCrLf & "Are you sure that you wish to close ElvaRia Backup Utility?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "ElvaRia") = MsgBoxResult.No) Then
                e.Cancel = True
            End If
        End If
    End Sub

#End Region

#Region " Form - Target Path Selection "

    ''' <summary>
    ''' The chosen folder must not share a path root with either the data folder or the database
    ''' file. For example, with data under D:\Data, choosing D:\Backup gives the same root D:\ and
    ''' is rejected, while E:\Backup is accepted. A rejected or cancelled choice leaves the current
    ''' target and buttons unchanged.
    ''' </summary>
    Private Sub selectTargetPathButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles selectTargetPathButton.Click

        ' Prepare a folder browser
        Dim selectTargetBrowser As FolderBrowserDialog = New FolderBrowserDialog()
        selectTargetBrowser.Description = "Please select a target path for ElvaRia data backup"

        ' Let the user specify a target for the backup
        If (selectTargetBrowser.ShowDialog() = DialogResult.OK) Then
            ' Selected folder cannot be on the same drive as ElvaRia Publisher
            If (System.IO.Path.GetPathRoot(Me.lblDataDirPath.Text) = System.IO.Path.GetPathRoot(selectTargetBrowser.SelectedPath)) Then
                MsgBox("The selected location cannot be on the same drive as ElvaRia Publisher or data. Please select another folder.", MsgBoxStyle.Information, Me.Text)
                Exit Sub
            End If
            If (System.IO.Path.GetPathRoot(Me.lblDbFilePath.Text) = System.IO.Path.GetPathRoot(selectTargetBrowser.SelectedPath)) Then
                MsgBox("The selected location cannot be on the same drive as ElvaRia Publisher or data. Please select another folder.", MsgBoxStyle.Information, Me.Text)
                Exit Sub
            End If

            ' Set the target
            Me.txtBackupTargetPath.Text = selectTargetBrowser.SelectedPath
            ' A valid choice enables both Begin Backup and Apply, so the new target can be backed
            ' up now or saved for the schedule.
            Me.beginBackupButton.Enabled = True
            Me.ScheduleApplyButton.Enabled = True
        End If

    End Sub

#End Region

#Region " Form - Backup Progress "

    ''' <summary>
    ''' The query thread is aborted first so only one CVBackup worker is active. The settings are
    ''' then written before any backup starts. If saving is refused because of an empty path, a
    ''' declined path change or the placeholder time, nothing else happens, and the status text
    ''' keeps the starting message.
    ''' </summary>
    Private Sub beginBackupButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles beginBackupButton.Click
        Me.SetStatusText("Starting backup process...")
        Me.StopQueryBackupDetails()
        If (Me.SaveConfiguration() = True) Then
            Me.ScheduleApplyButton.Enabled = False

            ' A backup running in another process stops the flow here before the UI is locked, so
            ' the user can still untick and apply the schedule as the message suggests; the
            ' settings saved just above stay saved.
            If CVBackup.IsBackupInOtherProcess() = True Then
                Me.SetStatusText(String.Empty)
                Dim strMsg As String = String.Empty
                strMsg += String.Format("A scheduled backup is running at the moment. Please wait until the backup process finishes.{0}{0}" & _
                                                "Alternatively please untick 'Schedule Backup' option, press 'Apply' and then press 'Backup Now' button to proceed.", vbNewLine)
                MsgBox(strMsg, MsgBoxStyle.Exclamation, "ElvaRia Backup Utility")
                Exit Sub
            End If
            ' Records whether scheduling was ticked; RestoreBackupForm later applies this value to
            ' the schedule group box, which follows the tick.
            Me.scheduleEnabledBeforeBackupProcess = Me.scheduleCheckBox.Checked
            ' The settings stay locked until RestoreBackupForm runs from OnBackupFinished or
            ' OnBackupAborted.
            Me.beginBackupButton.Enabled = False
            Me.backupProgressGroupBox.Enabled = True
            Me.targetDataGroupBox.Enabled = False
            Me.scheduleGroupBox.Enabled = False
            Me.scheduleCheckBox.Enabled = False
            Me.StartBackupData()
        End If
    End Sub

    ''' <summary>
    ''' The wait cursor and the disabled Stop button stay in place until RestoreBackupForm resets
    ''' the cursor and the button layout.
    ''' </summary>
    Private Sub stopBackupButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles stopBackupButton.Click
        Me.Cursor = Cursors.WaitCursor
        Me.stopBackupButton.Enabled = False
        Me.StopBackupData()
    End Sub

    Private Sub lblBackupFileDirPath_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblBackupFileDirPath.Click
        Try
            ' Opens the Files subfolder of the target through the shell, and any failure such as a
            ' missing folder is ignored; the other backup subfolder labels follow the same pattern
            ' with their own subfolder names.
            Process.Start(Me.txtBackupTargetPath.Text + "\Files\")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lblBackupResourceDirPath_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblBackupResourceDirPath.Click
        Try
            Process.Start(Me.txtBackupTargetPath.Text + "\Resources\")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lblBackupCoverImageDirPath_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblBackupCoverImageDirPath.Click
        Try
            Process.Start(Me.txtBackupTargetPath.Text + "\CoverImages\")
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " Form - Schedule Options "

    ''' <summary>
    ''' Apply stays enabled when saving is refused, so the change is still shown as pending.
    ''' </summary>
    Private Sub ScheduleApplyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScheduleApplyButton.Click
        If (Me.SaveConfiguration() = True) Then
            Me.ScheduleApplyButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both for the radio being cleared and for the one being set, so a single
    ''' click runs two of these handlers, and either one enables Apply.
    ''' </summary>
    Private Sub ScheduleDailyRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScheduleDailyRadio.CheckedChanged
        If Me.ScheduleApplyButton.Enabled = False Then
            Me.ScheduleApplyButton.Enabled = True
        End If
    End Sub

    Private Sub ScheduleWeeklyRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScheduleWeeklyRadio.CheckedChanged
        If Me.ScheduleApplyButton.Enabled = False Then
            Me.ScheduleApplyButton.Enabled = True
        End If
    End Sub

    Private Sub ScheduleMonthlyRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScheduleMonthlyRadio.CheckedChanged
        If Me.ScheduleApplyButton.Enabled = False Then
            Me.ScheduleApplyButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Any change of selection marks the schedule as changed, including the one made while loading;
    ''' Load disables Apply afterwards.
    ''' </summary>
    Private Sub ScheduleTimeCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScheduleTimeCombo.SelectedIndexChanged
        Me.ScheduleApplyButton.Enabled = True
    End Sub

    ''' <summary>
    ''' Wired to CheckStateChanged; the group box follows the tick, so frequency and time can be
    ''' edited only while scheduling is on.
    ''' </summary>
    Private Sub ScheduleCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles scheduleCheckBox.CheckStateChanged
        Me.scheduleGroupBox.Enabled = Me.scheduleCheckBox.Checked
        Me.ScheduleApplyButton.Enabled = True
    End Sub

#End Region


    Private Sub lblBackupSubtitleDirPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblBackupSubtitleDirPath.Click
        Try
            Process.Start(Me.txtBackupTargetPath.Text + "\Subtitles\")
        Catch ex As Exception

        End Try
    End Sub

#Region " Form - Buttons "

    ''' <summary>
    ''' Pending changes are saved by reusing the Apply handler. The form closes even if that save is
    ''' refused, and Closing can still cancel the close while a backup is running.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Me.ScheduleApplyButton.Enabled = True Then
            Me.ScheduleApplyButton_Click(sender, e)
        End If
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

#End Region

    ''' <summary>
    ''' Every keystroke marks the settings as changed, while Begin Backup is enabled only once the
    ''' text passes the checks in txtBackupTargetPath_Leave.
    ''' </summary>
    Private Sub txtBackupTargetPath_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBackupTargetPath.TextChanged
        If Me.ScheduleApplyButton.Enabled = False Then
            Me.ScheduleApplyButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Checks run when focus leaves the box. Empty text is accepted without a message, while a
    ''' folder that does not exist, or one on the same root as the data or database, shows a
    ''' message. A failed check only shows that message; the text and the buttons are left as they
    ''' were.
    ''' </summary>
    Private Sub txtBackupTargetPath_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBackupTargetPath.Leave

        Try

            Dim strBackupPath As String
            strBackupPath = txtBackupTargetPath.Text

            If (String.IsNullOrEmpty(strBackupPath) = True) Then
                Exit Sub
            End If
            If System.IO.Directory.Exists(strBackupPath) = False Then
                MsgBox("The selected location cannot be found. Please select another folder.", MsgBoxStyle.Information, Me.Text)
                Exit Sub
            End If
            ' Selected folder cannot be on the same drive as ElvaRia Publisher
            If (System.IO.Path.GetPathRoot(Me.lblDataDirPath.Text) = System.IO.Path.GetPathRoot(strBackupPath)) Then
                MsgBox("The selected location cannot be on the same drive as ElvaRia Publisher or data. Please select another folder.", MsgBoxStyle.Information, Me.Text)
                Exit Sub
            End If

            If (System.IO.Path.GetPathRoot(Me.lblDbFilePath.Text) = System.IO.Path.GetPathRoot(strBackupPath)) Then
                MsgBox("The selected location cannot be on the same drive as ElvaRia Publisher or data. Please select another folder.", MsgBoxStyle.Information, Me.Text)
                Exit Sub
            End If

            Me.beginBackupButton.Enabled = True
            Me.ScheduleApplyButton.Enabled = True

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Builds a fresh CvBackupConfiguration from the controls alone, without loading the file, and
    ''' writes it. It returns False, with nothing written, when the target is empty, when the user
    ''' declines a path change, or when scheduling is on with "-----" selected. When scheduling is
    ''' off, the time string is left at the new object's default.
    ''' </summary>
    Private Function SaveConfiguration() As Boolean
        Dim strBackupTargetPath As String = Me.txtBackupTargetPath.Text
        Dim configuration As New CvBackupConfiguration()

        ' Check the target path
        If (String.IsNullOrEmpty(strBackupTargetPath)) Then
            MsgBox("Please provide the target path to backup your files.", MsgBoxStyle.Exclamation, Me.Text)
            Return False
        End If
        ' For example, loaded with E:\Backup and with F:\Backup now in the box, the user is asked
        ' to confirm; if origBackupPath is empty or equal to the text, no question is asked.
        If Not String.IsNullOrEmpty(origBackupPath) AndAlso Not origBackupPath = strBackupTargetPath Then
            If MsgBox("Are you sure you wish to change your backup path?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.No Then
                Return False
            End If
        End If
        ' Save the memory copy so that it won't ask the user again after applying the config
        origBackupPath = strBackupTargetPath
        configuration.TargetDirPath = strBackupTargetPath

        ' Check the scheduling option
        configuration.IsScheduled = Me.scheduleCheckBox.Checked
        ' If no radio is checked, ScheduleFrequency keeps its default; Load always checks one of
        ' the three.
        If (Me.ScheduleDailyRadio.Checked = True) Then
            configuration.ScheduleFrequency = "Daily"
        ElseIf (Me.ScheduleWeeklyRadio.Checked = True) Then
            configuration.ScheduleFrequency = "Weekly"
        ElseIf (Me.ScheduleMonthlyRadio.Checked = True) Then
            configuration.ScheduleFrequency = "Monthly"
        End If
        If (configuration.IsScheduled = True) Then
            ' The current selected item in ScheduledTimeCombo is a time string
            If (Me.ScheduleTimeCombo.SelectedItem.ToString() = "-----") Then
                MsgBox("Please select a valid time from the options box to schedule your backup.", MsgBoxStyle.Information, Me.Text)
                Return False
            End If
            configuration.ScheduleTimeString = Me.ScheduleTimeCombo.SelectedItem.ToString()
        End If

        ' Save the configuration
        configuration.SaveConfiguration()

        Return True
    End Function

    ''' <summary>
    ''' Returns the form to its idle layout: Begin Backup enabled and on top, Stop disabled and
    ''' underneath, settings and progress area enabled, and the default cursor. It is called from
    ''' Load and from the backup finished and aborted handlers, through the same CvUiUtil helpers
    ''' the progress callbacks use. The schedule group box is enabled only if scheduling was ticked
    ''' when the last backup started.
    ''' </summary>
    Private Sub RestoreBackupForm()
        CvUiUtil.UpdateControlEnableStatus(Me.beginBackupButton, True)
        CvUiUtil.PerformAction(Me.beginBackupButton, "BringToFront")
        CvUiUtil.UpdateControlEnableStatus(Me.stopBackupButton, False)
        CvUiUtil.PerformAction(Me.stopBackupButton, "SendToBack")
        CvUiUtil.UpdateControlEnableStatus(Me.targetDataGroupBox, True)
        CvUiUtil.UpdateControlEnableStatus(Me.scheduleCheckBox, True)
        CvUiUtil.UpdateControlEnableStatus(Me.scheduleGroupBox, Me.scheduleEnabledBeforeBackupProcess)
        CvUiUtil.UpdateControlEnableStatus(Me.txtBackupTargetPath, True)
        CvUiUtil.UpdateControlEnableStatus(Me.backupProgressGroupBox, True)
        CvUiUtil.UpdateCursor(Me, Cursors.Default)
    End Sub

#Region " Procedure - Query Backup Details "

    ''' <summary>
    ''' Runs CVBackup.DisplayBackupJobDetails on a new foreground thread at below-normal priority;
    ''' that CVBackup writes the pending counts back through this form. The event handlers and the
    ''' displayer are attached before Start so that the first events are not missed. Any earlier
    ''' query thread is aborted first, so queryDetailThread tracks only the latest query.
    ''' </summary>
    Private Sub StartQueryBackupDetails()

        ' Stop any other queries
        Me.StopQueryBackupDetails()

        Dim backup As CVBackup

        Try
            ' Start querying for backup details
            backup = New CVBackup
            AddHandler backup.ProcedureAborted, AddressOf Me.OnQueryAborted
            AddHandler backup.ProcedureFinished, AddressOf Me.OnQueryFinished
            AddHandler backup.ProcedureStarted, AddressOf Me.OnQueryStarted
            backup.ProgressDisplayer = Me
            queryDetailThread = New System.Threading.Thread(AddressOf backup.DisplayBackupJobDetails)
            queryDetailThread.IsBackground = False
            queryDetailThread.Priority = Threading.ThreadPriority.BelowNormal
            queryDetailThread.Start()
        Catch ex As Threading.ThreadAbortException
            System.Console.WriteLine(ex.ToString())
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{8EE3396A-F755-4ED4-8E54-52AF1F6A10D2}")
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing when no query has been started.
    ''' </summary>
    Private Sub StopQueryBackupDetails()
        Try
            If (Me.queryDetailThread IsNot Nothing) Then
                Me.queryDetailThread.Abort()
            End If
        Catch ex As Threading.ThreadAbortException
            System.Console.WriteLine(ex.ToString())
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{7FCFBD15-3B20-481F-A885-59B90C6E04F8}")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the wait cursor while pending counts are being gathered.
    ''' </summary>
    Private Sub OnQueryStarted(ByVal sender As Object, ByVal e As System.EventArgs)
        CvUiUtil.UpdateCursor(Me, Cursors.WaitCursor)
    End Sub

    ''' <summary>
    ''' Whether the query is aborted or finishes, the cursor is reset and Begin Backup is left
    ''' enabled.
    ''' </summary>
    Private Sub OnQueryAborted(ByVal sender As Object, ByVal e As System.EventArgs)
        CvUiUtil.UpdateCursor(Me, Cursors.Default)
        CvUiUtil.UpdateControlEnableStatus(Me.beginBackupButton, True)
    End Sub

    Private Sub OnQueryFinished(ByVal sender As Object, ByVal e As System.EventArgs)
        CvUiUtil.UpdateCursor(Me, Cursors.Default)
        CvUiUtil.UpdateControlEnableStatus(Me.beginBackupButton, True)
    End Sub

#End Region

#Region " Procedure - Backup ElvaRia Data "

    ''' <summary>
    ''' Uses the same wiring as StartQueryBackupDetails, but runs CVBackup.BeginBackup and uses the
    ''' backup event handlers. A fresh CVBackup is created for each run, and any earlier backup
    ''' thread is aborted first.
    ''' </summary>
    Private Sub StartBackupData()
        Dim backup As CVBackup = Nothing

        Me.StopBackupData()

        Try
            ' Start backing up data
            backup = New CVBackup
            AddHandler backup.ProcedureAborted, AddressOf Me.OnBackupAborted
            AddHandler backup.ProcedureFinished, AddressOf Me.OnBackupFinished
            AddHandler backup.ProcedureStarted, AddressOf Me.OnBackupStarted
            backup.ProgressDisplayer = Me
            backupDataThread = New System.Threading.Thread(AddressOf backup.BeginBackup)
            backupDataThread.IsBackground = False
            backupDataThread.Priority = Threading.ThreadPriority.BelowNormal
            backupDataThread.Start()
        Catch ex As Threading.ThreadAbortException
            System.Console.WriteLine(ex.ToString())
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{F7186A3B-5770-432B-88E2-991ECA6D506E}")
        End Try

    End Sub

    ''' <summary>
    ''' Called by the Stop button, by StartBackupData before each new run and when the form has
    ''' closed.
    ''' </summary>
    Private Sub StopBackupData()
        Try
            If (Me.backupDataThread IsNot Nothing) Then
                Me.backupDataThread.Abort()
            End If
        Catch ex As Threading.ThreadAbortException
            System.Console.WriteLine(ex.ToString())
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{DE8EBBCA-251F-4779-931F-9AE13DAC2863}")
        End Try
    End Sub

    ''' <summary>
    ''' The started cursor and the button swap show the running state; Stop becomes usable here and
    ''' not in beginBackupButton_Click.
    ''' </summary>
    Private Sub OnBackupStarted(ByVal sender As Object, ByVal e As System.EventArgs)
        CvUiUtil.UpdateCursor(Me, Cursors.AppStarting)
        CvUiUtil.PerformAction(Me.beginBackupButton, "SendToBack")
        CvUiUtil.UpdateControlEnableStatus(Me.stopBackupButton, True)
        CvUiUtil.PerformAction(Me.stopBackupButton, "BringToFront")
    End Sub

    ''' <summary>
    ''' A CvBackupEventArgs carries a message that is shown as an error; other event arguments only
    ''' set the status and restore the form.
    ''' </summary>
    Private Sub OnBackupAborted(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.SetStatusText("Backup stopped.")
        If (TypeOf (e) Is CvBackupEventArgs) Then
            Dim backupEventArgs As CvBackupEventArgs = DirectCast(e, CvBackupEventArgs)
            CvUiUtil.ShowMessage(Me, MessageBoxButtons.OK, Me.Text, MessageBoxDefaultButton.Button1, MessageBoxIcon.Error, backupEventArgs.Message)
        End If
        RestoreBackupForm()
    End Sub

    ''' <summary>
    ''' Restores the idle layout; the pending counts are not queried again here.
    ''' </summary>
    Private Sub OnBackupFinished(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.SetStatusText("Backup completed.")
        RestoreBackupForm()
    End Sub
#End Region

#Region " Implementation - IBackupProgressDisplayer "

    ' Backup chapter progress
    Public Sub SetNumberOfAudioChaptersProcessed(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfAudioChaptersProcessed
        ' Each counter callback formats the number and writes it to one label through CvUiUtil.
        ' The "Processed" methods fill the in-session labels, the "ToBackup" methods fill the
        ' pending-since-last-backup labels, and the "SetTotalNumberOf" methods fill the overall
        ' totals, matching the tooltips set in Load.
        CvUiUtil.UpdateControlText(Me.audioProgressLabel, number.ToString())
    End Sub

    Public Sub SetNumberOfAudioChaptersToBackup(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfAudioChaptersToBackup
        CvUiUtil.UpdateControlText(Me.audioTotalLabel, number.ToString())
    End Sub

    ' Backup cover progess
    Public Sub SetNumberOfCoverImagesProcessed(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfCoverImagesProcessed
        CvUiUtil.UpdateControlText(Me.coverProgressLabel, number.ToString())
    End Sub

    Public Sub SetNumberOfCoverImagesToBackup(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfCoverImagesToBackup
        CvUiUtil.UpdateControlText(Me.coverTotalLabel, number.ToString())
    End Sub

    ' Backup image collection progress
    Public Sub SetNumberOfImageCollectionFilesProcessed(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfImageCollectionFilesProcessed
        CvUiUtil.UpdateControlText(Me.imageProgressLabel, number.ToString())
    End Sub

    Public Sub SetNumberOfImageCollectionFilesToBackup(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfImageCollectionFilesToBackup
        CvUiUtil.UpdateControlText(Me.imageTotalLabel, number.ToString())
    End Sub

    ' Backup learning object progress
    Public Sub SetNumberOfLearningObjectsProcessed(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfLearningObjectsProcessed
        CvUiUtil.UpdateControlText(Me.loProgressLabel, number.ToString())
    End Sub

    Public Sub SetNumberOfLearningObjectsToBackup(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfLearningObjectsToBackup
        CvUiUtil.UpdateControlText(Me.loTotalLabel, number.ToString())
    End Sub

    ' Backup resource file progress
    Public Sub SetNumberOfResourceFilesProcessed(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfResourceFilesProcessed
        CvUiUtil.UpdateControlText(Me.resourceProgressLabel, number.ToString())
    End Sub

    Public Sub SetNumberOfResourceFilesToBackup(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfResourceFilesToBackup
        CvUiUtil.UpdateControlText(Me.resourceTotalLabel, number.ToString())
    End Sub


    Public Sub SetNumberOfSubtitleFilesProcessed(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfSubtitleFilesProcessed
        CvUiUtil.UpdateControlText(Me.subtitleProgressLabel, number.ToString())
    End Sub

    Public Sub SetNumberOfSubtitleFilesToBackup(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfSubtitleFilesToBackup
        CvUiUtil.UpdateControlText(Me.subtitleTotalLabel, number.ToString())
    End Sub


    ' Backup video chapter progress
    Public Sub SetNumberOfVideoChaptersProcessed(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfVideoChaptersProcessed
        CvUiUtil.UpdateControlText(Me.chapterProgressLabel, number.ToString())
    End Sub

    Public Sub SetNumberOfVideoChaptersToBackup(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfVideoChaptersToBackup
        CvUiUtil.UpdateControlText(Me.chapterTotalLabel, number.ToString())
    End Sub

    ' Backup Local Cache progress
    Public Sub SetNumberOfLocalCacheFilesProcessed(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfLocalCacheFilesProcessed
        ' For the local cache, processed counts go to lblLocalCacheChapterInProgress, to-backup
        ' counts go to lblLocalCacheTotalChaptersInProgress, and the overall total goes to
        ' lblLocalCacheTotalChapters.
        CvUiUtil.UpdateControlText(Me.lblLocalCacheChapterInProgress, number.ToString())
    End Sub

    Public Sub SetNumberOfLocalCacheChaptersToBackup(ByVal number As Integer) Implements IBackupProgressDisplayer.SetNumberOfLocalCacheChaptersToBackup
        CvUiUtil.UpdateControlText(Me.lblLocalCacheTotalChaptersInProgress, number.ToString())
    End Sub

    ' Backup progress and space estimate
    Public Sub SetProgress(ByVal number As Integer) Implements IBackupProgressDisplayer.SetProgress
        ' Clamps the value to 0..100 before updating the bar: 130 becomes 100, -5 becomes 0 and 42
        ' stays 42. IIf returns Object, which is converted back to Integer on assignment.
        Dim myNumber As Integer = number
        myNumber = IIf((myNumber > 100), 100, myNumber)
        myNumber = IIf((myNumber < 0), 0, myNumber)
        CvUiUtil.UpdateControlValue(Me.backupProgressBar, (myNumber))
    End Sub

    Public Sub SetSpaceRequiredInGB(ByVal number As Long) Implements IBackupProgressDisplayer.SetSpaceRequiredInGB
        ' The argument is treated as bytes. Dividing by 1073741824 (1024^3) gives gigabytes
        ' rounded to one decimal, so 1610612736 shows 1.5 GB and 5368709120 shows 5 GB.
        Dim strSpaceRequired As String = String.Format("Total disk space required for backup: {0} GB", Math.Round((number / 1073741824), 1))
        CvUiUtil.UpdateControlText(Me.totalDiskSpaceRequiredLabel, strSpaceRequired)
    End Sub

    ' Status
    Public Sub SetStatusText(ByVal status As String) Implements IBackupProgressDisplayer.SetStatusText
        ' The form also calls this itself for the starting, stopped and completed messages.
        CvUiUtil.UpdateControlText(Me.progressLabel, status)
    End Sub

    ' Current backup chapter progress
    Public Sub SetTotalNumberOfAudioChapters(ByVal number As Integer) Implements IBackupProgressDisplayer.SetTotalNumberOfAudioChapters
        CvUiUtil.UpdateControlText(Me.totalAudioLabel, number.ToString())
    End Sub

    Public Sub SetTotalNumberOfCoverImages(ByVal number As Integer) Implements IBackupProgressDisplayer.SetTotalNumberOfCoverImages
        CvUiUtil.UpdateControlText(Me.totalCoversLabel, number.ToString())
    End Sub

    Public Sub SetTotalNumberOfImageCollectionFiles(ByVal number As Integer) Implements IBackupProgressDisplayer.SetTotalNumberOfImageCollectionFiles
        CvUiUtil.UpdateControlText(Me.totalImageLabel, number.ToString())
    End Sub

    Public Sub SetTotalNumberOfLearningObjects(ByVal number As Integer) Implements IBackupProgressDisplayer.SetTotalNumberOfLearningObjects
        CvUiUtil.UpdateControlText(Me.totalLoLabel, number.ToString())
    End Sub

    Public Sub SetTotalNumberOfResourceFiles(ByVal number As Integer) Implements IBackupProgressDisplayer.SetTotalNumberOfResourceFiles
        CvUiUtil.UpdateControlText(Me.totalResourcesLabel, number.ToString())
    End Sub

    Public Sub SetTotalNumberOfSubtitleFiles(ByVal number As Integer) Implements IBackupProgressDisplayer.SetTotalNumberOfSubtitleFiles
        CvUiUtil.UpdateControlText(Me.totalSubtitlesLabel, number.ToString())
    End Sub


    Public Sub SetTotalNumberOfVideoChapters(ByVal number As Integer) Implements IBackupProgressDisplayer.SetTotalNumberOfVideoChapters
        CvUiUtil.UpdateControlText(Me.totalChaptersLabel, number.ToString)
    End Sub

    Public Sub SetTotalNumberOfLocalCacheFiles(ByVal number As Integer) Implements IBackupProgressDisplayer.SetTotalNumberOfLocalCacheFiles
        CvUiUtil.UpdateControlText(Me.lblLocalCacheTotalChapters, number.ToString)
    End Sub

#End Region

End Class

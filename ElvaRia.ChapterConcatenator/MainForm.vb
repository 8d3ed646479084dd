' Hosts the main window of a chapter-concatenation desktop tool and its startup path. Main refuses
' to start a second instance, installs process-wide error handlers and runs the form. The
' constructor creates a background control thread but does not start it. MainForm_Load checks the
' machine role, screen size, registry settings, data folders and database, and exits early on any
' failure before filling the video grid. The Start button wakes the control thread through
' _queueEvent, Stop sets isStopped and raises EventUserAbortMerge, and the Value property is how
' progress reaches the title bar and progress bar.
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Content
Imports System.ComponentModel
Imports System.Threading
Imports MediaEditorUtility.RenvoVel
Imports ElvaRia.Upload.Components
Imports ElvaRia.Components.DVRUtility
Imports ElvaRia.Data.Local
Imports FenviNor

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IProgressMonitor, IServiceProvider

    Friend WithEvents lblVideoTitleName As System.Windows.Forms.Label
    Friend WithEvents lblMessageName As System.Windows.Forms.Label
    Friend WithEvents RdButtonSelectAll As System.Windows.Forms.RadioButton
    Friend WithEvents RdButtonSelectNone As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tlpMergeError As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' The grid handlers fetch cells by the column names "checkboxColumn" and "iconColumn", so
    ''' renaming these designer columns breaks those lookups.
    ''' </summary>
    Friend WithEvents checkboxColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents videoTitleColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents iconColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents lnklblHelp As System.Windows.Forms.LinkLabel

#Region "Control UI Declarations"
    Public Shared Property RootForm As MainForm
#End Region

    'List to store the ID(int) of invalid videos so that it will not be processed with EVC.
    Public Property InvalidVideos As New List(Of Integer)()

    Private Shared syncLocLog As New Object()

    ''' <summary>
    ''' Set in MainForm_Load from LibraryInfoReader.IsLibraryServer; when it is False the
    ''' application exits before the control thread is started.
    ''' </summary>
    Public Shared isLocalManager As Boolean = False

    ''' <summary>
    ''' Stays Nothing unless the registry value LocalCachePath exists and is a non-empty string.
    ''' </summary>
    Public Shared LocalCachePath As String = Nothing

    ''' <summary>
    ''' Becomes True only when the registry value RemoveBinaryData converts to an integer greater
    ''' than zero; a missing value, zero or a failed conversion leaves it False.
    ''' </summary>
    Public Shared AllowBinaryDataRemoval As Boolean = False

    ''' <summary>
    ''' Defaults to True; only an explicit 0 under the Home registry key turns it off, while a
    ''' missing key or value keeps caching enabled.
    ''' </summary>
    Public Shared LocalCacheEnabled As Boolean = True

    Public Shared availableVideos As Integer = 0
    Public Shared availableAudioObjects As Integer = 0
    Public Shared availableImageCollections As Integer = 0

    ''' <summary>
    ''' Captured once in the constructor and exposed read-only through CurrentProxy.
    ''' </summary>
    Private Shared _currentProxy As System.Net.IWebProxy = Nothing

    Public Shared ReadOnly Property CurrentProxy As System.Net.IWebProxy
        Get
            Return _currentProxy
        End Get
    End Property

    ''' <summary>
    ''' Raised by the Stop button with no event arguments, after isStopped has already been set.
    ''' </summary>
    Public Event EventUserAbortMerge As System.EventHandler

    ''' <summary>
    ''' IProgressMonitor
    ''' </summary>
    Public Shared Event EventMovePosition As System.EventHandler

#Region "IProgressMonitor Interface implementation"

    ''' <summary>
    ''' IProgressMonitor
    ''' </summary>
    Public Property Maximum As Integer Implements IProgressMonitor.Maximum

    ''' <summary>
    ''' IProgressMonitor
    ''' </summary>
    Public Property Minimum As Integer Implements IProgressMonitor.Minimum

    ''' <summary>
    ''' IProgressMonitor
    ''' </summary>
    Public Property Value As Integer Implements IProgressMonitor.Value
        Get
            ' The property has no own storage; conversionProgress is the backing field that the
            ' setter also writes.
            Return conversionProgress
        End Get
        Set(value As Integer)
            conversionProgress = value

            ' Each assignment rewrites the window title as the product name, a dash and the
            ' percentage, so setting 42 gives "<ProductShortName> - 42%", then moves prgProgress
            ' to the same number; both go through CvUiUtil helpers instead of touching the
            ' controls directly.
            CvUiUtil.UpdateControlText(Me,
              String.Format("{0} - {1}%", ProductShortName, conversionProgress))
            CvUiUtil.UpdateControlValue(Me.prgProgress, conversionProgress)

            ' Pumping the message queue lets the title and bar repaint while a long loop keeps the
            ' UI thread busy; it also lets queued UI events such as a Stop click run before the
            ' setter returns.
            Application.DoEvents()
        End Set
    End Property
#End Region
    ''' <summary>
    ''' The order matters: the logger comes first so later steps can log, and services must be
    ''' registered before MainForm_Load asks GetService for DirectLibraryDataSource.
    ''' </summary>
    Public Sub New()
        ' This method will not be called more than once
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        FenviNor.Log.LoggerManager(Of GeneralLogger).InitializeLogger()

        CalbeVex.CalbeVex.Instance().InitBusyCursor()

        'Get the current proxy setting.
        _currentProxy = ElvaRia.Components.DVRUtility.OnlineUtility.GetCurrentProxySettings()

        InitializeServices()

        ' Add any initialization after the InitializeComponent() call.
        _controlThread = ThreadFactory.CreateThread(AddressOf Me.ControlThreadStart)

        ' The thread is only created here; MainForm_Load starts it after the library-server check.
        ' As a background thread it does not keep the process alive once the form closes.
        _controlThread.Name = "Video Merge control thread"
        _controlThread.IsBackground = True

        ' Set this thread to be MainGUI, so that any control UI thread is being checked
        ' against it.
        Thread.CurrentThread.Name = "MainGUI"
        ' Reading Handle forces the native windows of this form and of the splash form to be
        ' created now, before the splash is given this form as its parent.
        Dim iHandle As IntPtr = Me.Handle
        Dim iHandle2 As IntPtr = CV247SpashForm.Instance.Handle
        CV247SpashForm.Instance.ParentForm = Me


        'Enable double buffering to stop the flicker in dgv
        GetType(DataGridView).InvokeMember("DoubleBuffered", Reflection.BindingFlags.SetProperty Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, dgvVideos, New Object() {True})
        ' With auto-generation off, binding uses only the designer columns, so the named columns
        ' the handlers rely on remain the only ones.
        dgvVideos.AutoGenerateColumns = False
    End Sub

    Shared Sub Main(ByVal cmdArgs() As String)
        ' The count includes the current process, so any value above one means another process
        ' with the same executable name is already running.
        Dim isAlreadyRun As Int32 = Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length

        If isAlreadyRun > 1 Then
            ' Already running
            MsgBox("ElvaRia Chapter Concatenator is started already.", MsgBoxStyle.Information, "ElvaRia Chapter Concatenator")
            Return
        End If

        Dim currentDomain As AppDomain = AppDomain.CurrentDomain

        ' Handler for unhandled exceptions.
        AddHandler currentDomain.UnhandledException, New UnhandledExceptionEventHandler(AddressOf MYExceptionHandler)

        ' Handler for exceptions in threads behind forms.
        AddHandler Application.ThreadException, New Threading.ThreadExceptionEventHandler(AddressOf MyThreadHandler)

        ' Start the application
        Application.Run(New MainForm())
    End Sub

    ''' <summary>
    ''' Handles exceptions no other code caught on any thread: it shows a system-modal message with
    ''' the exception text and then shuts the application down.
    ''' </summary>
    Private Shared Sub MYExceptionHandler(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
        MsgBox(MainForm.ProductShortName & " encountered an unexpected error!" & vbCrLf & vbCrLf &
                             String.Format("We are sorry for any inconvenience caused. Please close and restart the {0}.", MainForm.ProductShortName) & vbCrLf &
                             vbCrLf & "Error: " & e.ExceptionObject.Message,
               MsgBoxStyle.OkOnly + MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "ElvaRia Chapter Concatenator")
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Handles exceptions thrown on the UI thread; because this handler is attached, the default
    ''' Windows Forms error dialog is replaced by this message and the application exits.
    ''' </summary>
    Private Shared Sub MyThreadHandler(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        MsgBox(MainForm.ProductShortName & " encountered an unexpected error!" & vbCrLf & vbCrLf &
                             String.Format("We are sorry for any inconvenience caused. Please close and restart the {0}.", MainForm.ProductShortName) & vbCrLf &
                             vbCrLf &
                             "Error: " & e.Exception.Message,
               MsgBoxStyle.OkOnly + MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "ElvaRia Chapter Concatenator")
        Application.Exit()
    End Sub

#Region " Startup Functions "

    ''' <summary>
    ''' Each failure path calls Application.Exit and then Return, because Exit only posts the
    ''' shutdown and would otherwise let the rest of this handler keep running.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The default article reference is replaced only when the setting holds a non-empty value.
        If Not String.IsNullOrEmpty(My.Settings.KbArticle) Then
            _kbArticle = My.Settings.KbArticle
        End If

        CV247SpashForm.Instance().RegisterEvent()

        dgvVideos.GridColor = Color.IndianRed

        isLocalManager = LibraryInfoReader.IsLibraryServer

        If Not isLocalManager Then

            MsgBox2("Please start the ElvaRia Chapter Concatenator on a ElvaRia Publisher Service PC.", MsgBoxStyle.Information, "ElvaRia Chapter Concatenator")

            Application.Exit()

            Return
        End If

        ' The control thread starts here, before the screen, data path and database checks, and
        ' SuspendLayout is paired with ResumeLayout near the end of this handler.
        _controlThread.Start()
        Me.SuspendLayout()
        ForEach(Of DataGridViewColumn)(dgvVideos.Columns.Cast(Of DataGridViewColumn)(), AddressOf FormatGridColumn)

        ' Any exception while reading screen bounds is only logged, and startup then continues as
        ' if the size check had passed.
        Try
            'Player form should up to 800x600 else we should not allow user continue using it.
            If (Screen.PrimaryScreen.Bounds.Height < 600) Or (Screen.PrimaryScreen.Bounds.Width < 800) Then
                MsgBox("This software requires a minimum screen resolution of 800x600 to operate",
                           MsgBoxStyle.Exclamation, Me.Text)
                Application.Exit()
                Return
            End If
        Catch ex As Exception
            LogException(ex)
        End Try

        'Change the form title with information of 32 bit or 64 bit of Operating System.
        Me.Text = "ElvaRia Chapter Concatenator" & GetCompatibilityModeText()

        CV247SpashForm.Instance().ShowSplash("Initializing data path...")

        'Get the Data path for initializing temp directory at each start.
        'Open CV registry key.
        Dim cvRegistryKey As Microsoft.Win32.RegistryKey = Nothing
        Try
            ' CreateSubKey opens the key for writing, creating it if it is absent, so it needs
            ' write rights under LocalMachine; any failure shows error -1004 and exits.
            cvRegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
        Catch ex As Exception
            MsgBox(String.Format("{0} was unable to access the Windows system registry. Error: -1004", MainForm.ProductShortName) &
                                 vbCr & vbCr & "Please restart ElvaRia Publisher after confirming that you have sufficient security permissions to access the system registry." &
                                 vbCr & vbCr & "Please contact your system administrator." &
                                 vbCr & vbCr & "If this problem persists, please contact ElvaRia.",
                   MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Me.Text)

            Application.Exit()
            Return
        End Try

        ' If the reader throws, the database file is assumed to be CVDB.mdb in the application
        ' startup folder.
        Try
            'Looking for Library DB location in registry.
            LibraryDatabasePath = LibraryInfoReader.DatabaseFilePath
        Catch ex As Exception
            LibraryDatabasePath = Application.StartupPath & "\CVDB.mdb"
        End Try

        ' DataPath always ends with exactly one backslash: a registry value of "D:\Data\\" becomes
        ' "D:\Data\", and a missing value or a read error falls back to the startup folder.
        Try
            Dim dataPathLocation As String = cvRegistryKey.GetValue("DataPath")
            'Default Data path 
            If String.IsNullOrEmpty(dataPathLocation) Then
                DataPath = Application.StartupPath & "\"
            Else
                DataPath = dataPathLocation.TrimEnd("\"c) & "\"
            End If
        Catch ex As Exception
            DataPath = Application.StartupPath & "\"
        End Try

        ' CheckPath shows its own message for each failure, so this caller only has to exit.
        If Not CheckPath() Then
            Application.Exit()
            Return
        End If

        Try

            ' An error while reading the cache path is logged, and LocalCachePath keeps its
            ' earlier value.
            Dim _localCachePath = cvRegistryKey.GetValue("LocalCachePath")
            If _localCachePath IsNot Nothing Then
                Dim LocalCache As String = _localCachePath
                If Not String.IsNullOrEmpty(LocalCache) Then
                    LocalCachePath = LocalCache
                End If
            End If

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{33C69EA3-6BDD-42F5-9646-C0F6E7BD6660}")

        End Try

        CV247SpashForm.Instance().ShowSplash("Validating binary data removal status...")
        Try
            ' A value of 1 converts to 1 and enables removal; if the value cannot be converted,
            ' CInt throws and the exception is only logged.
            If cvRegistryKey.GetValue("RemoveBinaryData") IsNot Nothing Then
                If CInt(cvRegistryKey.GetValue("RemoveBinaryData")) > 0 Then
                    'You could remove the file.
                    AllowBinaryDataRemoval = True
                End If
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{77177536-E498-4C02-BDE5-0B4D751402A4}")

        End Try


        CV247SpashForm.Instance().ShowSplash("Validating local cache enable status...")
        'Checking Local cache enabled or not. - Defect: 2683 : Local Cache settings does not work

        'Open CV registry key.
        With cvRegistryKey

            Try
                ' The Home key is opened read-only and released by the Using block;
                ' Convert.ToInt32 accepts both a DWORD 0 and the string "0".
                Using cvHomeRegistryKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Home", False)
                    If cvHomeRegistryKey IsNot Nothing Then
                        Dim value As Object = cvHomeRegistryKey.GetValue("LocalCacheEnabled")
                        If value IsNot Nothing AndAlso Convert.ToInt32(value) = 0 Then
                            LocalCacheEnabled = False
                        End If
                    End If
                End Using

            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{04E5CC95-F747-4487-89A0-7D345CFD6F23}")
            End Try
        End With

        ' The earlier catch block returns whenever the key could not be opened, so in practice
        ' this close always runs; it comes after every registry read.
        If cvRegistryKey IsNot Nothing Then
            cvRegistryKey.Close()
        End If

        Me.SendToBack()


        CV247SpashForm.Instance().ShowSplash("Connecting to database...")

        'Test the connection to Database.
        'If unable to connect to local database, terminate the program.
        Dim localDB As New Database()
        ' Startup stops when no connection object can be made or when OpenWithCheck reports that
        ' it could not open it.
        Dim localDBConnection As OleDb.OleDbConnection = localDB.GetConnection()

        If localDBConnection Is Nothing Then
            Application.Exit()
            Return
        Else
            If Not localDB.OpenWithCheck(localDBConnection) Then
                Application.Exit()
                Return
            End If
        End If


        CV247SpashForm.Instance().ShowSplash("Validating licensed videos...")

        'Hide the License videos.
        Dim dataSource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
        Dim act As Action = Sub()
                                NotHideLeftOverLicensedVideo()
                            End Sub
        act.TryToDo()


        ' Expired licensed records are validated before CountVideos runs on the same data source,
        ' so the counts come after that validation.
        CvRecordLicenceController.ValidateExpiredLicensedRecords(dataSource)
        CV247SpashForm.Instance().ShowSplash("Validating library collections...")
        CountVideos(dataSource)
        Me.Visible = True
        CV247SpashForm.Instance().ShowSplash("Loading user interface components...")


        ' SetupData runs on a thread-pool task that is not awaited, so Load goes on at once with
        ' the steps below on the UI thread.
        System.Threading.Tasks.Task.Factory.StartNew(Sub() SetupData(False))


        Dim act2 As Action = Sub()
                                 CheckUploadsToDo()
                             End Sub
        act2.TryToDo()

        CV247SpashForm.Instance().HideSplash()
        ' Every grid row starts selected, matching the Select All radio button.
        SelectAllDataGridViewItems(True)
        Me.dgvVideos.Focus()
        Me.BringToFront()
        Me.ResumeLayout()
        Application.DoEvents()
        ' Proxy validation starts only after the form is visible and the splash is hidden.
        StartProxyValidation()

        'Get the total number of videos that can be merged and display it on GUI.
        CalbeVex.CalbeVex.Instance().UpdateComponentText(Me.lblVideoNumberToMergeValue, GetNumberOfVideosToConvert.ToString())

        'ForEach of the row to auto adjsut the height as the main title is wrapped.
        ForEach(Of DataGridViewRow)(dgvVideos.Rows.Cast(Of DataGridViewRow)(), AddressOf AdjustRowToFitMainTitle)
    End Sub
#End Region

#Region " Start Screen - Media Merge GUI "
    ''' <summary>
    ''' The backup warning appears once per session; answering No returns without changing any
    ''' state, and answering Yes sets isWarningDisplayedToUsers so the warning is not shown again.
    ''' </summary>
    Private Sub btnStartMerge_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStartMerge.Click
        Try
            If isWarningDisplayedToUsers = False Then
                Dim dateMsg = MsgBox2("Please use the ElvaRia Backup Utility to back up your videos before proceeding to concatenate chapters." + vbCrLf + vbCr + "Do you want to continue to concatenate chapters?", MsgBoxStyle.YesNo, "ElvaRia Chapter Concatenator")

                If dateMsg = MsgBoxResult.No Then
                    Exit Sub
                End If

                isWarningDisplayedToUsers = True
            End If

            isStopped = False

            ' A thread blocked in a wait reports WaitSleepJoin rather than Running, so this Set
            ' fires in the usual idle case and is skipped only while the thread is actually
            ' executing.
            If Not IsNothing(_controlThread) AndAlso _controlThread.ThreadState <> Threading.ThreadState.Running Then
                _queueEvent.Set()
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{4A6F5E89-B0B8-4C30-B8B9-EA23B9D6282B}")
        End Try
    End Sub

    ''' <summary>
    ''' isStopped is set before the abort event is raised, and Finally restores the start controls
    ''' even if an event subscriber throws.
    ''' </summary>
    Private Sub btnStopMerge_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStopMerge.Click
        Try
            isStopped = True
            RaiseEvent EventUserAbortMerge(Me, Nothing)
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{4A6F5E89-B0B8-4C30-B8B9-EA23B9D6282B}")
        Finally
            ShowStartMergeControl()
        End Try
    End Sub

    ''' <summary>
    ''' Clearing every row here goes through the same SelectAllDataGridViewItems call that Load uses
    ''' with True.
    ''' </summary>
    Private Sub RdButtonSelectNone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RdButtonSelectNone.Click
        SelectAllDataGridViewItems(False)
    End Sub

    Private Sub RdButtonSelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RdButtonSelectAll.Click
        SelectAllDataGridViewItems(True)
    End Sub

    ''' <summary>
    ''' To catpure the edit event of dgvVideos check box
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub dataGridView1_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgvVideos.CurrentCellDirtyStateChanged
        ' A checkbox edit stays dirty until the cell loses focus, so CellValueChanged would not
        ' fire on the click itself; committing here makes it fire on every toggle.
        If dgvVideos.IsCurrentCellDirty Then
            dgvVideos.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' Set the selected value of the checkbox to the binding object.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub dataGridView1_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvVideos.CellValueChanged
        Try
            ' A RowIndex of -1 means the header row, which has no bound item. Any checkbox column
            ' passes the test, but the value is always read from checkboxColumn.
            If e.RowIndex >= 0 AndAlso TypeOf dgvVideos.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then

                Dim cell As DataGridViewCheckBoxCell = dgvVideos.Rows(e.RowIndex).Cells("checkboxColumn")
                Dim row As DataGridViewRow = CType(sender, DataGridView).Rows(e.RowIndex)

                If Not IsNothing(row.DataBoundItem) Then
                    ' The cell's Object value is converted to the binding's Selected property,
                    ' keeping the bound item in step with the checkbox.
                    CType(row.DataBoundItem, CVVideoBinding).Selected = cell.Value
                End If
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub dgvVideos_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvVideos.CellClick
        Try
            ' Only clicks on an image column after the first column are handled; the icon opens a
            ' log only for rows whose bound item has HasError set.
            If e.ColumnIndex > 0 AndAlso TypeOf dgvVideos.Columns(e.ColumnIndex) Is DataGridViewImageColumn Then
                Dim cell As DataGridViewImageCell = dgvVideos.Rows(e.RowIndex).Cells("iconColumn")
                Dim row As DataGridViewRow = CType(sender, DataGridView).Rows(e.RowIndex)

                'Open log folder or log.
                If Not IsNothing(row.DataBoundItem) AndAlso CType(row.DataBoundItem, CVVideoBinding).HasError Then
                    ' Explorer opens the transcode log when one was found for the item, and
                    ' otherwise the general application log file.
                    If CType(row.DataBoundItem, CVVideoBinding).FoundTranscodeLog Then
                        Process.Start("Explorer.exe", CType(row.DataBoundItem, CVVideoBinding).FullPathToTranscodeLog)
                    Else
                        Process.Start("Explorer.exe", FenviNor.Log.LoggerManager(Of GeneralLogger).Logger.LogFilePath)
                    End If
                End If
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
#End Region

#Region " Check Path - Local Only "
    ''' <summary>
    ''' Performs three checks in order: the data folder exists, its subfolders can be created, and a
    ''' temp subfolder can be created. Each failure shows its own message and returns False, so True
    ''' means all three passed.
    ''' </summary>
    Private Function CheckPath() As Boolean
        Try
            ' An exception while checking whether the folder exists is logged and treated as a
            ' failure, with no message shown.
            If Not System.IO.Directory.Exists(DataPath) Then
                MessageBox.Show(Me, String.Format("ElvaRia data path could not be found at: {0}{1}{1}" &
                                                  String.Format("{0} needs ElvaRia data path to continue. Please contact your system administrator for ElvaRia details.{1}{1}", ProductShortName, vbCrLf) &
                                                  "Please contact ElvaRia Support for further assistance.{1}{1}" &
                                                  "For more information please visit: http://{2}/support/",
                                                  DataPath, vbCrLf, My.Resources.LocalWebSite), Text, MessageBoxButtons.OK,
                                MessageBoxIcon.Error)
                Return False
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{004C32FF-CDF1-4FE2-9E42-469CFB5B2F56}")
            Return False
        End Try

        Try

            'Check to ensure that we can create the necesary folders in the Data path
            CvTempFileController.CreateDirectoryIfNotExists(DataPath & "\Resources\")
            CvTempFileController.CreateDirectoryIfNotExists(DataPath & "\Files\")
            CvTempFileController.CreateDirectoryIfNotExists(DataPath & "\CoverImages\")
            CvTempFileController.CreateDirectoryIfNotExists(DataPath & "\Subtitles")
            CvTempFileController.CreateDirectoryIfNotExists(DataPath & "Audio\")
            CvTempFileController.CreateDirectoryIfNotExists(DataPath & "Images\")
            CvTempFileController.CreateDirectoryIfNotExists(DataPath & "LearningObjects\")
        Catch ex As Exception
            MessageBox.Show(Me, String.Format("Error initialising ElvaRia data system. Error: -1051{0}{0}Please contact your system administrator.{0}{0}For more information please visit: http://{1}/support/", vbCrLf, My.Resources.LocalWebSite), Text, MessageBoxButtons.OK,
                                MessageBoxIcon.Error)
            Return False
        End Try

        Try
            'Ensure that we can create the temp folder for the ElvaRia Publisher
            CvTempFileController.CreateDirectoryIfNotExists(System.IO.Path.GetTempPath & "ElvaRia\")
        Catch ex As Exception
            MessageBox.Show(Me, String.Format("Error initialising {0} temporary data system. Error: -1050{1}{1}Please contact your system administrator.{1}{1}" &
                                              "For more information please visit: http://{2}/support/", ProductShortName, vbCrLf, My.Resources.LocalWebSite), Text, MessageBoxButtons.OK,
                                MessageBoxIcon.Error)
            Return False
        End Try

        ' Reached only when the folder exists and all the subfolder and temp-folder creations
        ' succeeded.
        Return True
    End Function
#End Region

End Class

' Handles the main library window's shutdown, licensing and main-menu commands.
' ValidateLicensedVideos gets the software licence key, either from the local registry or from a
' server socket, and checks each video record's key against it, leaving the failing IDs in
' InvalidVideos. CheckRegistration turns a LicenseKeyCheck result code into dialogs, menu changes
' or an exit. StartServer and StopServer drive the Windows service and keep the server menus, tray
' text and status bar in step with it. The other handlers open child forms and dialogs, and
' CheckPath prepares the data folders and registry entries.
Imports ElvaRia.UI
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Options
Imports ElvaRia.Upload.Components
Imports DigitalVideoRecorder
Imports ElvaRia.Workspace.Components
Imports ElvaRia.Library.Components
Imports System.Diagnostics
Imports System.IO
Imports Microsoft.Win32
Imports ElvaRia.Data.Local.ForSqlite
Imports ElvaRia.Data.Local
Imports ElvaRia.Library.PdfReportGenerator
Imports ElvaRia.Library.DownloadService.Ui.Classic

Imports FenviNor.Log
Imports ElvaRia.Cache.Manager
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Workspace.Components.Adobe
Imports ElvaRia.Upload.Forms
Imports System.ComponentModel
Imports ElvaRia.CvControls.Extensions
Imports Common.DirectoryHelper
Imports ElvaRia.Library.PackageImporter
Imports ElvaRia.VideoStitcher
Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ElvaRia.CvControls.Interfaces.ILibraryTreeView
    Implements System.IServiceProvider



    ''' <summary>
    ''' Stops background work before the form goes away, in this order: the sync-count timer is
    ''' halted and disposed, the player is stopped, an unfinished package import is terminated and
    ''' its record removed, and the subtitle editor's temp videos are cleaned up. Any exception is
    ''' logged and not rethrown, so closing carries on.
    ''' </summary>
    Private Sub LibraryMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If timerUpdateAudioVideoSyncCount IsNot Nothing Then
                ' Setting both the due time and the period to Infinite stops further callbacks
                ' before the timer is disposed.
                timerUpdateAudioVideoSyncCount.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
                timerUpdateAudioVideoSyncCount.Dispose()
            End If

            StopVideoPlayer()

            If packageImporterAsync IsNot Nothing Then
                ' The new record ID is read before TerminateTranscoding and is passed to
                ' DeleteVideoForIncompletedClkImportation once transcoding has been stopped.
                Dim newRecordId As Integer = packageImporterAsync.NewRecordID
                packageImporterAsync.TerminateTranscoding()
                DeleteVideoForIncompletedClkImportation(newRecordId)
            End If

            CleanUpSubtitleEditorTempVideos()

            ' Application.OpenForms is indexed here by form name, so this finds an open
            ' transcoding progress window by its type name, or returns Nothing.
            Dim transcodingForm = Application.OpenForms(GetType(DigitalVideoRecorder.frmDVRMultipleVideoTranscodingProgressAndLog).Name)
            If transcodingForm IsNot Nothing Then
                Control.CheckForIllegalCrossThreadCalls = True
                If transcodingForm.IsHandleCreated Then
                    transcodingForm.SendToBack()
                    ' DoEvents lets queued window messages run after the window is sent back and
                    ' before Close is called on it.
                    Application.DoEvents()

                    transcodingForm.Close()

                    ' If the handle still exists after Close, the transcoding window stayed open.
                    ' It is brought to the front and this form's closing is cancelled, so the
                    ' application keeps running.
                    If transcodingForm.IsHandleCreated Then
                        transcodingForm.BringToFront()
                        e.Cancel = True
                    End If
                End If
            End If


        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{49F6E2E6-E422-4FD8-99EF-0334DEAF6FA8}")
        End Try
    End Sub

    ''' <summary>
    ''' A registry failure shows an error and exits the application. A failure reaching the server
    ''' returns quietly and leaves InvalidVideos as it was. In local-manager mode the key is the
    ''' "License Key" registry value, defaulting to an empty string. Otherwise it is the first
    ''' '|'-separated field of the SyncSocket.StartConnection21 reply. With no data source the
    ''' records are read straight from the database; otherwise they come through the data source.
    ''' </summary>
    Private Sub ValidateLicensedVideos(ByVal datasource As DirectLibraryDataSource)
        Dim registryKey As RegistryKey
        Dim clientlk As String
        Try
            registryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
        Catch ex As Exception
            CloseSplashScreen()
            MsgBox(String.Format("ElvaRia Publisher was unable to access the Windows system registry for the Local Machine. Error: -1004{0}" & vbCrLf & _
                                 "Error: {1}{2}" & vbCrLf & _
                                 "Please restart ElvaRia after confirming that you have sufficient security " & _
                                 "permissions to access the system registry.{3}{4}" & vbCrLf & _
                                 "Please contact your system administrator.{5}{6}" & vbCrLf & _
                                 "If this problem persists, please contact ElvaRia.", _
                                 vbCr, ex.Message, vbCr, vbCr, vbCr, vbCr, vbCr), _
                                 MsgBoxStyle.Critical, Me.Text)

            Application.Exit()
            Exit Sub
        End Try

        If isLocalManager Then
            clientlk = CStr(registryKey.GetValue("License Key", ""))
        Else

            Try
                Dim socket As New SyncSocket
                clientlk = socket.StartConnection21().Split("|"c)(0)
            Catch ex As Exception
                Exit Sub
            End Try
        End If

        If datasource Is Nothing Then
            ValidateLicensedVideos_Direct(clientlk)
        Else
            ValidateLicensedVideos_Cache(clientlk, datasource)
        End If
    End Sub

    ''' <summary>
    ''' Validate the license key for each video and collect the IDs of the videos
    ''' whose license keys are invalid.
    ''' </summary>
    ''' <param name="softwareLicenseKey"></param>
    ''' <remarks></remarks>
    Private Sub ValidateLicensedVideos_Direct(ByVal softwareLicenseKey As String)
        ' Loads the CV_Videos rows with ObjectTypeID 1 into a DataSet and checks them one row at a
        ' time. InvalidVideos is cleared first, so afterwards it holds only IDs found in this
        ' pass.
        Dim db As New Database()
        Dim conn As OleDb.OleDbConnection = db.GetConnection()
        Dim query As String = "SELECT ID, VideoTitle, LocationRef, LicenseKey FROM CV_Videos WHERE ObjectTypeID=1;"
        Dim command As New OleDb.OleDbCommand(query, conn)
        command.CommandTimeout = 30
        Dim dataAdapter As New OleDb.OleDbDataAdapter
        dataAdapter.SelectCommand = command
        Dim dataSet As New DataSet()
        dataAdapter.Fill(dataSet, "Videos")
        Dim table As DataTable = dataSet.Tables("Videos")

        Dim id As Integer = 0
        Dim locationRef As Long
        Dim videoLicenseKey As String
        Dim row As DataRow

        InvalidVideos.Clear()
        For Each row In table.Rows
            ' The values are reset for each row, so a null or unreadable column falls back to 0 or
            ' an empty string instead of keeping the previous row's value.
            id = 0
            locationRef = 0
            videoLicenseKey = String.Empty

            Try
                ' A null or non-integer ID leaves id at 0. The row is still validated, and if it
                ' fails, 0 is what gets added to InvalidVideos.
                If TypeOf row("ID") IsNot DBNull Then id = CInt(row("ID"))
            Catch ex As Exception

            End Try

            Try
                If TypeOf row("LocationRef") IsNot DBNull Then locationRef = CLng(row("LocationRef"))
            Catch ex As Exception
                locationRef = 0
            End Try

            Try
                If TypeOf row("LicenseKey") IsNot DBNull Then videoLicenseKey = CStr(row("LicenseKey"))
            Catch ex As Exception
                videoLicenseKey = String.Empty
            End Try

            ' Each failing record is added and also logged with its ID.
            If ValidateVideo(locationRef, videoLicenseKey, softwareLicenseKey, id) = False Then
                InvalidVideos.Add(id)
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("Record {0} is invalid.", id), "{058E0A1F-B296-4AFE-9A2B-E9D9B7215B17}")
            End If

        Next
    End Sub

    ''' <summary>
    ''' Does the same check as the direct version, but reads the records through the data source.
    ''' The category list is fetched first because it is passed to GetRecordList to build the
    ''' VideoFile record list. Failing IDs are collected without logging.
    ''' </summary>
    Private Sub ValidateLicensedVideos_Cache(ByVal softwareLicenseKey As String, ByVal datasource As DirectLibraryDataSource)
        Dim categoryList As Dictionary(Of Integer, FenviNor.CvCategory) = datasource.GetLibraryCategoryList(Of FenviNor.CvCategory)()
        Dim videoList As List(Of FenviNor.CvdbRecord) = datasource.GetRecordList(categoryList, FenviNor.ClkPackage.ObjectType.VideoFile)

        InvalidVideos.Clear()

        For Each video As FenviNor.CvdbRecord In videoList
            If ValidateVideo(video.LocationReference, video.LicenseKey, softwareLicenseKey, video.ID) = False Then
                InvalidVideos.Add(video.ID)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True when a video passes. A nonzero location reference that is a multiple of 7856 or
    ''' 8379 passes without any key check. Otherwise the software key must be non-empty, and the
    ''' video's stored key must equal a value derived from the software key and the video ID. Any
    ''' exception is logged and gives False. Examples are a software key shorter than 20 characters
    ''' or not numeric, a video ID of 0 (which makes GetRemainder take a Mod by zero), or an
    ''' arithmetic overflow.
    ''' </summary>
    Private Function ValidateVideo(ByVal locationRef As Long, _
                                   ByVal videoLicenseKey As String, _
                                   ByVal softwareLicenseKey As String, _
                                   ByVal videoID As Integer) As Boolean
        Try
            ' My apologies for this hard-coding disaster.
            ' But if we decided to change location ref or code, we would need to 
            ' recompiled, wait for long time for the testing and 
            ' waste lots of other people times and money.
            ' We should find a better way.
            If locationRef <> 0 AndAlso (locationRef Mod 7856 = 0 OrElse locationRef Mod 8379 = 0) Then
                Return True
            End If


            If String.IsNullOrEmpty(softwareLicenseKey) Then Return False

            ' The expected key is ((R1764 * videoID) Mod 1432) * RvideoID, where Rn is
            ' GetRemainder of the software key by n, converted to a string through Double. For
            ' example, R1764 = 100, videoID = 20 and R20 = 3 give 2000 Mod 1432 = 568, and 568 * 3
            ' = 1704, so the stored key must be "1704".
            Dim checkKey As String = CStr(CDbl(CStr((GetRemainder(softwareLicenseKey, 1764) * videoID) Mod 1432)) * GetRemainder(softwareLicenseKey, videoID))

            ' This is an exact string match, so a stored key with extra spaces or leading zeros,
            ' such as "01704", fails.
            If videoLicenseKey <> checkKey Then Return False

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{B538E6CB-29B8-4A6A-9033-DE88211045C6}")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Treats the first 20 characters of licenseKey as two ten-digit halves and returns that number
    ''' modulo moddedby. The high half is scaled by 10^10 as a Double and the low half is read as a
    ''' Long. Each half is reduced separately and their sum is reduced again. For example,
    ''' "0000000001" followed by "0000000005" with moddedby 7 gives 10^10 Mod 7 = 4 and 5 Mod 7 = 5,
    ''' so the result is 9 Mod 7 = 2. Characters past the twentieth are ignored, and fewer than 20
    ''' make Substring throw.
    ''' </summary>
    Private Function GetRemainder(ByVal licenseKey As String, ByVal moddedby As Integer) As Integer
        Dim firstindex As Double = CDbl(licenseKey.Substring(0, 10)) * CDbl(10 ^ 10)
        Dim secondindex As Long = CLng(licenseKey.Substring(10, 10))

        Return CInt((firstindex Mod moddedby + secondindex Mod moddedby) Mod moddedby)
    End Function

    ''' <summary>
    ''' Acts on the registration result code. Codes 0 and 1 stop the service and exit, and 1 shows
    ''' the licence reminder first. Codes 2, 3, 5, 6 and 7 show the reminder and carry on. Codes 5
    ''' and 6 also disable the expired-video timer, and 6 and 7 rename the register menu item for
    ''' renewal. Code 4 hides the register menu item. Any other code takes no action in the Select.
    ''' </summary>
    Private Sub CheckRegistration()
        Dim registration As New LicenseKeyCheck()
        Dim validateResult As Integer = registration.GetRegistrationResult
        Select Case validateResult
            Case 0
                'Invalid licence key
                StopServer()
                ' Application.Exit returns to this method, so Exit Sub is what keeps the code
                ' after the Select from running.
                Application.Exit()
                Exit Sub

            Case 1
                'Expired licence
                Dim registrationReminder As New LicenseReminder(Me)
                registrationReminder.ShowDialog()
                StopServer()
                Application.Exit()
                Exit Sub

            Case 2
                'Invalid IP address
                Dim registrationReminder As New LicenseReminder(Me)
                registrationReminder.ShowDialog()

            Case 3
                'Reminder of expiration
                Dim registrationReminder As New LicenseReminder(Me)
                registrationReminder.ShowDialog()

            Case 4
                'Full feature
                registerElvaRiaMenuItem.Visible = False

            Case 5
                'Demo video prompt
                expiredVideoCheckTimer.Enabled = False
                Dim registrationReminder As New LicenseReminder(Me)
                registrationReminder.ShowDialog()

            Case 6
                'Demo Version
                expiredVideoCheckTimer.Enabled = False
                registerElvaRiaMenuItem.Text = "Renew ElvaRia Licence"
                Dim registrationReminder As New LicenseReminder(Me)
                registrationReminder.ShowDialog()

            Case 7
                'invalid videos
                'Display Renew Dialog
                'Display License Dialog with validate Dialog
                registerElvaRiaMenuItem.Text = "Renew ElvaRia Licence"
                Dim registrationReminder As New LicenseReminder(Me)
                registrationReminder.ShowDialog()
        End Select

        ' Results 0 and 1 have already left the method, so this condition holds for every result
        ' that reaches it, and the last-use date is recorded each time.
        If Not validateResult = 1 Or validateResult <> 0 Then
            Dim registrationReminder As New LicenseKeyCheck()
            registrationReminder.SetLastUseDate()
        End If

        ' A fresh LicenseKeyCheck decides whether the tree root shows the licensed school name. If
        ' the check throws, the error is only shown in a message box and the method ends normally.
        Try
            Dim licenseCheck As New LicenseKeyCheck()
            If licenseCheck.validateElvaRiaLicense() Then
                libraryTreeView.Nodes(0).Text = licenseCheck.GetSchoolName
            End If
        Catch ex As Exception
            MsgBox(String.Format("An error has occurred whilst checking for your ElvaRia licence. Error: -1402{0}" & vbCrLf & _
                                 "Error: {1}{2}" & vbCrLf & _
                                 "Please contact ElvaRia to solve this issue.", vbCr, ex.Message, vbCr), _
                                 MsgBoxStyle.Critical, Me.Text)

        End Try
    End Sub

    ''' <summary>
    ''' Starts the service only when the licence allows it. A valid licence whose result is neither
    ''' 1 nor 6 shows the school name. Failing that, 0 to 30 days left with the same exclusions
    ''' labels the root "Video Library". Otherwise the reminder dialog is shown, and the server
    ''' starts only if the licence validates once the dialog closes. And does not short-circuit, so
    ''' every call in each condition is made.
    ''' </summary>
    Private Sub MnuItmStartServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles startServerMenuItem.Click
        Dim registration As New LicenseKeyCheck
        If registration.validateElvaRiaLicense() And Not registration.GetRegistrationResult() = 1 And Not registration.GetRegistrationResult() = 6 Then
            libraryTreeView.Nodes(0).Text = registration.GetSchoolName
        ElseIf registration.GetNumberOfDaysLeft >= 0 And registration.GetNumberOfDaysLeft <= 30 And Not registration.GetRegistrationResult() = 1 And Not registration.GetRegistrationResult() = 6 Then
            libraryTreeView.Nodes(0).Text = "Video Library"
        Else
            Dim registrationReminder As New LicenseReminder(Me)
            registrationReminder.ShowDialog()
            If Not registration.validateElvaRiaLicense() Then
                Exit Sub
            Else
                libraryTreeView.Nodes(0).Text = registration.GetSchoolName
            End If
        End If
        StartServer()
    End Sub

    Private Sub ExitMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exitMenuItem.Click
        ExitRenvoVel()
    End Sub
    ''' <summary>
    ''' Close raises FormClosing, which can cancel the close. If IsDisposed is still False
    ''' afterwards, the form did not go away, and the tray icon is kept. Only after a completed
    ''' close are the tray icon and the base form disposed.
    ''' </summary>
    Private Sub ExitRenvoVel()
        Close()
        If Not IsDisposed Then Exit Sub
        icnSystemTray.Dispose()
        MyBase.Dispose()
    End Sub

    Private Sub WebsiteMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' The local website address is built from a resource and opened in Internet Explorer.
            ' A failure to start the process is shown to the user, not thrown.
            Process.Start("IExplore.exe", "http://" & ElvaRia.Resources.LocalWebSite & "/")
        Catch ex As Exception
            MsgBox(String.Format("ElvaRia was unable to open Internet Explorer. Error: -1600{0}" & vbCrLf & "{1}", vbCr, ex.Message), MsgBoxStyle.Exclamation, Me.Text)
        End Try
    End Sub

    Private Sub MnuItmStopServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles stopServerMenuItem.Click
        ' The wait cursor covers the blocking StopServer call, whose Boolean result is not used
        ' here.
        Cursor = Cursors.WaitCursor
        StopServer()
        Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Asks ServiceHelper to stop the "ElvaRia Library Server" service. Only on success does it
    ''' mark the UI offline: the start item is enabled, the stop item disabled, and in local-manager
    ''' mode the tray menu items and tray text are updated too. On failure nothing in the UI changes
    ''' and False is returned.
    ''' </summary>
    Public Function StopServer() As Boolean

        If ElvaRia.Components.MediaEditor.ServiceHelper.StopService(True, "ElvaRia Library Server") Then
            serverStatusBarPanel.Text = "ElvaRia Publisher Service Status: Offline"
            startServerMenuItem.Enabled = True
            stopServerMenuItem.Enabled = False
            If isLocalManager Then
                menuServerOnline.Enabled = True
                menuServerOffline.Enabled = False
                icnSystemTray.Text = "ElvaRia Publisher Service - Offline"
            End If

            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Mirrors StopServer. On success the menus and tray switch to online, and the status bar text
    ''' is set in both modes. On failure the UI is left alone and False is returned.
    ''' </summary>
    Public Function StartServer() As Boolean

        If ElvaRia.Components.MediaEditor.ServiceHelper.StartService(True, "ElvaRia Library Server") Then
            startServerMenuItem.Enabled = False
            stopServerMenuItem.Enabled = True
            If isLocalManager Then
                menuServerOnline.Enabled = False
                menuServerOffline.Enabled = True
                icnSystemTray.Text = "ElvaRia Publisher Service - Online"
            End If
            serverStatusBarPanel.Text = "ElvaRia Publisher Service Status: Online"
            Return True

        Else

            Return False
        End If

    End Function

    Private Sub LibraryHelpMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles libraryHelpMenuItem.Click
        Try

            ' The HelpSupport resource is trimmed and passed to Internet Explorer as its argument.
            ' A failure gives the same -1600 message as the website item.
            Process.Start("IExplore.exe", ElvaRia.Resources.HelpSupport.Trim)

        Catch ex As Exception
            MsgBox(String.Format("ElvaRia was unable to open Internet Explorer. Error: -1600{0}" & vbCrLf & "{1}", vbCr, ex.Message), MsgBoxStyle.Exclamation, Me.Text)
        End Try
    End Sub
    Private Sub AboutElvaRiaMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles aboutElvaRiaMenuItem.Click
        ' The About form is used late-bound as an Object, and the Using block disposes it once the
        ' modal dialog closes.
        Using dlg As Object = New About()
            dlg.Visible = False
            dlg.ShowDialog()
        End Using
    End Sub

    Private Sub UsageMonitorMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles usageMonitorMenuItem.Click
        Try
            Dim child As UsageReport.UsageReportForm = Nothing
            ' GetLibraryChildForm supplies the usage report form. Errors from fetching or showing
            ' it are reported in a message box.
            child = GetLibraryChildForm(Of UsageReport.UsageReportForm)()
            ShowChildForm(child, True)
        Catch ex As Exception
            MsgBox(String.Format("ElvaRia was unable to open the usage report.{0}" & vbCrLf & "{1}", vbCr, ex.Message), MsgBoxStyle.Exclamation, Me.Text)
        End Try

    End Sub

    Private Sub miCreatePdfContent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCreatePdfContent.Click
        Try
            ' The report form is disposed when the Using block ends, right after ShowChildForm
            ' returns. Errors are only logged.
            Using form As ReportForm = GetLibraryChildForm(Of ReportForm)()
                ShowChildForm(form, True)
            End Using

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{AAC8B21F-78D7-4f46-83CA-98F5766F4230}")
        End Try
    End Sub

    Private Sub DatabaseRepairMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles databaseRepairMenuItem.Click
        Cursor = Cursors.WaitCursor
        Dim check As New IntegrityChecker
        check.StartCheck()
        ' The completion message appears only once StartCheck has returned.
        MsgBox("ElvaRia Database Check Complete", MsgBoxStyle.Information, Me.Text)
        Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Runs ExitRenvoVel from an event-handler signature, so the same cancel and dispose rules
    ''' apply.
    ''' </summary>
    Private Sub CloseElvaRia(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ExitRenvoVel()
    End Sub

    Private Sub HiddenViewMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hiddenViewMenuItem.Click
        ' Minimises and hides the window, takes it off the taskbar and swaps the two view checks.
        ' A tray double-click brings the window back.
        WindowState = FormWindowState.Minimized
        ShowInTaskbar = False
        Visible = False
        normalViewMenuItem.Checked = False
        hiddenViewMenuItem.Checked = True
    End Sub
    ''' <summary>
    ''' A double-click on the tray icon toggles the window between hidden and shown, keeping the
    ''' normal and hidden menu checks in step. Exceptions are logged.
    ''' </summary>
    Public Sub SystemTray_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles icnSystemTray.DoubleClick
        Try
            If Me.Visible Then
                WindowState = FormWindowState.Minimized
                Me.Visible = False
                normalViewMenuItem.Checked = False
                hiddenViewMenuItem.Checked = True
            Else
                Me.Visible = True
                ShowInTaskbar = True
                ' Maximises only when the primary screen is 1024 wide or 768 high. Other sizes
                ' keep the current window state.
                If Screen.PrimaryScreen.Bounds.Width = 1024 Or Screen.PrimaryScreen.Bounds.Height = 768 Then
                    WindowState = FormWindowState.Maximized
                End If

                Me.Focus()
                ' If the tree has no nodes, TopNode is Nothing, and the resulting exception is
                ' caught and logged below.
                libraryTreeView.TopNode.Expand()
                normalViewMenuItem.Checked = True
                hiddenViewMenuItem.Checked = False
            End If

            ' Only the hide branch leaves the hidden item checked, so ShowInTaskbar ends True
            ' after hiding as well; the show branch already set it.
            If hiddenViewMenuItem.Checked Then ShowInTaskbar = True

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{391D33BD-F5A7-4AC6-A7E4-8E193D206910}")
        End Try

    End Sub

    Private Sub NormalViewMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles normalViewMenuItem.Click
        ' Unlike the tray toggle, this only sets the taskbar flag and the checks. It does not make
        ' the window visible or change its state.
        ShowInTaskbar = True
        normalViewMenuItem.Checked = True
        hiddenViewMenuItem.Checked = False
        libraryTreeView.TopNode.Expand()
    End Sub

    Private Sub LessonManagerMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lessonManagerMenuItem.Click
        Dim lesson As New LessonMGT
        lesson.ShowDialog()
    End Sub

    ''' <summary>
    ''' After the connection settings dialog, remote mode re-enables the tree and editing controls
    ''' only when hasValidDataSource is set, and shows either serverIP or "Not connected".
    ''' Local-manager mode gets no changes here.
    ''' </summary>
    Private Sub ServerDetailsMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles serverDetailsMenuItem.Click

        ShowServerConnectionSettingUi()

        If Not isLocalManager Then
            If hasValidDataSource Then
                toolsMenuItem.Enabled = True
                serverDetailsMenuItem.Visible = True
                serverDetailsMenuItem.Enabled = True
                libraryTreeView.Enabled = True
                addVideoButton.Enabled = True
                addFolderButton.Enabled = True
                removeItemButton.Enabled = True
                serverStatusBarPanel.Text = "ElvaRia Publisher Service IP Address: " + serverIP
            Else
                serverStatusBarPanel.Text = "ElvaRia Publisher Service IP Address: Not connected"
            End If
        End If
    End Sub


    ''' <summary>
    ''' Prepares storage in a fixed order, and any failure shows its own message and returns False.
    ''' First the data path must already exist, since it is never created here. Then the subfolders
    ''' are created, then the temp folder, and finally the install location is checked in the
    ''' registry.
    ''' </summary>
    Private Function CheckPath() As Boolean

        Try

            If Not Directory.Exists(DataPath) Then
                MessageBox.Show(Me, String.Format("ElvaRia data path could not be found at: {0}{1}{1}" & _
                                                "ElvaRia Publisher needs ElvaRia data path to continue. Please contact your system administrator for ElvaRia details.{1}{1}Please contact ElvaRia Support for further assistance.", DataPath, vbNewLine), _
                                                Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{004C32FF-CDF1-4FE2-9E42-469CFB5B2F56}")
            Return False
        End Try

        Try
            FenviNor.CvTempFileController.CreateDirectoryIfNotExists(System.IO.Path.Combine(DataPath, "Resources\"))
            FenviNor.CvTempFileController.CreateDirectoryIfNotExists(System.IO.Path.Combine(DataPath, "Files\"))
            FenviNor.CvTempFileController.CreateDirectoryIfNotExists(System.IO.Path.Combine(DataPath, "CoverImages\"))
            FenviNor.CvTempFileController.CreateDirectoryIfNotExists(System.IO.Path.Combine(DataPath, "Subtitles"))
            FenviNor.CvTempFileController.CreateDirectoryIfNotExists(System.IO.Path.Combine(DataPath, "Audio\"))
            FenviNor.CvTempFileController.CreateDirectoryIfNotExists(System.IO.Path.Combine(DataPath, "Images\"))
            FenviNor.CvTempFileController.CreateDirectoryIfNotExists(System.IO.Path.Combine(DataPath, "LearningObjects\"))

        Catch ex As Exception
            MessageBox.Show(Me, String.Format("Error initialising ElvaRia data system. Error -1051{0}{1}{2}{3}{4}" & _
                                              "Please contact your system administrator.", vbNewLine, vbNewLine, ex.Message, vbNewLine, vbNewLine), _
                                              Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Try
            ' GetTempPath ends with a separator, so plain concatenation gives a folder named
            ' ElvaRia inside the temp directory.
            FenviNor.CvTempFileController.CreateDirectoryIfNotExists(System.IO.Path.GetTempPath() + "ElvaRia\")
        Catch ex As Exception
            MessageBox.Show(Me, String.Format("Error initialising ElvaRia Publisher temporary data system. Error: -1050{0}{1}{2}{3}{4}" & _
                                              "Please contact your system administrator.", vbNewLine, vbNewLine, ex.Message, vbNewLine, vbNewLine), _
                                              Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        ' Runs last, and its outcome does not change the return value. A registry failure inside
        ' it exits the application itself.
        VerifyCustomInstallLocation()
        Return True
    End Function

    ''' <summary>
    ''' When running from anywhere other than the default install folder, writes DataPath and
    ''' DatabasePath registry values that point at the startup folder. Only values not already
    ''' present are written, so existing settings are never overwritten. Equals is an exact,
    ''' case-sensitive comparison, so the default folder written with different casing counts as
    ''' custom.
    ''' </summary>
    Private Sub VerifyCustomInstallLocation()
        If Application.StartupPath.Equals("C:\Program Files\ElvaRia\ElvaRia Library") Then Exit Sub

        Try
            ' CreateSubKey opens the key for writing and creates it if it is absent. Without write
            ' rights under LocalMachine it throws, which leads to the message and exit below.
            Using regkey As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
                If regkey.GetValue("DataPath") Is Nothing Then regkey.SetValue("DataPath", Application.StartupPath & "\")
                If regkey.GetValue("DatabasePath") Is Nothing Then regkey.SetValue("DatabasePath", Application.StartupPath & "\CVDB.mdb")
            End Using

        Catch ex As Exception
            MessageBox.Show(Me, _
                            String.Format("ElvaRia Publisher was unable to access the Windows system registry. Error: -1004{0}{0}Please restart ElvaRia after confirming that you have sufficient security permissions to access the system registry.{0}" & _
                                          "{0}Please contact your system administrator.{0}{0}If this problem persists, please contact ElvaRia.", vbNewLine), _
                            Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        End Try
    End Sub

    Private Sub DataManagementMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dataManagementMenuItem.Click
        Dim show As Boolean = True

        ' An open DVR window only clears show, so the process checks still run and several
        ' messages can appear. A running 24-7 Manager or Exchange process ends the handler at
        ' once.
        If cdvrApp IsNot Nothing AndAlso cdvrApp.Visible Then
            MsgBox("Please close the ElvaRia Digital Video Recorder before continuing.", MsgBoxStyle.Information, Me.Text)
            show = False
        End If

        ' GetProcessesByName matches the process name without its extension.
        If Process.GetProcessesByName("TalmeNexManager").Length > 0 Then
            MsgBox("Please close the ElvaRia 24-7 Manager before continuing.", MsgBoxStyle.Information, Me.Text)
            show = False
            Exit Sub
        End If

        If Process.GetProcessesByName("ElvaRiaExchange").Length > 0 Then
            MsgBox("Please close the ElvaRia Exchange before continuing.", MsgBoxStyle.Information, Me.Text)
            show = False
            Exit Sub
        End If


        If show Then
            ' When nothing blocks, the data source dialog is initialised with this form and shown
            ' modally, then disposed.
            Using modeSelect As New DataManagement.DataSourceSelect()
                modeSelect.InitializeServices(Me)
                modeSelect.ShowDialog(Me)
            End Using
        End If
    End Sub

    Private Sub BinaryContentDeletionMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles binaryContentDeletionMenuItem.Click
        ' Services are initialised on the deletion view each time it is opened.
        Dim form As BinaryContentDeletion.MainView2 = GetChildForm(Of BinaryContentDeletion.MainView2)(Me)
        form.InitializeServices(Me)

        ' A maximised or minimised window is restored to Normal first, so that the Location set
        ' next takes effect.
        Select Case form.WindowState
            Case FormWindowState.Maximized
                form.WindowState = FormWindowState.Normal
            Case FormWindowState.Minimized
                form.WindowState = FormWindowState.Normal
            Case FormWindowState.Normal
                'No action needed
        End Select

        form.Location = Me.Location
        form.Show()
    End Sub

    Private Sub mitExtractRecords_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitExtractRecords.Click
        Try
            ' The extract dialog is used late-bound as an Object and disposed after it closes.
            ' Errors are only logged.
            Using dialog As Object = New ElvaRia.CvIO.frmExtractAll
                dialog.ShowDialog(Me)
            End Using
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{7269E766-7923-4644-BF95-AD835CC6EFBE}")
        End Try
    End Sub

    Private Sub mitRecordUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitRecordUpdate.Click
        Try
            ' The video update dialog is used the same late-bound way, and failures are logged
            ' rather than shown.
            Using frm As Object = New ElvaRia.Update.frmElvaRiaVideoUpdate
                frm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{F4407B35-DE8D-43A0-898C-92C7DEFDDE4F}")
        End Try
    End Sub

    Private Sub StaffAccessMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles staffAccessMenuItem.Click
        Try

            ' The staff access settings form is shown modally and disposed when it closes, with
            ' any error logged.
            Using form As New TeacherAccessConfig
                form.ShowDialog()
            End Using

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{F4B8834D-7542-4619-A1B1-A16F055E4F4C}")
        End Try
    End Sub

    ''' <summary>
    ''' Always shows the licence reminder, then checks again. The register item is hidden and the
    ''' root shows the school name only when the licence is valid and the result is not 7. This
    ''' matches CheckRegistration, where 7 keeps the item visible for renewal.
    ''' </summary>
    Private Sub RegisterElvaRiaMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles registerElvaRiaMenuItem.Click
        Dim registrationReminder As New LicenseReminder(Me)
        registrationReminder.ShowDialog()

        Dim registration As New LicenseKeyCheck
        If registration.validateElvaRiaLicense() And Not registration.GetRegistrationResult() = 7 Then
            registerElvaRiaMenuItem.Visible = False
            libraryTreeView.Nodes(0).Text = registration.GetSchoolName
        End If
    End Sub
End Class

' Lets the user review data files that a caller reported missing from one data subfolder and
' restore them from a backup copy. The constructor picks the subfolder from the file type. Load
' then checks each name against the data folder and against the backup folder named in the backup
' configuration, and lists each still-absent file as either restorable or missing. The restore
' button starts a thread that immediately posts the copy loop back to the UI thread. The Closing
' handler and the loop share the restoring and cancelRestore flags, so the user can cancel by
' closing the form.
Option Explicit On

Imports System.IO

Namespace DataManagement
Friend Class MissingFilesForm

    Private cvFType As DataSourceSelect.CVFileType
    Private filesPath As String
    ''' <summary>
    ''' Names of files relative to the chosen subfolder, as supplied by the caller.
    ''' </summary>
    Private missingFiles As ArrayList
    ''' <summary>
    ''' Stays Nothing when there is no backup configuration or it has no target directory, and no
    ''' file is then offered for restore.
    ''' </summary>
    Private backupFilesPath As String
    Private cancelRestore As Boolean = False
    Private restoring As Boolean = False

    Public Sub New(ByVal cvtype As DataSourceSelect.CVFileType, ByVal filelist As ArrayList)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        cvFType = cvtype
        ' Only CV is mapped by the Select; the other types are mapped by the Ifs below, and an
        ' unmapped type leaves filesPath Nothing.
        missingFiles = filelist
        Select Case cvFType
            Case DataSourceSelect.CVFileType.CV : filesPath = "Files\"
        End Select
        If cvFType = DataSourceSelect.CVFileType.Audio Then filesPath = "Audio\"
        If cvFType = DataSourceSelect.CVFileType.Images Then filesPath = "Images\"
        If cvFType = DataSourceSelect.CVFileType.LO Then filesPath = "LearningObjects\"
        If cvFType = DataSourceSelect.CVFileType.Resources Then filesPath = "Resources\"
        If cvFType = DataSourceSelect.CVFileType.CoverImages Then filesPath = "CoverImages\"
        If cvFType = DataSourceSelect.CVFileType.Subtitles Then filesPath = "Subtitles\"

    End Sub

    Private Sub MissingFilesForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim listItem As System.Windows.Forms.ListViewItem
        Dim missingFileName As String
        Dim backupConfig As SelvoRa.CvBackupConfiguration

        ' Trimming first avoids a doubled separator, e.g. DataPath "C:\Data\" with Images gives
        ' "C:\Data\Images\".
        pathLabel.Text = LibraryMain.DataPath.TrimEnd("\"c) & "\" & filesPath
        If SelvoRa.CvBackupConfiguration.DoesConfigurationFileExist() = True Then
            backupConfig = New SelvoRa.CvBackupConfiguration
            backupConfig.LoadConfiguration()
            If Not String.IsNullOrEmpty(backupConfig.TargetDirPath) Then
                ' For example, TargetDirPath "D:\Backup\" with Audio gives "D:\Backup\Audio\", to
                ' which file names are appended directly.
                backupFilesPath = String.Format("{0}\{1}", backupConfig.TargetDirPath.TrimEnd("\"c), filesPath)
            End If
        End If

        For Each missingFileName In missingFiles.ToArray(GetType(String))
            Try
                ' Files that exist again by now are left out of the list entirely.
                If Not File.Exists(LibraryMain.DataPath & "\" & _
                        filesPath & missingFileName) Then
                    If backupFilesPath IsNot Nothing AndAlso File.Exists(backupFilesPath & missingFileName) Then
                        listItem = missingFilesListView.Items.Add(missingFileName)
                        listItem.SubItems.Add("Backup available")
                        ' The button becomes usable only once at least one file has a backup copy.
                        restoreButton.Enabled = True
                    Else
                        listItem = missingFilesListView.Items.Add(missingFileName)
                        listItem.SubItems.Add("Missing")
                    End If
                End If
            Catch Ex As Exception
                Try
                    listItem = missingFilesListView.Items.Add(missingFileName)
                    listItem.SubItems.Add("Missing")
                Catch Ex2 As Exception
                End Try
            End Try
        Next

        ' Toggling TopMost raises the form above other windows without leaving it pinned on top.
        TopMost = True
        TopMost = False
        BringToFront()

    End Sub

    Private Sub pathLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pathLabel.Click

        Try
            ' Opening the folder path hands it to the shell, and any failure is ignored.
            Process.Start(pathLabel.Text)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub restoreButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles restoreButton.Click

        Dim backupRestore As System.Threading.Thread

        backupRestore = New Threading.Thread(AddressOf RestoreFiles)
        backupRestore.Priority = Threading.ThreadPriority.Normal
        backupRestore.Start()
        ' The restore loop is posted to the UI thread and cannot run until this handler returns,
        ' so the flag is already set when the loop starts.
        restoring = True

        Me.Cursor = Cursors.WaitCursor
        ' The close button keeps the normal cursor because closing is how a running restore is
        ' cancelled.
        closeButton.Cursor = Cursors.Default
        missingFilesListView.Cursor = Cursors.WaitCursor
        restoreButton.Enabled = False

    End Sub

    Private Sub RestoreFiles()

        Dim fileItem As System.Windows.Forms.ListViewItem

        ' The restore works with the form's controls, so it runs on the UI thread.
        If Me.InvokeRequired Then
            ' The copy loop is re-entered on the UI thread through BeginInvoke, and the calling
            ' thread ends here.
            Me.BeginInvoke(New MethodInvoker(AddressOf RestoreFiles))
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        For Each fileItem In missingFilesListView.Items
            If File.Exists(backupFilesPath & fileItem.Text) Then
                Try
                    ' cancelRestore is set by the Closing handler, which can run during the
                    ' DoEvents call below.
                    If cancelRestore = True Then
                        restoreButton.Enabled = True
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End If

                    ' Only rows still marked as having a backup are copied, so rows already marked
                    ' Restored are skipped if the restore runs again.
                    If fileItem.SubItems(1).Text = "Backup available" Then
                        fileItem.SubItems(1).Text = "Restoring..."
                        Application.DoEvents()

                        ' If the file has reappeared, it is not overwritten but is still marked
                        ' Restored.
                        If Not File.Exists(LibraryMain.DataPath & "\" & _
                                filesPath & fileItem.Text) Then
                            File.Copy(backupFilesPath & fileItem.Text, _
                                LibraryMain.DataPath & "\" & _
                                filesPath & fileItem.Text)
                        End If
                        fileItem.SubItems(1).Text = "Restored"
                    End If
                Catch ex As Exception
                    ' Answering No stops at this file and resets the cursors, flag and button. Yes
                    ' moves on to the next row and leaves this row showing Restoring.
                    If MsgBox("Could not copy file " & fileItem.Text & "." & vbCrLf & vbCrLf & "Continue restore?", _
                            MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "ElvaRia") = MsgBoxResult.No Then
                        Me.Cursor = Cursors.Default
                        restoring = False
                        missingFilesListView.Cursor = Cursors.Default
                        restoreButton.Enabled = True
                        Exit Sub
                    End If
                End Try
            End If
        Next
        Me.Cursor = Cursors.Default
        restoring = False
        missingFilesListView.Cursor = Cursors.Default
        ' After a cancel, no completion message is shown.
        If cancelRestore = False Then
            MsgBox("Files restored", MsgBoxStyle.Information, "ElvaRia")
        End If

    End Sub

    Private Sub MissingFilesForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        ' During a restore, Yes lets the form close and makes the loop stop before its next file,
        ' while No keeps the form open.
        If restoring = True Then
            If MsgBox("Closing the Restore Missing Files Utility will cancel the restore process." & vbCrLf & vbCrLf & _
                    "Are you sure that you wish to close the Missing Files Utility?", _
                    MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "ElvaRia") = MsgBoxResult.Yes Then
                cancelRestore = True
            Else
                e.Cancel = True
            End If
        End If

    End Sub

    Private Sub closeButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles closeButton.Click

        Me.Close()

    End Sub
End Class
End Namespace

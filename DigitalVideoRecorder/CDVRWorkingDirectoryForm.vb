Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports CalbeVex
Imports System.IO
Imports CaptureAndConvert
Imports CaptureAndConvert.Utilities
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Res


Public Class CDVRWorkingDirectoryForm
    Inherits System.Windows.Forms.Form

    Private capturePath As String
    Private disk As System.Management.ManagementObject
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The text box starts at a folder under the temp path; the Load handler replaces it with
        ' the configured capture folder before the form is shown.
        Me.msgLabel.Text = "The ElvaRia Digital Video Recorder can be configured to record to a folder on a drive which has a larger storage capacity." & vbNewLine & vbNewLine & "Specify the folder for the ElvaRia Digital Video Recorder to use for recording:"
        Try
            Me.workingFoldTextBox.Text = Path.GetTempPath + "ElvaRia\Capture\"
        Catch ex As Exception

        End Try

        'Add any initialization after the InitializeComponent() call
    End Sub
#End Region

    ''' <summary>
    ''' A folder is accepted only if its drive has more than 1024 MB free and the folder is empty.
    ''' Apply is enabled only after such a choice. A refused choice puts the folder shown in the text
    ''' box back as the dialog's selection, which Apply uses. Cancelling the browser puts the current
    ''' capture folder back in the text box.
    ''' </summary>
    Private Sub browseButton_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles browseButton.Click
        Try
            Me.FolderBrowserDialog1.Description = "Specify the folder for the ElvaRia Digital Video Recorder to use for recording:"
            If Me.FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
                If (isDiskSpaceAvailable(FolderBrowserDialog1.SelectedPath) = True) Then
                    If Me.isEmpty(FolderBrowserDialog1.SelectedPath) = True Then
                        Me.workingFoldTextBox.Text = FolderBrowserDialog1.SelectedPath
                        applyBtn.Enabled = True

                    Else
                        MsgBox("The ElvaRia Digital Video Recorder recording folder can only be relocated to an empty folder.", MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                        FolderBrowserDialog1.SelectedPath = Me.workingFoldTextBox.Text
                    End If
                Else
                    MsgBox("The target folder " & FolderBrowserDialog1.SelectedPath & " does not have enough disk space", MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                    FolderBrowserDialog1.SelectedPath = Me.workingFoldTextBox.Text
                End If
            Else
                Me.workingFoldTextBox.Text = capturePath
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns true only when the folder has no files and no subfolders. A missing or unreadable
    ''' folder returns false, so it is rejected like a non-empty one.
    ''' </summary>
    Public Function isEmpty(ByVal sourceFolderPath As String) As Boolean
        Try
            If (Directory.GetFiles(sourceFolderPath).Length = 0) Then
                If (Directory.GetDirectories(sourceFolderPath).Length = 0) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    'Clear files directly under working folder
    Public Sub clearDirectory(ByVal sourceDVRCaptureDirInfo As DirectoryInfo)
        Try
            Dim f As FileInfo
            Dim e As DirectoryInfo
            Me.fileTransferProgressBar.Maximum = sourceDVRCaptureDirInfo.GetFiles().Length
            Me.fileTransferProgressBar.Value = 0
            For Each f In sourceDVRCaptureDirInfo.GetFiles()

                Try
                    f.Delete()
                Catch ex As Exception
                    LogException(ex)
                End Try
                Me.fileTransferProgressBar.Value = Me.fileTransferProgressBar.Value + 1
                ' Lets the form repaint and move the progress bar while the loop runs on the UI
                ' thread.
                Application.DoEvents()
            Next
            For Each e In sourceDVRCaptureDirInfo.GetDirectories()

                ' relocateData copies only the files of each subfolder, so only those are deleted, and a
                ' subfolder that still holds folders stays.
                Try
                    For Each f In e.GetFiles()
                        f.Delete()
                    Next
                    If e.GetDirectories().Length = 0 Then e.Delete()
                Catch ex As Exception
                    LogException(ex)
                End Try
            Next

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    'Relocate capture folder to selected path; returns False when a file could not be copied
    Public Function relocateData(ByVal sourceDVRCaptureDirInfo As DirectoryInfo, ByVal targetFolderPath As DirectoryInfo) As Boolean
        relocateData = True
        Try


            'Copy all files from src to target
            Dim src As FileInfo
            Dim d As DirectoryInfo
            Dim f As FileInfo
            Dim di As DirectoryInfo
            Me.fileTransferProgressBar.Maximum = sourceDVRCaptureDirInfo.GetFiles().Length
            ' The files of the subfolders step the bar too.
            For Each d In sourceDVRCaptureDirInfo.GetDirectories()
                Me.fileTransferProgressBar.Maximum += d.GetFiles().Length
            Next
            Me.fileTransferProgressBar.Value = 0

            ' A failure while copying a top-level file is caught only by the outer handler, so the
            ' remaining files are not copied.
            For Each src In sourceDVRCaptureDirInfo.GetFiles()
                src.CopyTo(Path.Combine(targetFolderPath.FullName, src.Name), True)

                Me.fileTransferProgressBar.Value = Me.fileTransferProgressBar.Value + 1
                Application.DoEvents()
            Next

            'Copy all directories, deeper levels may include directories for other applications
            For Each d In sourceDVRCaptureDirInfo.GetDirectories()
                For Each f In d.GetFiles()

                    ' A failure here is logged and the loop moves on to the next file.
                    Try
                        di = New DirectoryInfo(Path.Combine(targetFolderPath.FullName, d.Name))
                        If Not di.Exists Then
                            di.Create()
                        End If
                        f.CopyTo(Path.Combine(di.FullName, f.Name), True)


                        Me.fileTransferProgressBar.Value = Me.fileTransferProgressBar.Value + 1
                        Application.DoEvents()
                    Catch ex As Exception
                        LogException(ex)
                        relocateData = False
                    End Try

                Next
            Next
        Catch ex As Exception
            LogException(ex)
            relocateData = False
        End Try
    End Function


    ''' <summary>
    ''' The drive must have strictly more than 1024 MB free. For example, exactly 1024 MB is
    ''' rejected and 1025 MB is accepted. Any error also counts as not enough space.
    ''' </summary>
    Public Function isDiskSpaceAvailable(ByVal capturePath As String) As Boolean
        Try
            Dim folderSize As ULong = CalbeVex.Instance.GetHardDriveFreeSpaceInMB(capturePath)

            If (folderSize <= 1024) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' OK already carries DialogResult.OK, so the form closes anyway; a pending change is applied
    ''' first.
    ''' </summary>
    Private Sub okBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles okBtn.Click
        If Me.applyBtn.Enabled Then
            Me.applyBtn_Click(sender, e)
        End If
        Me.Close()
    End Sub


    Private Sub cancelBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cancelBtn.Click
        Me.Close()
    End Sub


    Private Sub CDVRWorkingDirectoryForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        capturePath = Utilities.DirectShowUtils.Instance.GetFullPathToDefaultCaptureFolder(ApplicationSource.DigitalVideoRecorder)
        workingFoldTextBox.Text = capturePath


    End Sub


    ''' <summary>
    ''' Nothing changes if the user cancels the confirmation. The buttons stay disabled while
    ''' copying so the copy cannot be started again or the form closed. The new folder is written to
    ''' the registry only after the copy and the optional clearing of the old folder, which is offered
    ''' only when every file was copied.
    ''' </summary>
    Private Sub applyBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles applyBtn.Click
        Dim confirmRes As MsgBoxResult = MsgBox("Are you sure you wish to change your recording folder to: " & FolderBrowserDialog1.SelectedPath & "? ", MsgBoxStyle.OkCancel + MsgBoxStyle.Question, "ElvaRia Digital Video Recorder")
            If (confirmRes = MsgBoxResult.Ok) Then
                Me.browseButton.Enabled = False
                Me.okBtn.Enabled = False
                Me.cancelBtn.Enabled = False
                Me.applyBtn.Enabled = False
                Me.Cursor = Cursors.WaitCursor
                ' Repaints the disabled buttons and the wait cursor before the long copy starts.
                Application.DoEvents()
                Me.workingFoldTextBox.Text = FolderBrowserDialog1.SelectedPath
                If Not Me.relocateData(New DirectoryInfo(capturePath), New DirectoryInfo(FolderBrowserDialog1.SelectedPath)) Then
                    MsgBox("The ElvaRia Digital Video Recorder recording folder is changed to: " & vbNewLine & FolderBrowserDialog1.SelectedPath & vbNewLine & vbNewLine & "Some recordings could not be copied to it, so your previous recording folder is not cleared: " & vbNewLine & capturePath, MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                Else
                    Dim clearOldFolder As MsgBoxResult = MsgBox("The ElvaRia Digital Video Recorder recording folder is successfully changed to: " & vbNewLine & FolderBrowserDialog1.SelectedPath & vbNewLine & vbNewLine & "Do you wish to clear your previous recording folder: " & vbNewLine & capturePath & "? ", MsgBoxStyle.OkCancel + MsgBoxStyle.Question, "ElvaRia Digital Video Recorder")
                    If (clearOldFolder = MsgBoxResult.Ok) Then
                        Me.clearDirectory(New DirectoryInfo(capturePath))
                    End If
                End If
                Me.browseButton.Enabled = True
                Me.okBtn.Enabled = True
                Me.cancelBtn.Enabled = True
                Me.applyBtn.Enabled = True

                Me.Cursor = Cursors.Default
                Application.DoEvents()
                Utilities.RegistryEditor.Instance.WriteCVLibraryRegistryValue(CaptureAndConvert.Constants.REG_CaptureFolder, FolderBrowserDialog1.SelectedPath)
            End If
    End Sub

    Protected Overridable Sub LogException(ByVal ex As Exception)
        Logger.Log(ex.ToString)
    End Sub
    Protected Overridable Sub LnLog(ByVal msg As String)
        Logger.LnLog(msg)
    End Sub
    Protected Overridable Sub Log(ByVal msg As String)
        Logger.Log(msg)
    End Sub
    Protected Overridable Sub LogLn(ByVal msg As String)
        Logger.LogLn(msg)
    End Sub
End Class

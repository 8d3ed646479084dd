Imports System.ComponentModel
Imports System.IO
Imports ElvaRia.Data.Local
Imports FenviNor

Namespace ElvaRia.CvIO

    ''' <summary>Log category of the library's import/export; its logger is shared with the host's main logger.</summary>
    Public Class CvLogger
        Inherits FenviNor.Log.LoggerBase
    End Class

    Public Class CvLog
        Inherits FenviNor.Log.LoggerManager(Of CvLogger)
    End Class

    ''' <summary>
    ''' Extracts every library record as a .clk package ("title.clk", with its chapters and
    ''' resources) into a chosen folder, on a background worker.
    ''' </summary>
    Public Class frmExtractAll
        Inherits Form

        Private ReadOnly folderTextBox As New TextBox With {.Location = New Point(12, 12), .Size = New Size(360, 20)}
        Private ReadOnly browseButton As New Button With {.Location = New Point(378, 10), .Size = New Size(90, 24), .Text = "Browse..."}
        Private ReadOnly progressBar As New ProgressBar With {.Location = New Point(12, 44), .Size = New Size(456, 20)}
        Private ReadOnly statusLabel As New Label With {.Location = New Point(12, 70), .Size = New Size(456, 36)}
        Private ReadOnly extractButton As New Button With {.Location = New Point(282, 112), .Size = New Size(90, 26), .Text = "Extract"}
        Private ReadOnly closeButton As New Button With {.Location = New Point(378, 112), .Size = New Size(90, 26), .Text = "Close"}
        Private WithEvents worker As New BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}

        Public Sub New()
            Text = "Extract Videos"
            ClientSize = New Size(480, 150)
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            Controls.AddRange(New Control() {folderTextBox, browseButton, progressBar, statusLabel, extractButton, closeButton})
            AddHandler browseButton.Click, AddressOf BrowseButton_Click
            AddHandler extractButton.Click, AddressOf ExtractButton_Click
            AddHandler closeButton.Click, AddressOf CloseButton_Click
        End Sub

        ''' <summary>The library database and binary data folder; the library's own unless set.</summary>
        Public Property DatabaseFilePath As String = LibraryInfo.DatabaseFilePath
        Public Property BinaryDirPath As String = LibraryInfo.BinaryDirPath

        Private Sub BrowseButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Using dialog As New FolderBrowserDialog
                If dialog.ShowDialog(Me) = DialogResult.OK Then folderTextBox.Text = dialog.SelectedPath
            End Using
        End Sub

        Private Sub ExtractButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            If Not Directory.Exists(folderTextBox.Text) Then
                statusLabel.Text = "Please choose an existing folder."
                Return
            End If
            extractButton.Enabled = False
            worker.RunWorkerAsync(folderTextBox.Text)
        End Sub

        Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            If worker.IsBusy Then worker.CancelAsync() Else Close()
        End Sub

        Private Sub worker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles worker.DoWork
            Dim dataSource As New DirectLibraryDataSource With {.DatabaseFilePath = DatabaseFilePath}
            dataSource.LoadAllLibraryContent()
            Dim ids = (From row In dataSource.RawData.CV_Videos Where row.RowState <> DataRowState.Deleted Select row.ID).ToList()
            Dim failed As Integer = 0
            For i As Integer = 0 To ids.Count - 1
                If worker.CancellationPending Then e.Cancel = True : Return
                Try
                    Using package As New ClkPackage
                        package.ReadLibraryRecord(ids(i), DatabaseFilePath, BinaryDirPath)
                        package.WriteClk(Path.Combine(CStr(e.Argument), SafeFileName(package.Title, ids(i)) & ".clk"))
                    End Using
                Catch ex As Exception
                    failed += 1
                    CvLog.RecordMessage(ex, String.Format("Extracting record {0} failed.", ids(i)), "{5A7C3E91-2D4B-4F60-8B1E-9C3D7A2F6B85}")
                End Try
                worker.ReportProgress(CInt((i + 1) * 100 / ids.Count), String.Format("{0} of {1} extracted.", i + 1 - failed, ids.Count))
            Next
            e.Result = failed
        End Sub

        ''' <summary>The title without the characters a file name may not hold; the record ID when nothing is left.</summary>
        Public Shared Function SafeFileName(ByVal title As String, ByVal recordId As Integer) As String
            Dim name As String = New String(If(title, String.Empty).Where(Function(c) Not Path.GetInvalidFileNameChars().Contains(c)).ToArray()).Trim()
            Return If(name.Length = 0, recordId.ToString(), name)
        End Function

        Private Sub worker_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles worker.ProgressChanged
            progressBar.Value = e.ProgressPercentage
            statusLabel.Text = CStr(e.UserState)
        End Sub

        Private Sub worker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles worker.RunWorkerCompleted
            extractButton.Enabled = True
            If e.Error IsNot Nothing Then
                statusLabel.Text = "The library could not be read: " & e.Error.Message
            ElseIf e.Cancelled Then
                statusLabel.Text = "Extraction cancelled. " & statusLabel.Text
            ElseIf CInt(e.Result) > 0 Then
                statusLabel.Text &= String.Format(" {0} records could not be extracted (see the log).", e.Result)
            End If
        End Sub
    End Class

End Namespace

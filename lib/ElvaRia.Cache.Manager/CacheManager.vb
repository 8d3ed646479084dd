Imports System.IO
Imports ElvaRia.Data.Local

Namespace ElvaRia.Cache.Manager

    ''' <summary>Log category of the cache manager; its logger is shared with the host's main logger.</summary>
    Public Class CvLogger
        Inherits FenviNor.Log.LoggerBase
    End Class

    Public Class ManagerLog
        Inherits FenviNor.Log.LoggerManager(Of CvLogger)
    End Class

    ''' <summary>
    ''' The library's local cache, which the cache server hands to wireless clients: lists the
    ''' cached files with their size, opens the folder and removes chosen files.
    ''' </summary>
    Public Class CacheManager
        Inherits Form

        Private ReadOnly fileListView As New ListView With {.View = View.Details, .FullRowSelect = True, .Dock = DockStyle.Fill}
        Private ReadOnly statusLabel As New Label With {.Dock = DockStyle.Bottom, .Height = 22}
        Private ReadOnly buttonPanel As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
        Private ReadOnly closeButton As New Button With {.Text = "Close", .DialogResult = DialogResult.Cancel}
        Private ReadOnly deleteButton As New Button With {.Text = "Remove", .Enabled = False}
        Private ReadOnly openButton As New Button With {.Text = "Open folder"}
        Private ReadOnly refreshButton As New Button With {.Text = "Refresh"}

        Public Sub New()
            Text = "Local Cache"
            ClientSize = New Size(560, 400)
            CancelButton = closeButton
            fileListView.Columns.Add("File", 320)
            fileListView.Columns.Add("Size (KB)", 90, HorizontalAlignment.Right)
            fileListView.Columns.Add("Modified", 130)
            buttonPanel.Controls.AddRange(New Control() {closeButton, deleteButton, openButton, refreshButton})
            Controls.Add(fileListView)
            Controls.Add(buttonPanel)
            Controls.Add(statusLabel)
            AddHandler Load, Sub() LoadFiles()
            AddHandler refreshButton.Click, Sub() LoadFiles()
            AddHandler openButton.Click, AddressOf OpenButton_Click
            AddHandler deleteButton.Click, AddressOf DeleteButton_Click
            AddHandler fileListView.SelectedIndexChanged, Sub() deleteButton.Enabled = fileListView.SelectedItems.Count > 0
        End Sub

        ''' <summary>The cache folder; the library's local cache folder unless set.</summary>
        Public Property CacheDirPath As String = LibraryInfo.LocalCacheDirPath

        Private Sub LoadFiles()
            fileListView.Items.Clear()
            If String.IsNullOrEmpty(CacheDirPath) OrElse Not Directory.Exists(CacheDirPath) Then
                statusLabel.Text = "The local cache folder is not available."
                openButton.Enabled = False
                Return
            End If
            Dim total As Long = 0
            For Each file As FileInfo In New DirectoryInfo(CacheDirPath).GetFiles("*", SearchOption.AllDirectories)
                Dim item As New ListViewItem(New String() {file.FullName.Substring(CacheDirPath.Length).TrimStart(Path.DirectorySeparatorChar, "\"c), (file.Length \ 1024).ToString("N0"), file.LastWriteTime.ToString("g")}) With {.Tag = file.FullName}
                fileListView.Items.Add(item)
                total += file.Length
            Next
            statusLabel.Text = String.Format("{0} files, {1:N0} MB in {2}", fileListView.Items.Count, total \ (1024 * 1024), CacheDirPath)
        End Sub

        Private Sub OpenButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Process.Start(CacheDirPath)
            Catch ex As Exception
                ManagerLog.RecordMessage(ex, Nothing, "{2C9E4B17-6A3D-4E58-B0F2-7D1A5C8E3B60}")
            End Try
        End Sub

        Private Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            If MessageBox.Show(Me, String.Format("Remove {0} files from the local cache?", fileListView.SelectedItems.Count), Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            For Each item As ListViewItem In fileListView.SelectedItems
                Try
                    File.Delete(CStr(item.Tag))
                Catch ex As Exception
                    ManagerLog.RecordMessage(ex, String.Format("Removing {0} from the local cache failed.", item.Tag), "{9D3F6A28-4B1C-4E7A-8C05-2E6B9F1D7A34}")
                End Try
            Next
            LoadFiles()
        End Sub
    End Class

End Namespace

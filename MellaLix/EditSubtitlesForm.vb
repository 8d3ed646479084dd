Imports System.IO
Imports ElvaRia.Data.Local

''' <summary>
''' The chapter list's Subtitles button: the record's video chapters and whether each has a
''' subtitle file. A subtitle (.srt) is kept as DataPath\Subtitles\&lt;chapter ID&gt;.srt and flagged in
''' CV_VideoChapters.SubtitleAvailable.
''' </summary>
Friend Class EditSubtitlesForm
    Inherits Form

    Private ReadOnly recordId As Integer
    Private ReadOnly subtitleDirPath As String
    Private ReadOnly datasource As DirectLibraryDataSource
    Private ReadOnly chapterList As New ListView() With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .MultiSelect = False, .HideSelection = False}
    Private WithEvents attachButton As New Button() With {.Text = "Attach...", .Width = 90}
    Private WithEvents removeButton As New Button() With {.Text = "Remove", .Width = 90}
    Private WithEvents closeButton As New Button() With {.Text = "Close", .Width = 90}

    Public Sub New(ByVal recordId As Integer, ByVal dataPath As String)
        Me.recordId = recordId
        Me.subtitleDirPath = Path.Combine(dataPath, "Subtitles")
        Me.datasource = ElvaRia.Upload.Components.ServiceProviderExtension.GetService(Of DirectLibraryDataSource)(LibraryMain.RootForm)
        Me.Text = "Subtitles"
        Me.ClientSize = New Size(460, 320)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Padding = New Padding(8)
        chapterList.Columns.Add("Chapter", 300)
        chapterList.Columns.Add("Subtitle", 120)
        Dim buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        buttons.Controls.Add(closeButton)
        buttons.Controls.Add(removeButton)
        buttons.Controls.Add(attachButton)
        Me.Controls.Add(chapterList)
        Me.Controls.Add(buttons)
        FillChapters()
    End Sub

    Private Sub FillChapters()
        chapterList.Items.Clear()
        If datasource Is Nothing Then Return
        datasource.LoadVideoChapter(recordId)
        For Each chapter In datasource.RawData.CV_VideoChapters.Where(Function(row) row.VideoID = recordId).OrderBy(Function(row) row.ChapterNumber)
            Dim hasSubtitle As Boolean = File.Exists(SubtitlePath(chapter.ID))
            Dim item As New ListViewItem(chapter.ChapterTitle) With {.Tag = chapter.ID}
            item.SubItems.Add(If(hasSubtitle, "Yes", "No"))
            chapterList.Items.Add(item)
        Next
    End Sub

    Private Function SubtitlePath(ByVal chapterId As Integer) As String
        Return Path.Combine(subtitleDirPath, chapterId & ".srt")
    End Function

    Private Function SelectedChapterId() As Integer
        If chapterList.SelectedItems.Count = 0 Then Return -1
        Return CInt(chapterList.SelectedItems(0).Tag)
    End Function

    Private Sub attachButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles attachButton.Click
        Dim chapterId As Integer = SelectedChapterId()
        If chapterId < 0 Then Return
        Using dialog As New OpenFileDialog With {.Filter = "Subtitles (*.srt)|*.srt", .RestoreDirectory = True}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                Directory.CreateDirectory(subtitleDirPath)
                File.Copy(dialog.FileName, SubtitlePath(chapterId), True)
                datasource.UpdateVideoChapterSubtitle(chapterId, True)
            Catch ex As Exception
                MessageBox.Show(Me, String.Format("The subtitle could not be attached.{0}Error: {1}", vbCrLf, ex.Message), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                GeneralLog.RecordMessage(ex, Nothing, "{D8E9F0A1-B2C3-4D4E-9F5A-6B7C8D9E0F1A}")
            End Try
        End Using
        FillChapters()
    End Sub

    Private Sub removeButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles removeButton.Click
        Dim chapterId As Integer = SelectedChapterId()
        If chapterId < 0 Then Return
        Try
            If File.Exists(SubtitlePath(chapterId)) Then
                File.SetAttributes(SubtitlePath(chapterId), FileAttributes.Normal)
                File.Delete(SubtitlePath(chapterId))
            End If
            datasource.UpdateVideoChapterSubtitle(chapterId, False)
        Catch ex As Exception
            MessageBox.Show(Me, String.Format("The subtitle could not be removed.{0}Error: {1}", vbCrLf, ex.Message), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            GeneralLog.RecordMessage(ex, Nothing, "{E9F0A1B2-C3D4-4E5F-8A6B-7C8D9E0F1A2B}")
        End Try
        FillChapters()
    End Sub

    Private Sub closeButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles closeButton.Click
        Me.Close()
    End Sub

End Class

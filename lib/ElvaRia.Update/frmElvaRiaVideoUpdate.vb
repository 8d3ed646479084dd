Imports ElvaRia.Data.Local
Imports ElvaRia.License
Imports ElvaRia.License.Validator

Namespace ElvaRia.Update

    ''' <summary>
    ''' The subscription of the library's licensed videos: checks them against the content licences
    ''' (LocalContentValidator) and lists each with its licence state.
    ''' </summary>
    Public Class frmElvaRiaVideoUpdate
        Inherits Form

        Private ReadOnly recordListView As New ListView With {.View = View.Details, .FullRowSelect = True, .Dock = DockStyle.Fill}
        Private ReadOnly statusLabel As New Label With {.Dock = DockStyle.Bottom, .Height = 40}
        Private ReadOnly checkButton As New Button With {.Text = "Check licences", .Dock = DockStyle.Bottom, .Height = 28}

        Public Sub New()
            Text = "ElvaRia Video Subscription"
            ClientSize = New Size(560, 380)
            recordListView.Columns.Add("ID", 60)
            recordListView.Columns.Add("Title", 330)
            recordListView.Columns.Add("Licence", 140)
            Controls.Add(recordListView)
            Controls.Add(checkButton)
            Controls.Add(statusLabel)
            AddHandler checkButton.Click, Sub() CheckLicences()
            AddHandler Load, Sub() CheckLicences()
        End Sub

        ''' <summary>The library database; the library's own unless set.</summary>
        Public Property DatabaseFilePath As String = LibraryInfo.DatabaseFilePath

        ''' <summary>The licensee; the library registry's "School Name" unless set.</summary>
        Public Property SchoolName As String

        Private Sub CheckLicences()
            recordListView.Items.Clear()
            Try
                Dim dataSource As New DirectLibraryDataSource With {.DatabaseFilePath = DatabaseFilePath}
                dataSource.LoadAllLibraryContent()
                If SchoolName Is Nothing Then
                    Using lic As New FenviNor.CvLicense
                        SchoolName = lic.Name
                    End Using
                End If
                Dim licensee As New CustomInfo With {.SchoolName = SchoolName}
                Dim validator As New LocalContentValidator With {.Licensee = licensee, .DataSource = dataSource.RawData, .LicenceRepository = New LocalLicenceRepository With {.Licensee = licensee}}
                AddHandler validator.ProcessAborted, Sub(s, e) ShowStates(validator.DataSource, Nothing, e.Exception)
                AddHandler validator.ProcessCompleted, Sub(s, e) ShowStates(validator.DataSource, e.Results, Nothing)
                validator.Run()
            Catch ex As Exception
                statusLabel.Text = "The library could not be read: " & ex.Message
            End Try
        End Sub

        ''' <summary>A video is licensed while a licence that has not expired covers it.</summary>
        Private Sub ShowStates(ByVal dataSource As FenviNor.ElvaRiaVideo, ByVal results As IEnumerable(Of ContentValidationResult), ByVal failure As Exception)
            Dim valid = If(results, New List(Of ContentValidationResult)).Where(Function(r) Not r.LicenceExpired AndAlso r.Records IsNot Nothing).SelectMany(Function(r) r.Records).Select(Function(r) r.ID).ToList()
            Dim licensed = LocalLicenceRepository.GetLicensedRecordList(dataSource)
            For Each row In licensed
                recordListView.Items.Add(New ListViewItem(New String() {row.ID.ToString(), If(row.IsNull("VideoTitle"), String.Empty, row.VideoTitle), If(valid.Contains(row.ID), "Licensed", "Not licensed")}))
            Next
            Dim invalidCount = licensed.Where(Function(r) Not valid.Contains(r.ID)).Count()
            statusLabel.Text = If(failure IsNot Nothing,
                String.Format("Content licence validation failed: {0} {1} licensed videos are not available to ElvaRia users.", failure.Message, invalidCount),
                String.Format("{0} licensed videos, {1} without a valid licence.", licensed.Count, invalidCount))
        End Sub
    End Class

End Namespace

Imports System.IO
Imports System.Threading
Imports ElvaRia.Data.Local
Imports FenviNor

''' <summary>
''' Tools > Extract: writes a library record (video, audio or image collection) to a package
''' file (.clk) the user names, with its files; cached copies are included when the setting
''' ExportClkFileWithCacheData is on. The folder last used is remembered (LastExtractDirPath).
''' </summary>
Friend Class ExtractObject
    Inherits Form
    Implements IServiceProvider

    Private ReadOnly services As System.ComponentModel.Design.ServiceContainer
    Private ReadOnly titleLabel As New Label() With {.Dock = DockStyle.Top, .Height = 40, .TextAlign = ContentAlignment.MiddleLeft}
    Private ReadOnly progressBar As New ProgressBar() With {.Dock = DockStyle.Top, .Height = 22, .Maximum = 1000}
    Private ReadOnly statusLabel As New Label() With {.Dock = DockStyle.Top, .Height = 28, .TextAlign = ContentAlignment.MiddleLeft}
    Private WithEvents extractButton As New Button() With {.Text = "Extract..."}
    Private WithEvents closeButton As New Button() With {.Text = "Close"}
    Private extracting As Boolean

    ''' <summary>The library record to extract.</summary>
    Public Property RecordID As Integer

    Public Sub New()
        Me.New(Nothing)
    End Sub

    Public Sub New(ByVal parentProvider As IServiceProvider)
        services = New System.ComponentModel.Design.ServiceContainer(parentProvider)
        Me.Text = "Extract from ElvaRia"
        Me.ClientSize = New Size(420, 150)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Padding = New Padding(10)
        Dim buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        buttons.Controls.Add(closeButton)
        buttons.Controls.Add(extractButton)
        Me.Controls.Add(statusLabel)
        Me.Controls.Add(progressBar)
        Me.Controls.Add(titleLabel)
        Me.Controls.Add(buttons)
    End Sub

    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
        Return services.GetService(serviceType)
    End Function

    Private Function LoadPackage() As ClkPackage
        Dim package As New ClkPackage()
        Dim datasource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
        If datasource Is Nothing Then
            package.ReadLibraryRecord(RecordID, LibraryMain.LibraryDatabasePath, LibraryMain.DataPath)
        Else
            package.ReadLibraryRecord(RecordID, datasource)
        End If
        Return package
    End Function

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        Try
            titleLabel.Text = LoadPackage().Title
        Catch ex As Exception
            titleLabel.Text = String.Format("Record {0}", RecordID)
            GeneralLog.RecordMessage(ex, Nothing, "{B6C7D8E9-F0A1-4B2C-9D3E-4F5A6B7C8D9E}")
        End Try
    End Sub

    Private Sub extractButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles extractButton.Click
        Dim targetPath As String
        Using dialog As New SaveFileDialog With {.Filter = "ElvaRia Package (*.clk)|*.clk", .FileName = titleLabel.Text, .DefaultExt = "clk"}
            If Not String.IsNullOrEmpty(My.Settings.LastExtractDirPath) AndAlso Directory.Exists(My.Settings.LastExtractDirPath) Then dialog.InitialDirectory = My.Settings.LastExtractDirPath
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            targetPath = dialog.FileName
        End Using
        My.Settings.LastExtractDirPath = Path.GetDirectoryName(targetPath)
        My.Settings.Save()

        extracting = True
        extractButton.Enabled = False
        statusLabel.Text = "Extracting..."
        Dim includeCache As Boolean = My.Settings.ExportClkFileWithCacheData
        ThreadPool.QueueUserWorkItem(Sub()
                                         Dim failure As Exception = Nothing
                                         Try
                                             Dim package As ClkPackage = LoadPackage()
                                             AddHandler package.ProgressChanged, Sub(s, args) UiInvokeExtension.Dispatch(Sub() progressBar.Value = CInt(Math.Max(0, Math.Min(1.0, args.Progress)) * 1000))
                                             package.WriteClk(targetPath, includeCache)
                                         Catch ex As Exception
                                             failure = ex
                                             GeneralLog.RecordMessage(ex, Nothing, "{C7D8E9F0-A1B2-4C3D-8E4F-5A6B7C8D9E0F}")
                                         End Try
                                         UiInvokeExtension.Dispatch(Sub()
                                                                        extracting = False
                                                                        extractButton.Enabled = True
                                                                        progressBar.Value = If(failure Is Nothing, progressBar.Maximum, 0)
                                                                        statusLabel.Text = If(failure Is Nothing, String.Format("Extracted to {0}", targetPath), String.Format("Extraction failed: {0}", failure.Message))
                                                                    End Sub)
                                     End Sub)
    End Sub

    Private Sub closeButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles closeButton.Click
        Me.Close()
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' A package being written is finished first.
        If extracting Then e.Cancel = True
        MyBase.OnFormClosing(e)
    End Sub

End Class

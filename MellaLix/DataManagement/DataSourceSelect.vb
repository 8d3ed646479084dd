Imports System.IO
Imports FenviNor

Namespace DataManagement

    ''' <summary>
    ''' The Data Management window: verifies the library's binary data folder (missing files shown
    ''' in MissingFileFormWithTree), relocates it to a new folder (RelocationController), and hosts
    ''' the local cache panel.
    ''' </summary>
    Friend Class DataSourceSelect
        Inherits System.Windows.Forms.Form
        Implements IServiceProvider

        ''' <summary>The kinds of library files, each kept in its own folder under the data folder.</summary>
        Public Enum CVFileType
            CV
            Audio
            Images
            LO
            Resources
            CoverImages
            Subtitles
        End Enum

        Private components As System.ComponentModel.IContainer
        Friend WithEvents grpLibraryData As GroupBox
        Friend WithEvents lblDataDirPath As Label
        Friend WithEvents txtDataDirPath As TextBox
        Friend WithEvents btnVerify As Button
        Friend WithEvents btnRelocate As Button
        Friend WithEvents cmbFileType As ComboBox
        Friend WithEvents btnMissingFiles As Button
        Friend WithEvents prgProgress As ProgressBar
        Friend WithEvents lblStatus As Label
        Friend WithEvents pnlLocalCache As LocalCacheDataPanel
        Friend WithEvents btnClose As Button
        Friend WithEvents progressTimer As System.Windows.Forms.Timer

        Private services As System.ComponentModel.Design.ServiceContainer
        Private WithEvents verificationCtrl As VerificationController
        Private WithEvents relocationCtrl As RelocationController
        Private ReadOnly displayer As New DataVerificationProgressDisplayerTrivial()

        Public Sub New()
            InitializeComponent()
            verificationCtrl = New VerificationController(components)
            relocationCtrl = New RelocationController(components)
        End Sub

        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container()
            SuspendLayout()
            grpLibraryData = New GroupBox With {.Text = "ElvaRia Data", .Location = New Point(8, 8), .Size = New Size(366, 160)}
            lblDataDirPath = New Label With {.Text = "Data folder:", .Location = New Point(8, 22), .Size = New Size(80, 18)}
            txtDataDirPath = New TextBox With {.ReadOnly = True, .Location = New Point(90, 20), .Size = New Size(266, 20)}
            btnVerify = New Button With {.Text = "Verify Data", .Location = New Point(90, 48), .Size = New Size(128, 24)}
            btnRelocate = New Button With {.Text = "Relocate Data...", .Location = New Point(228, 48), .Size = New Size(128, 24)}
            cmbFileType = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(90, 79), .Size = New Size(128, 21)}
            cmbFileType.Items.AddRange([Enum].GetNames(GetType(CVFileType)))
            cmbFileType.SelectedIndex = 0
            btnMissingFiles = New Button With {.Text = "Missing Files...", .Enabled = False, .Location = New Point(228, 78), .Size = New Size(128, 24)}
            prgProgress = New ProgressBar With {.Location = New Point(8, 108), .Size = New Size(348, 16)}
            lblStatus = New Label With {.Location = New Point(8, 130), .Size = New Size(348, 24)}
            grpLibraryData.Controls.AddRange(New Control() {lblDataDirPath, txtDataDirPath, btnVerify, btnRelocate, cmbFileType, btnMissingFiles, prgProgress, lblStatus})
            pnlLocalCache = New LocalCacheDataPanel With {.Location = New Point(8, 174)}
            btnClose = New Button With {.Text = "Close", .DialogResult = DialogResult.Cancel, .Location = New Point(299, 284), .Size = New Size(75, 24)}
            progressTimer = New System.Windows.Forms.Timer(components) With {.Interval = 250}

            Controls.AddRange(New Control() {grpLibraryData, pnlLocalCache, btnClose})
            CancelButton = btnClose
            AutoScaleDimensions = New SizeF(6.0!, 13.0!)
            AutoScaleMode = AutoScaleMode.Font
            ClientSize = New Size(382, 316)
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            StartPosition = FormStartPosition.CenterParent
            Text = "Data Management"
            ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' Call once before showing: the controllers find the progress displayer and the local cache
        ''' relocation controller here, the rest (data source, service clients) in parentProvider.
        ''' </summary>
        Public Sub InitializeServices(ByVal parentProvider As IServiceProvider)
            services = New System.ComponentModel.Design.ServiceContainer(parentProvider)
            services.AddService(GetType(IDataVerificationProgressDisplayer), displayer)
            services.AddService(GetType(IProgressDisplayer), displayer)
            services.AddService(GetType(LocalCacheRelocationController), New LocalCacheRelocationController(Me))
            pnlLocalCache.InitializeServices(Me)

            Try
                Using netEx As New CvNetEx()
                    txtDataDirPath.Text = netEx.GetLibraryServerDataPath()
                End Using
            Catch ex As Exception
                lblStatus.Text = ex.Message
            End Try
        End Sub

        Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
            If services Is Nothing Then Return Nothing
            Return services.GetService(serviceType)
        End Function

        Private Sub btnVerify_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnVerify.Click
            SetRunning(True)
            verificationCtrl.Start(Me)
        End Sub

        Private Sub btnRelocate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRelocate.Click
            Using dialog As New FolderBrowserDialog With {.Description = "Select the new location of the ElvaRia data."}
                If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                relocationCtrl.NewDataDirPath = dialog.SelectedPath
            End Using
            SetRunning(True)
            relocationCtrl.Start(Me)
        End Sub

        Private Sub SetRunning(ByVal running As Boolean)
            btnVerify.Enabled = Not running
            btnRelocate.Enabled = Not running
            btnClose.Enabled = Not running
            progressTimer.Enabled = running
        End Sub

        Private Sub progressTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles progressTimer.Tick
            prgProgress.Value = Math.Max(0, Math.Min(100, displayer.Progress))
            lblStatus.Text = displayer.Message
        End Sub

        ''' <summary>Shows the verified records in the missing-files tree (every kind of file included).</summary>
        Private Sub verificationCtrl_ProcedureFinished(ByVal sender As Object, ByVal e As EventArgs) Handles verificationCtrl.ProcedureFinished
            BeginInvoke(New MethodInvoker(
                Sub()
                    SetRunning(False)
                    progressTimer_Tick(Nothing, EventArgs.Empty)
                    btnMissingFiles.Enabled = True
                    Dim result As VerificationResult = verificationCtrl.Result
                    Using frm As New MissingFileFormWithTree()
                        frm.SetData(result.CategoryList, result.RecordList.Values.SelectMany(Function(records) records.Values).ToList(), RecordComponent.All)
                        frm.ShowDialog(Me)
                    End Using
                End Sub))
        End Sub

        ''' <summary>Lists the files of the chosen kind that the last verification did not find.</summary>
        Private Sub btnMissingFiles_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMissingFiles.Click
            Dim fileType = CType(cmbFileType.SelectedIndex, CVFileType)
            Dim records = verificationCtrl.Result.RecordList.Values.SelectMany(Function(list) list.Values).ToList()
            Dim missing As New ArrayList
            Select Case fileType
                Case CVFileType.CoverImages
                    missing.AddRange((From r In records Where r.CoverImage IsNot Nothing AndAlso Not r.CoverImage.Exists Select r.ID & r.CoverImage.FileExtension).ToArray())
                Case CVFileType.Resources
                    missing.AddRange((From r In records Where r.Resources IsNot Nothing From f In r.Resources.Values Where Not f.Exists Select f.ID & f.FileExtension).ToArray())
                Case CVFileType.Subtitles
                    missing.AddRange((From r In records Where r.Chapters IsNot Nothing From c In r.Chapters.Values.OfType(Of CvdvVideoChapter)()
                                      Where c.Subtitle IsNot Nothing AndAlso Not c.Subtitle.Exists Select c.ID & c.Subtitle.FileExtension).ToArray())
                Case Else
                    Dim recordTypes() As ClkPackage.ObjectType = {ClkPackage.ObjectType.Video, ClkPackage.ObjectType.Audio, ClkPackage.ObjectType.ImageCollection, ClkPackage.ObjectType.LearningObject}
                    missing.AddRange((From r In records Where r.ObjectType = recordTypes(fileType) AndAlso r.Chapters IsNot Nothing From f In r.Chapters.Values Where Not f.Exists Select f.ID & f.FileExtension).ToArray())
            End Select
            Using frm As New MissingFilesForm(fileType, missing)
                frm.ShowDialog(Me)
            End Using
        End Sub

        Private Sub relocationCtrl_ProcedureFinished(ByVal sender As Object, ByVal e As EventArgs) Handles relocationCtrl.ProcedureFinished
            BeginInvoke(New MethodInvoker(
                Sub()
                    SetRunning(False)
                    progressTimer_Tick(Nothing, EventArgs.Empty)
                    txtDataDirPath.Text = relocationCtrl.NewDataDirPath
                End Sub))
        End Sub

        Private Sub controller_ProcedureAborted(ByVal sender As Object, ByVal e As EventArgs) Handles verificationCtrl.ProcedureAborted, relocationCtrl.ProcedureAborted
            Dim args = TryCast(e, CvEventArgs)
            BeginInvoke(New MethodInvoker(
                Sub()
                    SetRunning(False)
                    Dim message As String = "The procedure was stopped."
                    If args IsNot Nothing AndAlso Not String.IsNullOrEmpty(args.Message) Then
                        message = args.Message
                    ElseIf args IsNot Nothing AndAlso args.Exception IsNot Nothing Then
                        message = args.Exception.Message
                    End If
                    lblStatus.Text = message
                    MsgBox(message, MsgBoxStyle.Exclamation, Text)
                End Sub))
        End Sub

        ''' <summary>The relocation asks before going on with many files missing; No cancels it.</summary>
        Private Sub relocationCtrl_ProcedureAborting(ByVal sender As Object, ByVal e As ProcedureAbortingEventArgs) Handles relocationCtrl.ProcedureAborting
            Invoke(New MethodInvoker(Sub() e.Cancelled = (MsgBox(e.Message, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Text) = MsgBoxResult.No)))
        End Sub

    End Class

End Namespace

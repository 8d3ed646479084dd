Partial Class AddVideoFromDrDivX
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents manualAddGroupBoxDigital As System.Windows.Forms.GroupBox
    Friend WithEvents videoTitleLabelDigital As System.Windows.Forms.Label
    Friend WithEvents videoTitleTextBoxDigital As System.Windows.Forms.TextBox
    Friend WithEvents durationLabelDigital As System.Windows.Forms.Label
    Friend WithEvents durationTextBoxDigital As System.Windows.Forms.TextBox
    Friend WithEvents removeImageButtonDigital As System.Windows.Forms.Button
    Friend WithEvents coverImagePicDigital As System.Windows.Forms.PictureBox
    Friend WithEvents coverImageLabelDigital As System.Windows.Forms.Label
    Friend WithEvents imageBrowseButtonDigital As System.Windows.Forms.Button
    Friend WithEvents descLabelDigital As System.Windows.Forms.Label
    Friend WithEvents descTextBoxDigital As System.Windows.Forms.TextBox
    Friend WithEvents ageGroupTextBoxDigital As System.Windows.Forms.TextBox
    Friend WithEvents distributorTextBoxDigital As System.Windows.Forms.TextBox
    Friend WithEvents txtItemCodeDigital As System.Windows.Forms.TextBox
    Friend WithEvents producerTextBoxDigital As System.Windows.Forms.TextBox
    Friend WithEvents yearTextBoxDigital As System.Windows.Forms.TextBox
    Friend WithEvents ageGroupLabelDigital As System.Windows.Forms.Label
    Friend WithEvents distributorLabelDigital As System.Windows.Forms.Label
    Friend WithEvents itemCodeLabelDigital As System.Windows.Forms.Label
    Friend WithEvents producerLabelDigital As System.Windows.Forms.Label
    Friend WithEvents yearLabelDigital As System.Windows.Forms.Label
    Friend WithEvents protectedKeyTextBoxDigital As System.Windows.Forms.TextBox
    Friend WithEvents protectedCheckBoxDigital As System.Windows.Forms.CheckBox
    Friend WithEvents screenrightsCheckBoxDigital As System.Windows.Forms.CheckBox
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddVideoFromDrDivX))
        Me.OKButton = New System.Windows.Forms.Button
        Me.manualAddGroupBoxDigital = New System.Windows.Forms.GroupBox
        Me.videoTitleLabelDigital = New System.Windows.Forms.Label
        Me.videoTitleTextBoxDigital = New System.Windows.Forms.TextBox
        Me.durationLabelDigital = New System.Windows.Forms.Label
        Me.durationTextBoxDigital = New System.Windows.Forms.TextBox
        Me.removeImageButtonDigital = New System.Windows.Forms.Button
        Me.coverImagePicDigital = New System.Windows.Forms.PictureBox
        Me.coverImageLabelDigital = New System.Windows.Forms.Label
        Me.imageBrowseButtonDigital = New System.Windows.Forms.Button
        Me.descLabelDigital = New System.Windows.Forms.Label
        Me.descTextBoxDigital = New System.Windows.Forms.TextBox
        Me.ageGroupTextBoxDigital = New System.Windows.Forms.TextBox
        Me.distributorTextBoxDigital = New System.Windows.Forms.TextBox
        Me.txtItemCodeDigital = New System.Windows.Forms.TextBox
        Me.producerTextBoxDigital = New System.Windows.Forms.TextBox
        Me.yearTextBoxDigital = New System.Windows.Forms.TextBox
        Me.ageGroupLabelDigital = New System.Windows.Forms.Label
        Me.distributorLabelDigital = New System.Windows.Forms.Label
        Me.itemCodeLabelDigital = New System.Windows.Forms.Label
        Me.producerLabelDigital = New System.Windows.Forms.Label
        Me.yearLabelDigital = New System.Windows.Forms.Label
        Me.protectedKeyTextBoxDigital = New System.Windows.Forms.TextBox
        Me.protectedCheckBoxDigital = New System.Windows.Forms.CheckBox
        Me.screenrightsCheckBoxDigital = New System.Windows.Forms.CheckBox
        Me.CancelButton = New System.Windows.Forms.Button
        Me.manualAddGroupBoxDigital.SuspendLayout()
        CType(Me.coverImagePicDigital, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OKButton
        '
        Me.OKButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.OKButton.Location = New System.Drawing.Point(488, 296)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(128, 24)
        Me.OKButton.TabIndex = 15
        Me.OKButton.Text = "OK"
        '
        'manualAddGroupBoxDigital
        '
        Me.manualAddGroupBoxDigital.Controls.Add(Me.videoTitleLabelDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.videoTitleTextBoxDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.durationLabelDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.durationTextBoxDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.removeImageButtonDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.coverImagePicDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.coverImageLabelDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.imageBrowseButtonDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.descLabelDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.descTextBoxDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.ageGroupTextBoxDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.distributorTextBoxDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.txtItemCodeDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.producerTextBoxDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.yearTextBoxDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.ageGroupLabelDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.distributorLabelDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.itemCodeLabelDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.producerLabelDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.yearLabelDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.protectedKeyTextBoxDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.protectedCheckBoxDigital)
        Me.manualAddGroupBoxDigital.Controls.Add(Me.screenrightsCheckBoxDigital)
        Me.manualAddGroupBoxDigital.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.manualAddGroupBoxDigital.Location = New System.Drawing.Point(8, 8)
        Me.manualAddGroupBoxDigital.Name = "manualAddGroupBoxDigital"
        Me.manualAddGroupBoxDigital.Size = New System.Drawing.Size(744, 280)
        Me.manualAddGroupBoxDigital.TabIndex = 59
        Me.manualAddGroupBoxDigital.TabStop = False
        Me.manualAddGroupBoxDigital.Text = "Video Details"
        '
        'videoTitleLabelDigital
        '
        Me.videoTitleLabelDigital.BackColor = System.Drawing.Color.Transparent
        Me.videoTitleLabelDigital.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.videoTitleLabelDigital.Location = New System.Drawing.Point(14, 24)
        Me.videoTitleLabelDigital.Name = "videoTitleLabelDigital"
        Me.videoTitleLabelDigital.Size = New System.Drawing.Size(71, 20)
        Me.videoTitleLabelDigital.TabIndex = 25
        Me.videoTitleLabelDigital.Text = "Video Title:"
        Me.videoTitleLabelDigital.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'videoTitleTextBoxDigital
        '
        Me.videoTitleTextBoxDigital.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.videoTitleTextBoxDigital.Location = New System.Drawing.Point(88, 24)
        Me.videoTitleTextBoxDigital.MaxLength = 255
        Me.videoTitleTextBoxDigital.Name = "videoTitleTextBoxDigital"
        Me.videoTitleTextBoxDigital.Size = New System.Drawing.Size(256, 20)
        Me.videoTitleTextBoxDigital.TabIndex = 2
        '
        'durationLabelDigital
        '
        Me.durationLabelDigital.BackColor = System.Drawing.Color.Transparent
        Me.durationLabelDigital.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.durationLabelDigital.Location = New System.Drawing.Point(12, 48)
        Me.durationLabelDigital.Name = "durationLabelDigital"
        Me.durationLabelDigital.Size = New System.Drawing.Size(73, 20)
        Me.durationLabelDigital.TabIndex = 29
        Me.durationLabelDigital.Text = "Duration:"
        Me.durationLabelDigital.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'durationTextBoxDigital
        '
        Me.durationTextBoxDigital.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.durationTextBoxDigital.Location = New System.Drawing.Point(88, 48)
        Me.durationTextBoxDigital.MaxLength = 50
        Me.durationTextBoxDigital.Name = "durationTextBoxDigital"
        Me.durationTextBoxDigital.Size = New System.Drawing.Size(256, 20)
        Me.durationTextBoxDigital.TabIndex = 3
        '
        'removeImageButtonDigital
        '
        Me.removeImageButtonDigital.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.removeImageButtonDigital.Location = New System.Drawing.Point(184, 232)
        Me.removeImageButtonDigital.Name = "removeImageButtonDigital"
        Me.removeImageButtonDigital.Size = New System.Drawing.Size(88, 24)
        Me.removeImageButtonDigital.TabIndex = 10
        Me.removeImageButtonDigital.Text = "Remove"
        '
        'coverImagePicDigital
        '
        Me.coverImagePicDigital.BackColor = System.Drawing.Color.White
        Me.coverImagePicDigital.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.coverImagePicDigital.Location = New System.Drawing.Point(88, 192)
        Me.coverImagePicDigital.Name = "coverImagePicDigital"
        Me.coverImagePicDigital.Size = New System.Drawing.Size(80, 76)
        Me.coverImagePicDigital.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.coverImagePicDigital.TabIndex = 49
        Me.coverImagePicDigital.TabStop = False
        '
        'coverImageLabelDigital
        '
        Me.coverImageLabelDigital.BackColor = System.Drawing.Color.Transparent
        Me.coverImageLabelDigital.Location = New System.Drawing.Point(13, 192)
        Me.coverImageLabelDigital.Name = "coverImageLabelDigital"
        Me.coverImageLabelDigital.Size = New System.Drawing.Size(72, 20)
        Me.coverImageLabelDigital.TabIndex = 48
        Me.coverImageLabelDigital.Text = "Cover Image:"
        Me.coverImageLabelDigital.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'imageBrowseButtonDigital
        '
        Me.imageBrowseButtonDigital.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.imageBrowseButtonDigital.Location = New System.Drawing.Point(184, 200)
        Me.imageBrowseButtonDigital.Name = "imageBrowseButtonDigital"
        Me.imageBrowseButtonDigital.Size = New System.Drawing.Size(88, 24)
        Me.imageBrowseButtonDigital.TabIndex = 9
        Me.imageBrowseButtonDigital.Text = "Browse"
        '
        'descLabelDigital
        '
        Me.descLabelDigital.BackColor = System.Drawing.Color.Transparent
        Me.descLabelDigital.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.descLabelDigital.Location = New System.Drawing.Point(376, 24)
        Me.descLabelDigital.Name = "descLabelDigital"
        Me.descLabelDigital.Size = New System.Drawing.Size(64, 20)
        Me.descLabelDigital.TabIndex = 42
        Me.descLabelDigital.Text = "Description:"
        Me.descLabelDigital.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'descTextBoxDigital
        '
        Me.descTextBoxDigital.AcceptsReturn = True
        Me.descTextBoxDigital.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.descTextBoxDigital.Location = New System.Drawing.Point(440, 24)
        Me.descTextBoxDigital.MaxLength = 500
        Me.descTextBoxDigital.Multiline = True
        Me.descTextBoxDigital.Name = "descTextBoxDigital"
        Me.descTextBoxDigital.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.descTextBoxDigital.Size = New System.Drawing.Size(288, 176)
        Me.descTextBoxDigital.TabIndex = 11
        '
        'ageGroupTextBoxDigital
        '
        Me.ageGroupTextBoxDigital.BackColor = System.Drawing.SystemColors.Window
        Me.ageGroupTextBoxDigital.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ageGroupTextBoxDigital.Location = New System.Drawing.Point(88, 168)
        Me.ageGroupTextBoxDigital.MaxLength = 50
        Me.ageGroupTextBoxDigital.Name = "ageGroupTextBoxDigital"
        Me.ageGroupTextBoxDigital.Size = New System.Drawing.Size(256, 20)
        Me.ageGroupTextBoxDigital.TabIndex = 8
        '
        'distributorTextBoxDigital
        '
        Me.distributorTextBoxDigital.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.distributorTextBoxDigital.Location = New System.Drawing.Point(88, 144)
        Me.distributorTextBoxDigital.MaxLength = 150
        Me.distributorTextBoxDigital.Name = "distributorTextBoxDigital"
        Me.distributorTextBoxDigital.Size = New System.Drawing.Size(256, 20)
        Me.distributorTextBoxDigital.TabIndex = 7
        '
        'txtItemCodeDigital
        '
        Me.txtItemCodeDigital.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtItemCodeDigital.Location = New System.Drawing.Point(88, 120)
        Me.txtItemCodeDigital.MaxLength = 50
        Me.txtItemCodeDigital.Name = "txtItemCodeDigital"
        Me.txtItemCodeDigital.Size = New System.Drawing.Size(256, 20)
        Me.txtItemCodeDigital.TabIndex = 6
        '
        'producerTextBoxDigital
        '
        Me.producerTextBoxDigital.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.producerTextBoxDigital.Location = New System.Drawing.Point(88, 96)
        Me.producerTextBoxDigital.MaxLength = 255
        Me.producerTextBoxDigital.Name = "producerTextBoxDigital"
        Me.producerTextBoxDigital.Size = New System.Drawing.Size(256, 20)
        Me.producerTextBoxDigital.TabIndex = 5
        '
        'yearTextBoxDigital
        '
        Me.yearTextBoxDigital.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.yearTextBoxDigital.Location = New System.Drawing.Point(88, 72)
        Me.yearTextBoxDigital.MaxLength = 20
        Me.yearTextBoxDigital.Name = "yearTextBoxDigital"
        Me.yearTextBoxDigital.Size = New System.Drawing.Size(256, 20)
        Me.yearTextBoxDigital.TabIndex = 4
        '
        'ageGroupLabelDigital
        '
        Me.ageGroupLabelDigital.BackColor = System.Drawing.Color.Transparent
        Me.ageGroupLabelDigital.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ageGroupLabelDigital.Location = New System.Drawing.Point(20, 168)
        Me.ageGroupLabelDigital.Name = "ageGroupLabelDigital"
        Me.ageGroupLabelDigital.Size = New System.Drawing.Size(65, 20)
        Me.ageGroupLabelDigital.TabIndex = 40
        Me.ageGroupLabelDigital.Text = "Age Group:"
        Me.ageGroupLabelDigital.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'distributorLabelDigital
        '
        Me.distributorLabelDigital.BackColor = System.Drawing.Color.Transparent
        Me.distributorLabelDigital.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.distributorLabelDigital.Location = New System.Drawing.Point(18, 144)
        Me.distributorLabelDigital.Name = "distributorLabelDigital"
        Me.distributorLabelDigital.Size = New System.Drawing.Size(67, 20)
        Me.distributorLabelDigital.TabIndex = 37
        Me.distributorLabelDigital.Text = "Distributor:"
        Me.distributorLabelDigital.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'itemCodeLabelDigital
        '
        Me.itemCodeLabelDigital.BackColor = System.Drawing.Color.Transparent
        Me.itemCodeLabelDigital.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.itemCodeLabelDigital.Location = New System.Drawing.Point(25, 120)
        Me.itemCodeLabelDigital.Name = "itemCodeLabelDigital"
        Me.itemCodeLabelDigital.Size = New System.Drawing.Size(60, 20)
        Me.itemCodeLabelDigital.TabIndex = 36
        Me.itemCodeLabelDigital.Text = "Item Code:"
        Me.itemCodeLabelDigital.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'producerLabelDigital
        '
        Me.producerLabelDigital.BackColor = System.Drawing.Color.Transparent
        Me.producerLabelDigital.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.producerLabelDigital.Location = New System.Drawing.Point(25, 96)
        Me.producerLabelDigital.Name = "producerLabelDigital"
        Me.producerLabelDigital.Size = New System.Drawing.Size(60, 20)
        Me.producerLabelDigital.TabIndex = 34
        Me.producerLabelDigital.Text = "Producer:"
        Me.producerLabelDigital.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'yearLabelDigital
        '
        Me.yearLabelDigital.BackColor = System.Drawing.Color.Transparent
        Me.yearLabelDigital.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.yearLabelDigital.Location = New System.Drawing.Point(36, 72)
        Me.yearLabelDigital.Name = "yearLabelDigital"
        Me.yearLabelDigital.Size = New System.Drawing.Size(49, 20)
        Me.yearLabelDigital.TabIndex = 32
        Me.yearLabelDigital.Text = "Year:"
        Me.yearLabelDigital.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'protectedKeyTextBoxDigital
        '
        Me.protectedKeyTextBoxDigital.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.protectedKeyTextBoxDigital.Location = New System.Drawing.Point(544, 240)
        Me.protectedKeyTextBoxDigital.MaxLength = 20
        Me.protectedKeyTextBoxDigital.Name = "protectedKeyTextBoxDigital"
        Me.protectedKeyTextBoxDigital.Size = New System.Drawing.Size(160, 20)
        Me.protectedKeyTextBoxDigital.TabIndex = 14
        Me.protectedKeyTextBoxDigital.TabStop = False
        '
        'protectedCheckBoxDigital
        '
        Me.protectedCheckBoxDigital.Location = New System.Drawing.Point(424, 240)
        Me.protectedCheckBoxDigital.Name = "protectedCheckBoxDigital"
        Me.protectedCheckBoxDigital.Size = New System.Drawing.Size(128, 15)
        Me.protectedCheckBoxDigital.TabIndex = 13
        Me.protectedCheckBoxDigital.TabStop = False
        Me.protectedCheckBoxDigital.Text = "Password Protect? -"
        '
        'screenrightsCheckBoxDigital
        '
        Me.screenrightsCheckBoxDigital.Location = New System.Drawing.Point(424, 216)
        Me.screenrightsCheckBoxDigital.Name = "screenrightsCheckBoxDigital"
        Me.screenrightsCheckBoxDigital.Size = New System.Drawing.Size(280, 16)
        Me.screenrightsCheckBoxDigital.TabIndex = 12
        Me.screenrightsCheckBoxDigital.TabStop = False
        Me.screenrightsCheckBoxDigital.Text = "Include Screenrights copyright notice?"
        '
        'CancelButton
        '
        Me.CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CancelButton.Location = New System.Drawing.Point(624, 296)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(128, 24)
        Me.CancelButton.TabIndex = 16
        Me.CancelButton.Text = "Cancel"
        '
        'AddVideoFromDrDivX
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(762, 328)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.manualAddGroupBoxDigital)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "AddVideoFromDrDivX"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia - Add Video From Dr. DivX"
        Me.manualAddGroupBoxDigital.ResumeLayout(False)
        Me.manualAddGroupBoxDigital.PerformLayout()
        CType(Me.coverImagePicDigital, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class

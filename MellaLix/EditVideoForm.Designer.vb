Partial Class EditVideoForm
    Inherits Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtItemCode As System.Windows.Forms.TextBox
    Friend WithEvents importButton As System.Windows.Forms.Button
    Friend WithEvents cancelButton As System.Windows.Forms.Button
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents coverImageLabel As System.Windows.Forms.Label
    Friend WithEvents coverImagePic As System.Windows.Forms.PictureBox
    Friend WithEvents descLabel As System.Windows.Forms.Label
    Friend WithEvents distributorLabel As System.Windows.Forms.Label
    Friend WithEvents durationLabel As System.Windows.Forms.Label
    Friend WithEvents imageBrowseButton As System.Windows.Forms.Button
    Friend WithEvents itemCodeLabel As System.Windows.Forms.Label
    Friend WithEvents producerLabel As System.Windows.Forms.Label
    Friend WithEvents yearLabel As System.Windows.Forms.Label
    Friend WithEvents videoTitleLabel As System.Windows.Forms.Label
    Friend WithEvents descTextBox As System.Windows.Forms.TextBox
    Friend WithEvents removeImageButton As System.Windows.Forms.Button
    Friend WithEvents manualAddGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents importVideoButtonImage As System.Windows.Forms.PictureBox
    Friend WithEvents distributorTextBox As PredictiveTextBox.PredictiveTextBoxControl
    Friend WithEvents yearTextBox As System.Windows.Forms.TextBox
    Friend WithEvents videoTitleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents durationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents producerTextBox As PredictiveTextBox.PredictiveTextBoxControl
    Friend WithEvents ageGroupLabel As System.Windows.Forms.Label
    Friend WithEvents ageGroupTextBox As System.Windows.Forms.TextBox
    Friend WithEvents screenrightsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents protectedCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents protectedKeyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ratingLabel As System.Windows.Forms.Label
    Friend WithEvents sourceLabel As System.Windows.Forms.Label
    Friend WithEvents sourceTextBox As PredictiveTextBox.PredictiveTextBoxControl
    Friend WithEvents ratingComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents publisherTextBox As PredictiveTextBox.PredictiveTextBoxControl
    Friend WithEvents toggleAudienceModeButton As System.Windows.Forms.Button
    Private WithEvents audienceFromComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents audienceTogglePanel As System.Windows.Forms.Panel
    Friend WithEvents AudienceDashLabel As System.Windows.Forms.Label
    Private WithEvents audienceToComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents publisherLabel As System.Windows.Forms.Label
    Friend WithEvents exportableCheckBox As System.Windows.Forms.CheckBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditVideoForm))
        Me.cancelButton = New System.Windows.Forms.Button
        Me.okButton = New System.Windows.Forms.Button
        Me.distributorLabel = New System.Windows.Forms.Label
        Me.itemCodeLabel = New System.Windows.Forms.Label
        Me.producerLabel = New System.Windows.Forms.Label
        Me.yearLabel = New System.Windows.Forms.Label
        Me.durationLabel = New System.Windows.Forms.Label
        Me.videoTitleLabel = New System.Windows.Forms.Label
        Me.distributorTextBox = New PredictiveTextBox.PredictiveTextBoxControl
        Me.txtItemCode = New System.Windows.Forms.TextBox
        Me.producerTextBox = New PredictiveTextBox.PredictiveTextBoxControl
        Me.yearTextBox = New System.Windows.Forms.TextBox
        Me.durationTextBox = New System.Windows.Forms.TextBox
        Me.videoTitleTextBox = New System.Windows.Forms.TextBox
        Me.ageGroupLabel = New System.Windows.Forms.Label
        Me.ageGroupTextBox = New System.Windows.Forms.TextBox
        Me.descLabel = New System.Windows.Forms.Label
        Me.descTextBox = New System.Windows.Forms.TextBox
        Me.imageBrowseButton = New System.Windows.Forms.Button
        Me.coverImageLabel = New System.Windows.Forms.Label
        Me.coverImagePic = New System.Windows.Forms.PictureBox
        Me.removeImageButton = New System.Windows.Forms.Button
        Me.manualAddGroupBox = New System.Windows.Forms.GroupBox
        Me.exportableCheckBox = New System.Windows.Forms.CheckBox
        Me.audienceTogglePanel = New System.Windows.Forms.Panel
        Me.AudienceDashLabel = New System.Windows.Forms.Label
        Me.audienceFromComboBox = New System.Windows.Forms.ComboBox
        Me.audienceToComboBox = New System.Windows.Forms.ComboBox
        Me.toggleAudienceModeButton = New System.Windows.Forms.Button
        Me.ratingComboBox = New System.Windows.Forms.ComboBox
        Me.sourceTextBox = New PredictiveTextBox.PredictiveTextBoxControl
        Me.sourceLabel = New System.Windows.Forms.Label
        Me.publisherTextBox = New PredictiveTextBox.PredictiveTextBoxControl
        Me.publisherLabel = New System.Windows.Forms.Label
        Me.ratingLabel = New System.Windows.Forms.Label
        Me.protectedKeyTextBox = New System.Windows.Forms.TextBox
        Me.protectedCheckBox = New System.Windows.Forms.CheckBox
        Me.screenrightsCheckBox = New System.Windows.Forms.CheckBox
        Me.importVideoButtonImage = New System.Windows.Forms.PictureBox
        Me.importButton = New System.Windows.Forms.Button
        CType(Me.coverImagePic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.manualAddGroupBox.SuspendLayout()
        Me.audienceTogglePanel.SuspendLayout()
        CType(Me.importVideoButtonImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cancelButton
        '
        resources.ApplyResources(Me.cancelButton, "cancelButton")
        Me.cancelButton.Name = "cancelButton"
        '
        'okButton
        '
        resources.ApplyResources(Me.okButton, "okButton")
        Me.okButton.Name = "okButton"
        '
        'distributorLabel
        '
        Me.distributorLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.distributorLabel, "distributorLabel")
        Me.distributorLabel.Name = "distributorLabel"
        '
        'itemCodeLabel
        '
        Me.itemCodeLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.itemCodeLabel, "itemCodeLabel")
        Me.itemCodeLabel.Name = "itemCodeLabel"
        '
        'producerLabel
        '
        Me.producerLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.producerLabel, "producerLabel")
        Me.producerLabel.Name = "producerLabel"
        '
        'yearLabel
        '
        Me.yearLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.yearLabel, "yearLabel")
        Me.yearLabel.Name = "yearLabel"
        '
        'durationLabel
        '
        Me.durationLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.durationLabel, "durationLabel")
        Me.durationLabel.Name = "durationLabel"
        '
        'videoTitleLabel
        '
        Me.videoTitleLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.videoTitleLabel, "videoTitleLabel")
        Me.videoTitleLabel.Name = "videoTitleLabel"
        '
        'distributorTextBox
        '
        resources.ApplyResources(Me.distributorTextBox, "distributorTextBox")
        Me.distributorTextBox.Name = "distributorTextBox"
        '
        'txtItemCode
        '
        resources.ApplyResources(Me.txtItemCode, "txtItemCode")
        Me.txtItemCode.Name = "txtItemCode"
        '
        'producerTextBox
        '
        resources.ApplyResources(Me.producerTextBox, "producerTextBox")
        Me.producerTextBox.Name = "producerTextBox"
        '
        'yearTextBox
        '
        resources.ApplyResources(Me.yearTextBox, "yearTextBox")
        Me.yearTextBox.Name = "yearTextBox"
        '
        'durationTextBox
        '
        resources.ApplyResources(Me.durationTextBox, "durationTextBox")
        Me.durationTextBox.Name = "durationTextBox"
        '
        'videoTitleTextBox
        '
        resources.ApplyResources(Me.videoTitleTextBox, "videoTitleTextBox")
        Me.videoTitleTextBox.Name = "videoTitleTextBox"
        '
        'ageGroupLabel
        '
        Me.ageGroupLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.ageGroupLabel, "ageGroupLabel")
        Me.ageGroupLabel.Name = "ageGroupLabel"
        '
        'ageGroupTextBox
        '
        Me.ageGroupTextBox.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.ageGroupTextBox, "ageGroupTextBox")
        Me.ageGroupTextBox.Name = "ageGroupTextBox"
        '
        'descLabel
        '
        Me.descLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.descLabel, "descLabel")
        Me.descLabel.Name = "descLabel"
        '
        'descTextBox
        '
        resources.ApplyResources(Me.descTextBox, "descTextBox")
        Me.descTextBox.Name = "descTextBox"
        '
        'imageBrowseButton
        '
        resources.ApplyResources(Me.imageBrowseButton, "imageBrowseButton")
        Me.imageBrowseButton.Name = "imageBrowseButton"
        '
        'coverImageLabel
        '
        Me.coverImageLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.coverImageLabel, "coverImageLabel")
        Me.coverImageLabel.Name = "coverImageLabel"
        '
        'coverImagePic
        '
        Me.coverImagePic.BackColor = System.Drawing.Color.White
        Me.coverImagePic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.coverImagePic, "coverImagePic")
        Me.coverImagePic.Name = "coverImagePic"
        Me.coverImagePic.TabStop = False
        '
        'removeImageButton
        '
        resources.ApplyResources(Me.removeImageButton, "removeImageButton")
        Me.removeImageButton.Name = "removeImageButton"
        '
        'manualAddGroupBox
        '
        Me.manualAddGroupBox.Controls.Add(Me.exportableCheckBox)
        Me.manualAddGroupBox.Controls.Add(Me.audienceTogglePanel)
        Me.manualAddGroupBox.Controls.Add(Me.toggleAudienceModeButton)
        Me.manualAddGroupBox.Controls.Add(Me.ratingComboBox)
        Me.manualAddGroupBox.Controls.Add(Me.sourceTextBox)
        Me.manualAddGroupBox.Controls.Add(Me.sourceLabel)
        Me.manualAddGroupBox.Controls.Add(Me.publisherTextBox)
        Me.manualAddGroupBox.Controls.Add(Me.publisherLabel)
        Me.manualAddGroupBox.Controls.Add(Me.ratingLabel)
        Me.manualAddGroupBox.Controls.Add(Me.videoTitleLabel)
        Me.manualAddGroupBox.Controls.Add(Me.videoTitleTextBox)
        Me.manualAddGroupBox.Controls.Add(Me.durationLabel)
        Me.manualAddGroupBox.Controls.Add(Me.durationTextBox)
        Me.manualAddGroupBox.Controls.Add(Me.removeImageButton)
        Me.manualAddGroupBox.Controls.Add(Me.coverImagePic)
        Me.manualAddGroupBox.Controls.Add(Me.coverImageLabel)
        Me.manualAddGroupBox.Controls.Add(Me.imageBrowseButton)
        Me.manualAddGroupBox.Controls.Add(Me.descLabel)
        Me.manualAddGroupBox.Controls.Add(Me.descTextBox)
        Me.manualAddGroupBox.Controls.Add(Me.ageGroupTextBox)
        Me.manualAddGroupBox.Controls.Add(Me.distributorTextBox)
        Me.manualAddGroupBox.Controls.Add(Me.txtItemCode)
        Me.manualAddGroupBox.Controls.Add(Me.producerTextBox)
        Me.manualAddGroupBox.Controls.Add(Me.yearTextBox)
        Me.manualAddGroupBox.Controls.Add(Me.ageGroupLabel)
        Me.manualAddGroupBox.Controls.Add(Me.cancelButton)
        Me.manualAddGroupBox.Controls.Add(Me.okButton)
        Me.manualAddGroupBox.Controls.Add(Me.distributorLabel)
        Me.manualAddGroupBox.Controls.Add(Me.itemCodeLabel)
        Me.manualAddGroupBox.Controls.Add(Me.producerLabel)
        Me.manualAddGroupBox.Controls.Add(Me.yearLabel)
        Me.manualAddGroupBox.Controls.Add(Me.protectedKeyTextBox)
        Me.manualAddGroupBox.Controls.Add(Me.protectedCheckBox)
        Me.manualAddGroupBox.Controls.Add(Me.screenrightsCheckBox)
        Me.manualAddGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.manualAddGroupBox, "manualAddGroupBox")
        Me.manualAddGroupBox.Name = "manualAddGroupBox"
        Me.manualAddGroupBox.TabStop = False
        '
        'exportableCheckBox
        '
        resources.ApplyResources(Me.exportableCheckBox, "exportableCheckBox")
        Me.exportableCheckBox.Name = "exportableCheckBox"
        Me.exportableCheckBox.TabStop = False
        '
        'audienceTogglePanel
        '
        Me.audienceTogglePanel.Controls.Add(Me.AudienceDashLabel)
        Me.audienceTogglePanel.Controls.Add(Me.audienceFromComboBox)
        Me.audienceTogglePanel.Controls.Add(Me.audienceToComboBox)
        resources.ApplyResources(Me.audienceTogglePanel, "audienceTogglePanel")
        Me.audienceTogglePanel.Name = "audienceTogglePanel"
        '
        'AudienceDashLabel
        '
        resources.ApplyResources(Me.AudienceDashLabel, "AudienceDashLabel")
        Me.AudienceDashLabel.Name = "AudienceDashLabel"
        '
        'audienceFromComboBox
        '
        Me.audienceFromComboBox.DisplayMember = "Title"
        Me.audienceFromComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.audienceFromComboBox, "audienceFromComboBox")
        Me.audienceFromComboBox.Name = "audienceFromComboBox"
        Me.audienceFromComboBox.ValueMember = "AudienceIndex"
        '
        'audienceToComboBox
        '
        Me.audienceToComboBox.DisplayMember = "Title"
        Me.audienceToComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.audienceToComboBox, "audienceToComboBox")
        Me.audienceToComboBox.Name = "audienceToComboBox"
        Me.audienceToComboBox.ValueMember = "AudienceIndex"
        '
        'toggleAudienceModeButton
        '
        resources.ApplyResources(Me.toggleAudienceModeButton, "toggleAudienceModeButton")
        Me.toggleAudienceModeButton.Name = "toggleAudienceModeButton"
        Me.toggleAudienceModeButton.TabStop = False
        '
        'ratingComboBox
        '
        Me.ratingComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.ratingComboBox, "ratingComboBox")
        Me.ratingComboBox.Name = "ratingComboBox"
        '
        'sourceTextBox
        '
        resources.ApplyResources(Me.sourceTextBox, "sourceTextBox")
        Me.sourceTextBox.Name = "sourceTextBox"
        '
        'sourceLabel
        '
        Me.sourceLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.sourceLabel, "sourceLabel")
        Me.sourceLabel.Name = "sourceLabel"
        '
        'publisherTextBox
        '
        resources.ApplyResources(Me.publisherTextBox, "publisherTextBox")
        Me.publisherTextBox.Name = "publisherTextBox"
        '
        'publisherLabel
        '
        Me.publisherLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.publisherLabel, "publisherLabel")
        Me.publisherLabel.Name = "publisherLabel"
        '
        'ratingLabel
        '
        Me.ratingLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.ratingLabel, "ratingLabel")
        Me.ratingLabel.Name = "ratingLabel"
        '
        'protectedKeyTextBox
        '
        resources.ApplyResources(Me.protectedKeyTextBox, "protectedKeyTextBox")
        Me.protectedKeyTextBox.Name = "protectedKeyTextBox"
        Me.protectedKeyTextBox.TabStop = False
        '
        'protectedCheckBox
        '
        resources.ApplyResources(Me.protectedCheckBox, "protectedCheckBox")
        Me.protectedCheckBox.Name = "protectedCheckBox"
        Me.protectedCheckBox.TabStop = False
        '
        'screenrightsCheckBox
        '
        resources.ApplyResources(Me.screenrightsCheckBox, "screenrightsCheckBox")
        Me.screenrightsCheckBox.Name = "screenrightsCheckBox"
        Me.screenrightsCheckBox.TabStop = False
        '
        'importVideoButtonImage
        '
        Me.importVideoButtonImage.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.importVideoButtonImage, "importVideoButtonImage")
        Me.importVideoButtonImage.Name = "importVideoButtonImage"
        Me.importVideoButtonImage.TabStop = False
        '
        'importButton
        '
        resources.ApplyResources(Me.importButton, "importButton")
        Me.importButton.Name = "importButton"
        Me.importButton.Tag = ""
        '
        'EditVideoForm
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.manualAddGroupBox)
        Me.Controls.Add(Me.importButton)
        Me.Controls.Add(Me.importVideoButtonImage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "EditVideoForm"
        CType(Me.coverImagePic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.manualAddGroupBox.ResumeLayout(False)
        Me.manualAddGroupBox.PerformLayout()
        Me.audienceTogglePanel.ResumeLayout(False)
        CType(Me.importVideoButtonImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class

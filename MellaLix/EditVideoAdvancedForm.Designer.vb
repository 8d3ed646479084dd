Partial Class EditVideoAdvancedForm
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If (disposing) Then
            If (Not components Is Nothing) Then
                components.Dispose()
            End If
        End If
        Me.ReleaseResource()
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditVideoAdvancedForm))
        Me.lblDistributor = New System.Windows.Forms.Label
        Me.lblIdentifier = New System.Windows.Forms.Label
        Me.lblProducer = New System.Windows.Forms.Label
        Me.lblProdYear = New System.Windows.Forms.Label
        Me.lblDuration = New System.Windows.Forms.Label
        Me.lblRecordTitle = New System.Windows.Forms.Label
        Me.txtDistributor = New System.Windows.Forms.TextBox
        Me.txtItemCode = New System.Windows.Forms.TextBox
        Me.txtProducer = New System.Windows.Forms.TextBox
        Me.txtProdYear = New System.Windows.Forms.TextBox
        Me.txtDuration = New System.Windows.Forms.TextBox
        Me.txtRecordTitle = New System.Windows.Forms.TextBox
        Me.lblAudience = New System.Windows.Forms.Label
        Me.txtAudience = New System.Windows.Forms.TextBox
        Me.lblDescription = New System.Windows.Forms.Label
        Me.btnBrowseCoverImage = New System.Windows.Forms.Button
        Me.lblCoverImage = New System.Windows.Forms.Label
        Me.picCoverImage = New System.Windows.Forms.PictureBox
        Me.btnRemoveCoverImage = New System.Windows.Forms.Button
        Me.grpRecordDetails = New System.Windows.Forms.GroupBox
        Me.txtPublisher = New System.Windows.Forms.TextBox
        Me.lblPublisher = New System.Windows.Forms.Label
        Me.mncDateBroadcast = New System.Windows.Forms.MonthCalendar
        Me.lblWarningMsg = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.lvCntTags = New System.Windows.Forms.ListView
        Me.ctmCntTags = New System.Windows.Forms.ContextMenu
        Me.ctmiCntTagsRemove = New System.Windows.Forms.MenuItem
        Me.txtSeries = New System.Windows.Forms.TextBox
        Me.btnAddTag = New System.Windows.Forms.Button
        Me.txtTags = New System.Windows.Forms.TextBox
        Me.lblTag = New System.Windows.Forms.Label
        Me.lblSeries = New System.Windows.Forms.Label
        Me.chkExportable = New System.Windows.Forms.CheckBox
        Me.pnlAudience = New System.Windows.Forms.Panel
        Me.lblAudienceDash = New System.Windows.Forms.Label
        Me.cmbAudienceFrom = New System.Windows.Forms.ComboBox
        Me.cmbAudienceTo = New System.Windows.Forms.ComboBox
        Me.btnSwitchAudienceMode = New System.Windows.Forms.Button
        Me.cmbRating = New System.Windows.Forms.ComboBox
        Me.txtSource = New System.Windows.Forms.TextBox
        Me.lblSource = New System.Windows.Forms.Label
        Me.txtDateBroadcast = New System.Windows.Forms.TextBox
        Me.lblDateBroadcast = New System.Windows.Forms.Label
        Me.lblRating = New System.Windows.Forms.Label
        Me.txtProtectedKey = New System.Windows.Forms.TextBox
        Me.chkProtectedKey = New System.Windows.Forms.CheckBox
        Me.chkScreenrights = New System.Windows.Forms.CheckBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        CType(Me.picCoverImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpRecordDetails.SuspendLayout()
        Me.pnlAudience.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDistributor
        '
        Me.lblDistributor.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblDistributor, "lblDistributor")
        Me.lblDistributor.Name = "lblDistributor"
        '
        'lblIdentifier
        '
        Me.lblIdentifier.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblIdentifier, "lblIdentifier")
        Me.lblIdentifier.Name = "lblIdentifier"
        '
        'lblProducer
        '
        Me.lblProducer.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblProducer, "lblProducer")
        Me.lblProducer.Name = "lblProducer"
        '
        'lblProdYear
        '
        Me.lblProdYear.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblProdYear, "lblProdYear")
        Me.lblProdYear.Name = "lblProdYear"
        '
        'lblDuration
        '
        Me.lblDuration.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblDuration, "lblDuration")
        Me.lblDuration.Name = "lblDuration"
        '
        'lblRecordTitle
        '
        Me.lblRecordTitle.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblRecordTitle, "lblRecordTitle")
        Me.lblRecordTitle.Name = "lblRecordTitle"
        '
        'txtDistributor
        '
        Me.txtDistributor.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtDistributor.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        resources.ApplyResources(Me.txtDistributor, "txtDistributor")
        Me.txtDistributor.Name = "txtDistributor"
        '
        'txtItemCode
        '
        resources.ApplyResources(Me.txtItemCode, "txtItemCode")
        Me.txtItemCode.Name = "txtItemCode"
        '
        'txtProducer
        '
        Me.txtProducer.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtProducer.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        resources.ApplyResources(Me.txtProducer, "txtProducer")
        Me.txtProducer.Name = "txtProducer"
        '
        'txtProdYear
        '
        resources.ApplyResources(Me.txtProdYear, "txtProdYear")
        Me.txtProdYear.Name = "txtProdYear"
        '
        'txtDuration
        '
        resources.ApplyResources(Me.txtDuration, "txtDuration")
        Me.txtDuration.Name = "txtDuration"
        Me.txtDuration.ReadOnly = True
        '
        'txtRecordTitle
        '
        resources.ApplyResources(Me.txtRecordTitle, "txtRecordTitle")
        Me.txtRecordTitle.Name = "txtRecordTitle"
        '
        'lblAudience
        '
        Me.lblAudience.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblAudience, "lblAudience")
        Me.lblAudience.Name = "lblAudience"
        '
        'txtAudience
        '
        Me.txtAudience.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtAudience, "txtAudience")
        Me.txtAudience.Name = "txtAudience"
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblDescription, "lblDescription")
        Me.lblDescription.Name = "lblDescription"
        '
        'btnBrowseCoverImage
        '
        resources.ApplyResources(Me.btnBrowseCoverImage, "btnBrowseCoverImage")
        Me.btnBrowseCoverImage.Name = "btnBrowseCoverImage"
        '
        'lblCoverImage
        '
        Me.lblCoverImage.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblCoverImage, "lblCoverImage")
        Me.lblCoverImage.Name = "lblCoverImage"
        '
        'picCoverImage
        '
        Me.picCoverImage.BackColor = System.Drawing.Color.White
        Me.picCoverImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.picCoverImage, "picCoverImage")
        Me.picCoverImage.Name = "picCoverImage"
        Me.picCoverImage.TabStop = False
        '
        'btnRemoveCoverImage
        '
        resources.ApplyResources(Me.btnRemoveCoverImage, "btnRemoveCoverImage")
        Me.btnRemoveCoverImage.Name = "btnRemoveCoverImage"
        '
        'grpRecordDetails
        '
        Me.grpRecordDetails.Controls.Add(Me.txtPublisher)
        Me.grpRecordDetails.Controls.Add(Me.lblPublisher)
        Me.grpRecordDetails.Controls.Add(Me.mncDateBroadcast)
        Me.grpRecordDetails.Controls.Add(Me.lblWarningMsg)
        Me.grpRecordDetails.Controls.Add(Me.txtDescription)
        Me.grpRecordDetails.Controls.Add(Me.lvCntTags)
        Me.grpRecordDetails.Controls.Add(Me.txtSeries)
        Me.grpRecordDetails.Controls.Add(Me.btnAddTag)
        Me.grpRecordDetails.Controls.Add(Me.txtTags)
        Me.grpRecordDetails.Controls.Add(Me.lblTag)
        Me.grpRecordDetails.Controls.Add(Me.lblSeries)
        Me.grpRecordDetails.Controls.Add(Me.chkExportable)
        Me.grpRecordDetails.Controls.Add(Me.pnlAudience)
        Me.grpRecordDetails.Controls.Add(Me.btnSwitchAudienceMode)
        Me.grpRecordDetails.Controls.Add(Me.cmbRating)
        Me.grpRecordDetails.Controls.Add(Me.txtSource)
        Me.grpRecordDetails.Controls.Add(Me.lblSource)
        Me.grpRecordDetails.Controls.Add(Me.txtDateBroadcast)
        Me.grpRecordDetails.Controls.Add(Me.lblDateBroadcast)
        Me.grpRecordDetails.Controls.Add(Me.lblRating)
        Me.grpRecordDetails.Controls.Add(Me.lblRecordTitle)
        Me.grpRecordDetails.Controls.Add(Me.txtRecordTitle)
        Me.grpRecordDetails.Controls.Add(Me.lblDuration)
        Me.grpRecordDetails.Controls.Add(Me.txtDuration)
        Me.grpRecordDetails.Controls.Add(Me.btnRemoveCoverImage)
        Me.grpRecordDetails.Controls.Add(Me.picCoverImage)
        Me.grpRecordDetails.Controls.Add(Me.lblCoverImage)
        Me.grpRecordDetails.Controls.Add(Me.btnBrowseCoverImage)
        Me.grpRecordDetails.Controls.Add(Me.lblDescription)
        Me.grpRecordDetails.Controls.Add(Me.txtAudience)
        Me.grpRecordDetails.Controls.Add(Me.txtDistributor)
        Me.grpRecordDetails.Controls.Add(Me.txtItemCode)
        Me.grpRecordDetails.Controls.Add(Me.txtProducer)
        Me.grpRecordDetails.Controls.Add(Me.txtProdYear)
        Me.grpRecordDetails.Controls.Add(Me.lblAudience)
        Me.grpRecordDetails.Controls.Add(Me.lblDistributor)
        Me.grpRecordDetails.Controls.Add(Me.lblIdentifier)
        Me.grpRecordDetails.Controls.Add(Me.lblProducer)
        Me.grpRecordDetails.Controls.Add(Me.lblProdYear)
        Me.grpRecordDetails.Controls.Add(Me.txtProtectedKey)
        Me.grpRecordDetails.Controls.Add(Me.chkProtectedKey)
        Me.grpRecordDetails.Controls.Add(Me.chkScreenrights)
        Me.grpRecordDetails.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.grpRecordDetails, "grpRecordDetails")
        Me.grpRecordDetails.Name = "grpRecordDetails"
        Me.grpRecordDetails.TabStop = False
        '
        'txtPublisher
        '
        Me.txtPublisher.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtPublisher.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        resources.ApplyResources(Me.txtPublisher, "txtPublisher")
        Me.txtPublisher.Name = "txtPublisher"
        '
        'lblPublisher
        '
        resources.ApplyResources(Me.lblPublisher, "lblPublisher")
        Me.lblPublisher.Name = "lblPublisher"
        '
        'mncDateBroadcast
        '
        resources.ApplyResources(Me.mncDateBroadcast, "mncDateBroadcast")
        Me.mncDateBroadcast.MaxSelectionCount = 1
        Me.mncDateBroadcast.Name = "mncDateBroadcast"
        '
        'lblWarningMsg
        '
        resources.ApplyResources(Me.lblWarningMsg, "lblWarningMsg")
        Me.lblWarningMsg.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblWarningMsg.Name = "lblWarningMsg"
        '
        'txtDescription
        '
        Me.txtDescription.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.txtDescription, "txtDescription")
        Me.txtDescription.Name = "txtDescription"
        '
        'lvCntTags
        '
        Me.lvCntTags.BackColor = System.Drawing.Color.White
        Me.lvCntTags.ContextMenu = Me.ctmCntTags
        resources.ApplyResources(Me.lvCntTags, "lvCntTags")
        Me.lvCntTags.Name = "lvCntTags"
        Me.lvCntTags.UseCompatibleStateImageBehavior = False
        Me.lvCntTags.View = System.Windows.Forms.View.List
        '
        'ctmCntTags
        '
        Me.ctmCntTags.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ctmiCntTagsRemove})
        '
        'ctmiCntTagsRemove
        '
        Me.ctmiCntTagsRemove.Index = 0
        resources.ApplyResources(Me.ctmiCntTagsRemove, "ctmiCntTagsRemove")
        '
        'txtSeries
        '
        Me.txtSeries.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtSeries.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        resources.ApplyResources(Me.txtSeries, "txtSeries")
        Me.txtSeries.Name = "txtSeries"
        '
        'btnAddTag
        '
        resources.ApplyResources(Me.btnAddTag, "btnAddTag")
        Me.btnAddTag.Name = "btnAddTag"
        '
        'txtTags
        '
        Me.txtTags.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtTags.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        resources.ApplyResources(Me.txtTags, "txtTags")
        Me.txtTags.Name = "txtTags"
        '
        'lblTag
        '
        Me.lblTag.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblTag, "lblTag")
        Me.lblTag.Name = "lblTag"
        '
        'lblSeries
        '
        Me.lblSeries.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblSeries, "lblSeries")
        Me.lblSeries.Name = "lblSeries"
        '
        'chkExportable
        '
        resources.ApplyResources(Me.chkExportable, "chkExportable")
        Me.chkExportable.Name = "chkExportable"
        '
        'pnlAudience
        '
        Me.pnlAudience.Controls.Add(Me.lblAudienceDash)
        Me.pnlAudience.Controls.Add(Me.cmbAudienceFrom)
        Me.pnlAudience.Controls.Add(Me.cmbAudienceTo)
        resources.ApplyResources(Me.pnlAudience, "pnlAudience")
        Me.pnlAudience.Name = "pnlAudience"
        '
        'lblAudienceDash
        '
        resources.ApplyResources(Me.lblAudienceDash, "lblAudienceDash")
        Me.lblAudienceDash.Name = "lblAudienceDash"
        '
        'cmbAudienceFrom
        '
        Me.cmbAudienceFrom.DisplayMember = "Title"
        Me.cmbAudienceFrom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbAudienceFrom, "cmbAudienceFrom")
        Me.cmbAudienceFrom.Name = "cmbAudienceFrom"
        Me.cmbAudienceFrom.ValueMember = "AudienceIndex"
        '
        'cmbAudienceTo
        '
        resources.ApplyResources(Me.cmbAudienceTo, "cmbAudienceTo")
        Me.cmbAudienceTo.DisplayMember = "Title"
        Me.cmbAudienceTo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAudienceTo.Name = "cmbAudienceTo"
        Me.cmbAudienceTo.ValueMember = "AudienceIndex"
        '
        'btnSwitchAudienceMode
        '
        resources.ApplyResources(Me.btnSwitchAudienceMode, "btnSwitchAudienceMode")
        Me.btnSwitchAudienceMode.Name = "btnSwitchAudienceMode"
        '
        'cmbRating
        '
        Me.cmbRating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbRating, "cmbRating")
        Me.cmbRating.Name = "cmbRating"
        '
        'txtSource
        '
        Me.txtSource.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtSource.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        resources.ApplyResources(Me.txtSource, "txtSource")
        Me.txtSource.Name = "txtSource"
        '
        'lblSource
        '
        Me.lblSource.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblSource, "lblSource")
        Me.lblSource.Name = "lblSource"
        '
        'txtDateBroadcast
        '
        Me.txtDateBroadcast.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtDateBroadcast.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        resources.ApplyResources(Me.txtDateBroadcast, "txtDateBroadcast")
        Me.txtDateBroadcast.Name = "txtDateBroadcast"
        '
        'lblDateBroadcast
        '
        Me.lblDateBroadcast.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblDateBroadcast, "lblDateBroadcast")
        Me.lblDateBroadcast.Name = "lblDateBroadcast"
        '
        'lblRating
        '
        Me.lblRating.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblRating, "lblRating")
        Me.lblRating.Name = "lblRating"
        '
        'txtProtectedKey
        '
        resources.ApplyResources(Me.txtProtectedKey, "txtProtectedKey")
        Me.txtProtectedKey.Name = "txtProtectedKey"
        '
        'chkProtectedKey
        '
        resources.ApplyResources(Me.chkProtectedKey, "chkProtectedKey")
        Me.chkProtectedKey.Name = "chkProtectedKey"
        '
        'chkScreenrights
        '
        resources.ApplyResources(Me.chkScreenrights, "chkScreenrights")
        Me.chkScreenrights.Name = "chkScreenrights"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        '
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.Name = "btnSave"
        '
        'EditVideoAdvancedForm
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.grpRecordDetails)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "EditVideoAdvancedForm"
        CType(Me.picCoverImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpRecordDetails.ResumeLayout(False)
        Me.grpRecordDetails.PerformLayout()
        Me.pnlAudience.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents txtSeries As System.Windows.Forms.TextBox
    Private WithEvents txtTags As System.Windows.Forms.TextBox
    Private WithEvents btnAddTag As System.Windows.Forms.Button
    Private WithEvents lvCntTags As System.Windows.Forms.ListView
    Private WithEvents ctmCntTags As System.Windows.Forms.ContextMenu
    Private WithEvents ctmiCntTagsRemove As System.Windows.Forms.MenuItem
    Private WithEvents btnSave As System.Windows.Forms.Button
    Private WithEvents lblDescription As System.Windows.Forms.Label
    Private WithEvents txtSource As System.Windows.Forms.TextBox
    Private WithEvents lblSource As System.Windows.Forms.Label
    Private WithEvents lblDuration As System.Windows.Forms.Label
    Private WithEvents txtDuration As System.Windows.Forms.TextBox
    Private WithEvents lblRecordTitle As System.Windows.Forms.Label
    Private WithEvents txtRecordTitle As System.Windows.Forms.TextBox
    Private WithEvents lblSeries As System.Windows.Forms.Label
    Private WithEvents txtProdYear As System.Windows.Forms.TextBox
    Private WithEvents lblProdYear As System.Windows.Forms.Label
    Private WithEvents lblAudience As System.Windows.Forms.Label
    Private WithEvents pnlAudience As System.Windows.Forms.Panel
    Private WithEvents cmbAudienceFrom As System.Windows.Forms.ComboBox
    Private WithEvents cmbAudienceTo As System.Windows.Forms.ComboBox
    Private WithEvents lblAudienceDash As System.Windows.Forms.Label
    Private WithEvents txtAudience As System.Windows.Forms.TextBox
    Private WithEvents lblRating As System.Windows.Forms.Label
    Private WithEvents cmbRating As System.Windows.Forms.ComboBox
    Private WithEvents lblIdentifier As System.Windows.Forms.Label
    Private WithEvents txtItemCode As System.Windows.Forms.TextBox
    Private WithEvents lblProducer As System.Windows.Forms.Label
    Private WithEvents txtProducer As System.Windows.Forms.TextBox
    Private WithEvents lblDateBroadcast As System.Windows.Forms.Label
    Private WithEvents txtDateBroadcast As System.Windows.Forms.TextBox
    Private WithEvents chkExportable As System.Windows.Forms.CheckBox
    Private WithEvents txtProtectedKey As System.Windows.Forms.TextBox
    Private WithEvents chkProtectedKey As System.Windows.Forms.CheckBox
    Private WithEvents chkScreenrights As System.Windows.Forms.CheckBox
    Private WithEvents lblCoverImage As System.Windows.Forms.Label
    Private WithEvents picCoverImage As System.Windows.Forms.PictureBox
    Private WithEvents btnBrowseCoverImage As System.Windows.Forms.Button
    Private WithEvents btnRemoveCoverImage As System.Windows.Forms.Button
    Private WithEvents lblDistributor As System.Windows.Forms.Label
    Private WithEvents txtDistributor As System.Windows.Forms.TextBox
    Private WithEvents grpRecordDetails As System.Windows.Forms.GroupBox
    Private WithEvents btnSwitchAudienceMode As System.Windows.Forms.Button
    Private WithEvents lblTag As System.Windows.Forms.Label
    Friend WithEvents lblWarningMsg As System.Windows.Forms.Label
    Friend WithEvents mncDateBroadcast As System.Windows.Forms.MonthCalendar
    Friend WithEvents lblPublisher As System.Windows.Forms.Label
    Private WithEvents txtPublisher As System.Windows.Forms.TextBox
    Private WithEvents txtDescription As System.Windows.Forms.TextBox

End Class

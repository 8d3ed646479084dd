Partial Class UploadVideoDetails
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UploadVideoDetails))
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblVideoTitle = New System.Windows.Forms.Label
        Me.lblBroadcastDate = New System.Windows.Forms.Label
        Me.txtVideoTitle = New System.Windows.Forms.TextBox
        Me.lblCategory = New System.Windows.Forms.Label
        Me.lstCategory = New System.Windows.Forms.CheckedListBox
        Me.lblBroadcastChannel = New System.Windows.Forms.Label
        Me.cmbChannel = New System.Windows.Forms.ComboBox
        Me.lblDescription = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.lblRating = New System.Windows.Forms.Label
        Me.lblSeries = New System.Windows.Forms.Label
        Me.cmbRating = New System.Windows.Forms.ComboBox
        Me.txtSeries = New System.Windows.Forms.TextBox
        Me.txtBroadcastDate = New System.Windows.Forms.TextBox
        Me.mncBroadcastDate = New System.Windows.Forms.MonthCalendar
        Me.chkTvBroadcast = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(320, 483)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(104, 24)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(432, 483)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(104, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        '
        'lblVideoTitle
        '
        Me.lblVideoTitle.Location = New System.Drawing.Point(12, 15)
        Me.lblVideoTitle.Name = "lblVideoTitle"
        Me.lblVideoTitle.Size = New System.Drawing.Size(102, 20)
        Me.lblVideoTitle.TabIndex = 2
        Me.lblVideoTitle.Text = "Video Title:"
        Me.lblVideoTitle.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBroadcastDate
        '
        Me.lblBroadcastDate.Location = New System.Drawing.Point(10, 188)
        Me.lblBroadcastDate.Name = "lblBroadcastDate"
        Me.lblBroadcastDate.Size = New System.Drawing.Size(104, 20)
        Me.lblBroadcastDate.TabIndex = 4
        Me.lblBroadcastDate.Text = "Broadcast Date:"
        Me.lblBroadcastDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtVideoTitle
        '
        Me.txtVideoTitle.BackColor = System.Drawing.Color.White
        Me.txtVideoTitle.Location = New System.Drawing.Point(120, 16)
        Me.txtVideoTitle.MaxLength = 250
        Me.txtVideoTitle.Name = "txtVideoTitle"
        Me.txtVideoTitle.Size = New System.Drawing.Size(416, 20)
        Me.txtVideoTitle.TabIndex = 0
        '
        'lblCategory
        '
        Me.lblCategory.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCategory.Location = New System.Drawing.Point(8, 243)
        Me.lblCategory.Name = "lblCategory"
        Me.lblCategory.Size = New System.Drawing.Size(104, 16)
        Me.lblCategory.TabIndex = 17
        Me.lblCategory.Text = "Category:"
        Me.lblCategory.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lstCategory
        '
        Me.lstCategory.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lstCategory.BackColor = System.Drawing.Color.White
        Me.lstCategory.CheckOnClick = True
        Me.lstCategory.Location = New System.Drawing.Point(120, 243)
        Me.lstCategory.Name = "lstCategory"
        Me.lstCategory.Size = New System.Drawing.Size(416, 229)
        Me.lstCategory.TabIndex = 18
        '
        'lblBroadcastChannel
        '
        Me.lblBroadcastChannel.Location = New System.Drawing.Point(10, 214)
        Me.lblBroadcastChannel.Name = "lblBroadcastChannel"
        Me.lblBroadcastChannel.Size = New System.Drawing.Size(104, 21)
        Me.lblBroadcastChannel.TabIndex = 20
        Me.lblBroadcastChannel.Text = "Broadcast Channel:"
        Me.lblBroadcastChannel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbChannel
        '
        Me.cmbChannel.BackColor = System.Drawing.Color.White
        Me.cmbChannel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbChannel.ItemHeight = 13
        Me.cmbChannel.Location = New System.Drawing.Point(120, 214)
        Me.cmbChannel.Name = "cmbChannel"
        Me.cmbChannel.Size = New System.Drawing.Size(235, 21)
        Me.cmbChannel.TabIndex = 20
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(12, 46)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(102, 20)
        Me.lblDescription.TabIndex = 22
        Me.lblDescription.Text = "Description:"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.BackColor = System.Drawing.Color.White
        Me.txtDescription.Location = New System.Drawing.Point(120, 42)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDescription.Size = New System.Drawing.Size(416, 66)
        Me.txtDescription.TabIndex = 23
        '
        'lblRating
        '
        Me.lblRating.Location = New System.Drawing.Point(12, 113)
        Me.lblRating.Name = "lblRating"
        Me.lblRating.Size = New System.Drawing.Size(102, 20)
        Me.lblRating.TabIndex = 24
        Me.lblRating.Text = "Rating:"
        Me.lblRating.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSeries
        '
        Me.lblSeries.Location = New System.Drawing.Point(12, 141)
        Me.lblSeries.Name = "lblSeries"
        Me.lblSeries.Size = New System.Drawing.Size(102, 20)
        Me.lblSeries.TabIndex = 25
        Me.lblSeries.Text = "Series:"
        Me.lblSeries.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbRating
        '
        Me.cmbRating.BackColor = System.Drawing.Color.White
        Me.cmbRating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRating.Location = New System.Drawing.Point(120, 114)
        Me.cmbRating.Name = "cmbRating"
        Me.cmbRating.Size = New System.Drawing.Size(235, 21)
        Me.cmbRating.TabIndex = 26
        '
        'txtSeries
        '
        Me.txtSeries.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtSeries.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtSeries.BackColor = System.Drawing.Color.White
        Me.txtSeries.Location = New System.Drawing.Point(120, 141)
        Me.txtSeries.Name = "txtSeries"
        Me.txtSeries.Size = New System.Drawing.Size(235, 20)
        Me.txtSeries.TabIndex = 27
        '
        'txtBroadcastDate
        '
        Me.txtBroadcastDate.BackColor = System.Drawing.Color.White
        Me.txtBroadcastDate.Location = New System.Drawing.Point(120, 188)
        Me.txtBroadcastDate.Name = "txtBroadcastDate"
        Me.txtBroadcastDate.Size = New System.Drawing.Size(235, 20)
        Me.txtBroadcastDate.TabIndex = 28
        '
        'mncBroadcastDate
        '
        Me.mncBroadcastDate.Location = New System.Drawing.Point(18, 310)
        Me.mncBroadcastDate.MaxSelectionCount = 1
        Me.mncBroadcastDate.Name = "mncBroadcastDate"
        Me.mncBroadcastDate.TabIndex = 29
        Me.mncBroadcastDate.Visible = False
        '
        'chkTvBroadcast
        '
        Me.chkTvBroadcast.AutoSize = True
        Me.chkTvBroadcast.Checked = True
        Me.chkTvBroadcast.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTvBroadcast.Location = New System.Drawing.Point(98, 167)
        Me.chkTvBroadcast.Name = "chkTvBroadcast"
        Me.chkTvBroadcast.Size = New System.Drawing.Size(125, 17)
        Me.chkTvBroadcast.TabIndex = 30
        Me.chkTvBroadcast.Text = "Television Broadcast"
        Me.chkTvBroadcast.UseVisualStyleBackColor = True
        '
        'UploadVideoDetails
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(554, 515)
        Me.Controls.Add(Me.chkTvBroadcast)
        Me.Controls.Add(Me.mncBroadcastDate)
        Me.Controls.Add(Me.txtBroadcastDate)
        Me.Controls.Add(Me.txtSeries)
        Me.Controls.Add(Me.cmbRating)
        Me.Controls.Add(Me.lblSeries)
        Me.Controls.Add(Me.lblRating)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.cmbChannel)
        Me.Controls.Add(Me.lblBroadcastChannel)
        Me.Controls.Add(Me.lstCategory)
        Me.Controls.Add(Me.lblCategory)
        Me.Controls.Add(Me.txtVideoTitle)
        Me.Controls.Add(Me.lblBroadcastDate)
        Me.Controls.Add(Me.lblVideoTitle)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "UploadVideoDetails"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " ElvaRia Exchange - Video Details"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblVideoTitle As System.Windows.Forms.Label
    Friend WithEvents lblBroadcastDate As System.Windows.Forms.Label
    Friend WithEvents txtVideoTitle As System.Windows.Forms.TextBox
    Friend WithEvents lblCategory As System.Windows.Forms.Label
    Friend WithEvents lstCategory As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblBroadcastChannel As System.Windows.Forms.Label
    Friend WithEvents cmbChannel As System.Windows.Forms.ComboBox

    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Private WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents lblRating As System.Windows.Forms.Label
    Friend WithEvents lblSeries As System.Windows.Forms.Label
    Private WithEvents cmbRating As System.Windows.Forms.ComboBox
    Private WithEvents txtSeries As System.Windows.Forms.TextBox
    Friend WithEvents txtBroadcastDate As System.Windows.Forms.TextBox
    Friend WithEvents chkTvBroadcast As System.Windows.Forms.CheckBox
    Friend WithEvents mncBroadcastDate As System.Windows.Forms.MonthCalendar
End Class

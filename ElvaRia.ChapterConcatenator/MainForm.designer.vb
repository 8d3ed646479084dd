Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.lblVideoNumberToMergeName = New System.Windows.Forms.Label()
        Me.lblVideoNumberMergedName = New System.Windows.Forms.Label()
        Me.lblVideoNumberToMergeValue = New System.Windows.Forms.Label()
        Me.prgProgress = New System.Windows.Forms.ProgressBar()
        Me.lblVideoTitleValue = New System.Windows.Forms.Label()
        Me.lblMessageValue = New System.Windows.Forms.Label()
        Me.tlpVideoTitle = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblVideoNumberMergedValue = New System.Windows.Forms.Label()
        Me.lblVideoTitleName = New System.Windows.Forms.Label()
        Me.lblMessageName = New System.Windows.Forms.Label()
        Me.RdButtonSelectAll = New System.Windows.Forms.RadioButton()
        Me.RdButtonSelectNone = New System.Windows.Forms.RadioButton()
        Me.dgvVideos = New System.Windows.Forms.DataGridView()
        Me.checkboxColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.videoTitleColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.iconColumn = New System.Windows.Forms.DataGridViewImageColumn()
        Me.btnStopMerge = New OBLETRA.CV247Button()
        Me.btnStartMerge = New OBLETRA.CV247Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.picBoxSeperator2 = New System.Windows.Forms.PictureBox()
        Me.picBoxSeperator1 = New System.Windows.Forms.PictureBox()
        Me.picBoxLogo = New System.Windows.Forms.PictureBox()
        Me.tlpMergeError = New System.Windows.Forms.ToolTip(Me.components)
        Me.lnklblHelp = New System.Windows.Forms.LinkLabel()
        CType(Me.dgvVideos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBoxSeperator2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBoxSeperator1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBoxLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblVideoNumberToMergeName
        '
        Me.lblVideoNumberToMergeName.AutoSize = True
        Me.lblVideoNumberToMergeName.Location = New System.Drawing.Point(15, 82)
        Me.lblVideoNumberToMergeName.Name = "lblVideoNumberToMergeName"
        Me.lblVideoNumberToMergeName.Size = New System.Drawing.Size(284, 19)
        Me.lblVideoNumberToMergeName.TabIndex = 4
        Me.lblVideoNumberToMergeName.Text = "Number of auto-segmented videos detected:"
        '
        'lblVideoNumberMergedName
        '
        Me.lblVideoNumberMergedName.AutoSize = True
        Me.lblVideoNumberMergedName.Location = New System.Drawing.Point(15, 106)
        Me.lblVideoNumberMergedName.Name = "lblVideoNumberMergedName"
        Me.lblVideoNumberMergedName.Size = New System.Drawing.Size(207, 19)
        Me.lblVideoNumberMergedName.TabIndex = 5
        Me.lblVideoNumberMergedName.Text = "Number of videos concatenated:"
        '
        'lblVideoNumberToMergeValue
        '
        Me.lblVideoNumberToMergeValue.AutoSize = True
        Me.lblVideoNumberToMergeValue.Location = New System.Drawing.Point(365, 82)
        Me.lblVideoNumberToMergeValue.Name = "lblVideoNumberToMergeValue"
        Me.lblVideoNumberToMergeValue.Size = New System.Drawing.Size(17, 19)
        Me.lblVideoNumberToMergeValue.TabIndex = 10
        Me.lblVideoNumberToMergeValue.Text = "0"
        '
        'prgProgress
        '
        Me.prgProgress.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prgProgress.ForeColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.prgProgress.Location = New System.Drawing.Point(15, 561)
        Me.prgProgress.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.prgProgress.Name = "prgProgress"
        Me.prgProgress.Size = New System.Drawing.Size(741, 26)
        Me.prgProgress.TabIndex = 11
        '
        'lblVideoTitleValue
        '
        Me.lblVideoTitleValue.Location = New System.Drawing.Point(132, 493)
        Me.lblVideoTitleValue.Name = "lblVideoTitleValue"
        Me.lblVideoTitleValue.Size = New System.Drawing.Size(623, 19)
        Me.lblVideoTitleValue.TabIndex = 13
        '
        'lblMessageValue
        '
        Me.lblMessageValue.Location = New System.Drawing.Point(132, 527)
        Me.lblMessageValue.Name = "lblMessageValue"
        Me.lblMessageValue.Size = New System.Drawing.Size(623, 19)
        Me.lblMessageValue.TabIndex = 12
        Me.lblMessageValue.Text = "Idle"
        '
        'lblVideoNumberMergedValue
        '
        Me.lblVideoNumberMergedValue.AutoSize = True
        Me.lblVideoNumberMergedValue.Location = New System.Drawing.Point(365, 106)
        Me.lblVideoNumberMergedValue.Name = "lblVideoNumberMergedValue"
        Me.lblVideoNumberMergedValue.Size = New System.Drawing.Size(17, 19)
        Me.lblVideoNumberMergedValue.TabIndex = 17
        Me.lblVideoNumberMergedValue.Text = "0"
        '
        'lblVideoTitleName
        '
        Me.lblVideoTitleName.AutoSize = True
        Me.lblVideoTitleName.Location = New System.Drawing.Point(15, 493)
        Me.lblVideoTitleName.MaximumSize = New System.Drawing.Size(477, 26)
        Me.lblVideoTitleName.Name = "lblVideoTitleName"
        Me.lblVideoTitleName.Size = New System.Drawing.Size(76, 19)
        Me.lblVideoTitleName.TabIndex = 20
        Me.lblVideoTitleName.Text = "Video Title:"
        '
        'lblMessageName
        '
        Me.lblMessageName.AutoSize = True
        Me.lblMessageName.Location = New System.Drawing.Point(15, 527)
        Me.lblMessageName.Name = "lblMessageName"
        Me.lblMessageName.Size = New System.Drawing.Size(50, 19)
        Me.lblMessageName.TabIndex = 21
        Me.lblMessageName.Text = "Status:"
        '
        'RdButtonSelectAll
        '
        Me.RdButtonSelectAll.AutoSize = True
        Me.RdButtonSelectAll.Checked = True
        Me.RdButtonSelectAll.Enabled = False
        Me.RdButtonSelectAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RdButtonSelectAll.Location = New System.Drawing.Point(69, 156)
        Me.RdButtonSelectAll.Name = "RdButtonSelectAll"
        Me.RdButtonSelectAll.Size = New System.Drawing.Size(41, 23)
        Me.RdButtonSelectAll.TabIndex = 23
        Me.RdButtonSelectAll.TabStop = True
        Me.RdButtonSelectAll.Text = "All"
        Me.RdButtonSelectAll.UseVisualStyleBackColor = True
        '
        'RdButtonSelectNone
        '
        Me.RdButtonSelectNone.AutoSize = True
        Me.RdButtonSelectNone.Enabled = False
        Me.RdButtonSelectNone.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RdButtonSelectNone.Location = New System.Drawing.Point(119, 156)
        Me.RdButtonSelectNone.Name = "RdButtonSelectNone"
        Me.RdButtonSelectNone.Size = New System.Drawing.Size(59, 23)
        Me.RdButtonSelectNone.TabIndex = 23
        Me.RdButtonSelectNone.Text = "None"
        Me.RdButtonSelectNone.UseVisualStyleBackColor = True
        '
        'dgvVideos
        '
        Me.dgvVideos.AllowUserToAddRows = False
        Me.dgvVideos.AllowUserToDeleteRows = False
        Me.dgvVideos.AllowUserToResizeColumns = False
        Me.dgvVideos.AllowUserToResizeRows = False
        Me.dgvVideos.BackgroundColor = System.Drawing.Color.White
        Me.dgvVideos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvVideos.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dgvVideos.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(74, Byte), Integer), CType(CType(74, Byte), Integer), CType(CType(74, Byte), Integer))
        DataGridViewCellStyle1.NullValue = "System.Drawing.Bitmap"
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(74, Byte), Integer), CType(CType(74, Byte), Integer), CType(CType(74, Byte), Integer))
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvVideos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvVideos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvVideos.ColumnHeadersVisible = False
        Me.dgvVideos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.checkboxColumn, Me.videoTitleColumn, Me.iconColumn})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvVideos.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvVideos.EnableHeadersVisualStyles = False
        Me.dgvVideos.GridColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.dgvVideos.Location = New System.Drawing.Point(15, 194)
        Me.dgvVideos.Name = "dgvVideos"
        Me.dgvVideos.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvVideos.RowHeadersVisible = False
        Me.dgvVideos.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvVideos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvVideos.Size = New System.Drawing.Size(740, 284)
        Me.dgvVideos.TabIndex = 19
        '
        'checkboxColumn
        '
        Me.checkboxColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.checkboxColumn.HeaderText = "Column1"
        Me.checkboxColumn.Name = "checkboxColumn"
        Me.checkboxColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.checkboxColumn.Width = 25
        '
        'videoTitleColumn
        '
        Me.videoTitleColumn.HeaderText = "Column1"
        Me.videoTitleColumn.Name = "videoTitleColumn"
        Me.videoTitleColumn.ReadOnly = True
        Me.videoTitleColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.videoTitleColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.videoTitleColumn.Width = 670
        '
        'iconColumn
        '
        Me.iconColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.NullValue = "System.Drawing.Bitmap"
        Me.iconColumn.DefaultCellStyle = DataGridViewCellStyle3
        Me.iconColumn.HeaderText = "Column1"
        Me.iconColumn.Name = "iconColumn"
        Me.iconColumn.ReadOnly = True
        Me.iconColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.iconColumn.ToolTipText = "Click to open the conversion log file."
        Me.iconColumn.Width = 5
        '
        'btnStopMerge
        '
        Me.btnStopMerge.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStopMerge.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(152, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.btnStopMerge.BorderColor = System.Drawing.Color.Empty
        Me.btnStopMerge.BorderStyle = System.Windows.Forms.ButtonBorderStyle.None
        Me.btnStopMerge.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnStopMerge.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStopMerge.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.btnStopMerge.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.btnStopMerge.ForeColor = System.Drawing.Color.White
        Me.btnStopMerge.Location = New System.Drawing.Point(320, 602)
        Me.btnStopMerge.Name = "btnStopMerge"
        Me.btnStopMerge.Size = New System.Drawing.Size(116, 32)
        Me.btnStopMerge.TabIndex = 15
        Me.btnStopMerge.Text = "Stop Merge"
        Me.btnStopMerge.UseVisualStyleBackColor = False
        Me.btnStopMerge.Visible = False
        '
        'btnStartMerge
        '
        Me.btnStartMerge.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStartMerge.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(152, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.btnStartMerge.BorderColor = System.Drawing.Color.Empty
        Me.btnStartMerge.BorderStyle = System.Windows.Forms.ButtonBorderStyle.None
        Me.btnStartMerge.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnStartMerge.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStartMerge.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.btnStartMerge.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.btnStartMerge.ForeColor = System.Drawing.Color.White
        Me.btnStartMerge.Location = New System.Drawing.Point(320, 602)
        Me.btnStartMerge.Name = "btnStartMerge"
        Me.btnStartMerge.Size = New System.Drawing.Size(116, 32)
        Me.btnStartMerge.TabIndex = 9
        Me.btnStartMerge.Text = "Start Merge"
        Me.btnStartMerge.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 156)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 19)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "Select"
        '
        'picBoxSeperator2
        '
        Me.picBoxSeperator2.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.picBoxSeperator2.Location = New System.Drawing.Point(18, 140)
        Me.picBoxSeperator2.Name = "picBoxSeperator2"
        Me.picBoxSeperator2.Size = New System.Drawing.Size(741, 1)
        Me.picBoxSeperator2.TabIndex = 6
        Me.picBoxSeperator2.TabStop = False
        '
        'picBoxSeperator1
        '
        Me.picBoxSeperator1.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.picBoxSeperator1.Location = New System.Drawing.Point(15, 66)
        Me.picBoxSeperator1.Name = "picBoxSeperator1"
        Me.picBoxSeperator1.Size = New System.Drawing.Size(741, 1)
        Me.picBoxSeperator1.TabIndex = 3
        Me.picBoxSeperator1.TabStop = False
        '
        'picBoxLogo
        '
        Me.picBoxLogo.BackColor = System.Drawing.Color.Transparent
        Me.picBoxLogo.Image = My.Resources.Resources.logo
        Me.picBoxLogo.Location = New System.Drawing.Point(119, 17)
        Me.picBoxLogo.Margin = New System.Windows.Forms.Padding(4)
        Me.picBoxLogo.Name = "picBoxLogo"
        Me.picBoxLogo.Size = New System.Drawing.Size(475, 34)
        Me.picBoxLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picBoxLogo.TabIndex = 2
        Me.picBoxLogo.TabStop = False
        '
        'lnklblHelp
        '
        Me.lnklblHelp.AutoSize = True
        Me.lnklblHelp.Location = New System.Drawing.Point(718, 17)
        Me.lnklblHelp.Name = "lnklblHelp"
        Me.lnklblHelp.Size = New System.Drawing.Size(37, 19)
        Me.lnklblHelp.TabIndex = 25
        Me.lnklblHelp.TabStop = True
        Me.lnklblHelp.Text = "Help"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(769, 646)
        Me.Controls.Add(Me.lnklblHelp)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.RdButtonSelectNone)
        Me.Controls.Add(Me.RdButtonSelectAll)
        Me.Controls.Add(Me.lblMessageName)
        Me.Controls.Add(Me.lblVideoTitleName)
        Me.Controls.Add(Me.dgvVideos)
        Me.Controls.Add(Me.lblVideoNumberMergedValue)
        Me.Controls.Add(Me.btnStopMerge)
        Me.Controls.Add(Me.lblVideoTitleValue)
        Me.Controls.Add(Me.lblMessageValue)
        Me.Controls.Add(Me.prgProgress)
        Me.Controls.Add(Me.lblVideoNumberToMergeValue)
        Me.Controls.Add(Me.btnStartMerge)
        Me.Controls.Add(Me.picBoxSeperator2)
        Me.Controls.Add(Me.lblVideoNumberMergedName)
        Me.Controls.Add(Me.lblVideoNumberToMergeName)
        Me.Controls.Add(Me.picBoxSeperator1)
        Me.Controls.Add(Me.picBoxLogo)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(775, 675)
        Me.MinimumSize = New System.Drawing.Size(775, 675)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia Chapter Concatenator"
        CType(Me.dgvVideos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBoxSeperator2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBoxSeperator1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBoxLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picBoxLogo As System.Windows.Forms.PictureBox
    Friend WithEvents picBoxSeperator1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblVideoNumberToMergeName As System.Windows.Forms.Label
    Friend WithEvents lblVideoNumberMergedName As System.Windows.Forms.Label
    Friend WithEvents picBoxSeperator2 As System.Windows.Forms.PictureBox
    Friend WithEvents btnStartMerge As OBLETRA.CV247Button
    Friend WithEvents lblVideoNumberToMergeValue As System.Windows.Forms.Label
    Friend WithEvents prgProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents lblVideoTitleValue As System.Windows.Forms.Label
    Friend WithEvents lblMessageValue As System.Windows.Forms.Label
    Friend WithEvents tlpVideoTitle As System.Windows.Forms.ToolTip
    Friend WithEvents btnStopMerge As OBLETRA.CV247Button
    Friend WithEvents lblVideoNumberMergedValue As System.Windows.Forms.Label
    Friend WithEvents dgvVideos As System.Windows.Forms.DataGridView
End Class

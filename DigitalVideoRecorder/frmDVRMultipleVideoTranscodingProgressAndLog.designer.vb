<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDVRMultipleVideoTranscodingProgressAndLog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDVRMultipleVideoTranscodingProgressAndLog))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.prgProgress = New System.Windows.Forms.ProgressBar()
        Me.lblVideoTitle = New System.Windows.Forms.Label()
        Me.lblImportProgress = New System.Windows.Forms.Label()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.picShowHideDetails = New System.Windows.Forms.PictureBox()
        Me.lblShowHideDetails = New System.Windows.Forms.Label()
        Me.tooltipVideoTitle = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.picShowHideDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(222, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Transcoding and Importing files..."
        '
        'prgProgress
        '
        Me.prgProgress.Location = New System.Drawing.Point(15, 68)
        Me.prgProgress.Name = "prgProgress"
        Me.prgProgress.Size = New System.Drawing.Size(513, 23)
        Me.prgProgress.TabIndex = 1
        '
        'lblVideoTitle
        '
        Me.lblVideoTitle.AutoEllipsis = True
        Me.lblVideoTitle.Location = New System.Drawing.Point(15, 49)
        Me.lblVideoTitle.Name = "lblVideoTitle"
        Me.lblVideoTitle.Size = New System.Drawing.Size(513, 16)
        Me.lblVideoTitle.TabIndex = 2
        Me.lblVideoTitle.Text = "Video Title"
        '
        'lblImportProgress
        '
        Me.lblImportProgress.Location = New System.Drawing.Point(15, 94)
        Me.lblImportProgress.Name = "lblImportProgress"
        Me.lblImportProgress.Size = New System.Drawing.Size(513, 16)
        Me.lblImportProgress.TabIndex = 3
        Me.lblImportProgress.Text = "Import Progress"
        Me.lblImportProgress.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtLog
        '
        Me.txtLog.AcceptsReturn = True
        Me.txtLog.Location = New System.Drawing.Point(15, 178)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLog.Size = New System.Drawing.Size(513, 312)
        Me.txtLog.TabIndex = 4
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(453, 124)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(453, 124)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 6
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        Me.btnClose.Visible = False
        '
        'picShowHideDetails
        '
        Me.picShowHideDetails.Image = My.Resources.Resources.down_button
        Me.picShowHideDetails.Location = New System.Drawing.Point(18, 124)
        Me.picShowHideDetails.Name = "picShowHideDetails"
        Me.picShowHideDetails.Size = New System.Drawing.Size(23, 23)
        Me.picShowHideDetails.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picShowHideDetails.TabIndex = 7
        Me.picShowHideDetails.TabStop = False
        '
        'lblShowHideDetails
        '
        Me.lblShowHideDetails.AutoSize = True
        Me.lblShowHideDetails.Location = New System.Drawing.Point(45, 130)
        Me.lblShowHideDetails.Name = "lblShowHideDetails"
        Me.lblShowHideDetails.Size = New System.Drawing.Size(66, 13)
        Me.lblShowHideDetails.TabIndex = 8
        Me.lblShowHideDetails.Text = "More Details"
        '
        'frmDVRMultipleVideoTranscodingProgressAndLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(543, 159)
        Me.Controls.Add(Me.lblShowHideDetails)
        Me.Controls.Add(Me.picShowHideDetails)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.txtLog)
        Me.Controls.Add(Me.lblImportProgress)
        Me.Controls.Add(Me.lblVideoTitle)
        Me.Controls.Add(Me.prgProgress)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmDVRMultipleVideoTranscodingProgressAndLog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ElvaRia Publisher"
        Me.TopMost = True
        CType(Me.picShowHideDetails, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents prgProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents lblVideoTitle As System.Windows.Forms.Label
    Friend WithEvents lblImportProgress As System.Windows.Forms.Label
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents picShowHideDetails As System.Windows.Forms.PictureBox
    Friend WithEvents lblShowHideDetails As System.Windows.Forms.Label
    Friend WithEvents tooltipVideoTitle As System.Windows.Forms.ToolTip
End Class

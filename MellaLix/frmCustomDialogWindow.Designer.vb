<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomDialogWindow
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCustomDialogWindow))
        Me.QuestionPanel = New System.Windows.Forms.Panel
        Me.lblInfo = New System.Windows.Forms.Label
        Me.QuestionLabel = New System.Windows.Forms.Label
        Me.btnMerge = New System.Windows.Forms.Button
        Me.btnMove = New System.Windows.Forms.Button
        Me.QuestionBox = New System.Windows.Forms.PictureBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.QuestionPanel.SuspendLayout()
        CType(Me.QuestionBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'QuestionPanel
        '
        Me.QuestionPanel.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.QuestionPanel.Controls.Add(Me.lblInfo)
        Me.QuestionPanel.Controls.Add(Me.QuestionLabel)
        Me.QuestionPanel.Controls.Add(Me.QuestionBox)
        Me.QuestionPanel.Location = New System.Drawing.Point(2, 2)
        Me.QuestionPanel.Name = "QuestionPanel"
        Me.QuestionPanel.Size = New System.Drawing.Size(464, 128)
        Me.QuestionPanel.TabIndex = 7
        '
        'lblInfo
        '
        Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(56, 64)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(392, 56)
        Me.lblInfo.TabIndex = 1
        '
        'QuestionLabel
        '
        Me.QuestionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.QuestionLabel.Location = New System.Drawing.Point(56, 32)
        Me.QuestionLabel.Name = "QuestionLabel"
        Me.QuestionLabel.Size = New System.Drawing.Size(384, 24)
        Me.QuestionLabel.TabIndex = 0
        Me.QuestionLabel.Text = "Please choose an appropriate operation to import the videos."
        '
        'btnMerge
        '
        Me.btnMerge.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnMerge.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnMerge.Location = New System.Drawing.Point(242, 136)
        Me.btnMerge.Name = "btnMerge"
        Me.btnMerge.Size = New System.Drawing.Size(86, 26)
        Me.btnMerge.TabIndex = 6
        Me.btnMerge.Text = "Merge"
        '
        'btnMove
        '
        Me.btnMove.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.btnMove.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnMove.Location = New System.Drawing.Point(137, 136)
        Me.btnMove.Name = "btnMove"
        Me.btnMove.Size = New System.Drawing.Size(86, 26)
        Me.btnMove.TabIndex = 5
        Me.btnMove.Text = "Move"
        '
        'QuestionBox
        '
        Me.QuestionBox.Image = CType(resources.GetObject("QuestionBox.Image"), System.Drawing.Image)
        Me.QuestionBox.Location = New System.Drawing.Point(16, 32)
        Me.QuestionBox.Name = "QuestionBox"
        Me.QuestionBox.Size = New System.Drawing.Size(40, 40)
        Me.QuestionBox.TabIndex = 5
        Me.QuestionBox.TabStop = False
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(350, 136)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(86, 26)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "Cancel"
        '
        'frmCustomDialogWindow
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(458, 171)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.QuestionPanel)
        Me.Controls.Add(Me.btnMerge)
        Me.Controls.Add(Me.btnMove)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(464, 200)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(464, 200)
        Me.Name = "frmCustomDialogWindow"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ElvaRia Publisher"
        Me.QuestionPanel.ResumeLayout(False)
        CType(Me.QuestionBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents QuestionPanel As System.Windows.Forms.Panel
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents QuestionLabel As System.Windows.Forms.Label
    Friend WithEvents QuestionBox As System.Windows.Forms.PictureBox
    Friend WithEvents btnMerge As System.Windows.Forms.Button
    Friend WithEvents btnMove As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class

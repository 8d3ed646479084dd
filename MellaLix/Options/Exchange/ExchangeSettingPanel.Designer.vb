Namespace Options.Exchange
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExchangeSettingPanel
    Inherits ElvaRia.Options.OptionPanelTemplate

    'UserControl 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblSaveClkDirPath = New System.Windows.Forms.Label()
        Me.txtSaveClkDirPath = New System.Windows.Forms.TextBox()
        Me.btnBrowseClkDirPath = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(3, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(318, 25)
        Me.lblTitle.TabIndex = 13
        Me.lblTitle.Text = "ElvaRia Exchange Settings"
        '
        'lblSaveClkDirPath
        '
        Me.lblSaveClkDirPath.AutoSize = True
        Me.lblSaveClkDirPath.Location = New System.Drawing.Point(20, 46)
        Me.lblSaveClkDirPath.Name = "lblSaveClkDirPath"
        Me.lblSaveClkDirPath.Size = New System.Drawing.Size(104, 13)
        Me.lblSaveClkDirPath.TabIndex = 17
        Me.lblSaveClkDirPath.Text = "CLK file saving path:"
        '
        'txtSaveClkDirPath
        '
        Me.txtSaveClkDirPath.Location = New System.Drawing.Point(23, 62)
        Me.txtSaveClkDirPath.Name = "txtSaveClkDirPath"
        Me.txtSaveClkDirPath.Size = New System.Drawing.Size(390, 20)
        Me.txtSaveClkDirPath.TabIndex = 18
        '
        'btnBrowseClkDirPath
        '
        Me.btnBrowseClkDirPath.Location = New System.Drawing.Point(419, 60)
        Me.btnBrowseClkDirPath.Name = "btnBrowseClkDirPath"
        Me.btnBrowseClkDirPath.Size = New System.Drawing.Size(75, 23)
        Me.btnBrowseClkDirPath.TabIndex = 19
        Me.btnBrowseClkDirPath.Text = "Browse"
        Me.btnBrowseClkDirPath.UseVisualStyleBackColor = True
        '
        'ExchangeSettingPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnBrowseClkDirPath)
        Me.Controls.Add(Me.txtSaveClkDirPath)
        Me.Controls.Add(Me.lblSaveClkDirPath)
        Me.Controls.Add(Me.lblTitle)
        Me.Name = "ExchangeSettingPanel"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents lblTitle As System.Windows.Forms.Label
    Private WithEvents lblSaveClkDirPath As Label
    Private WithEvents txtSaveClkDirPath As TextBox
    Private WithEvents btnBrowseClkDirPath As Button
End Class
End Namespace

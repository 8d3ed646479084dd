Namespace DataManagement
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LocalCacheDataPanel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If

            ReleaseResources()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.grpLocalCacheDirPath = New System.Windows.Forms.GroupBox()
        Me.txtLocalCacheDirPath = New System.Windows.Forms.TextBox()
        Me.btnBrowseDirPath = New System.Windows.Forms.Button()
        Me.lblLocalCacheDirPath = New System.Windows.Forms.Label()
        Me.btnRelocate = New System.Windows.Forms.Button()
        Me.tooltipMgr = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpLocalCacheDirPath.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpLocalCacheDirPath
        '
        Me.grpLocalCacheDirPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpLocalCacheDirPath.Controls.Add(Me.txtLocalCacheDirPath)
        Me.grpLocalCacheDirPath.Controls.Add(Me.btnBrowseDirPath)
        Me.grpLocalCacheDirPath.Controls.Add(Me.lblLocalCacheDirPath)
        Me.grpLocalCacheDirPath.Controls.Add(Me.btnRelocate)
        Me.grpLocalCacheDirPath.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpLocalCacheDirPath.Location = New System.Drawing.Point(0, 0)
        Me.grpLocalCacheDirPath.Name = "grpLocalCacheDirPath"
        Me.grpLocalCacheDirPath.Size = New System.Drawing.Size(366, 101)
        Me.grpLocalCacheDirPath.TabIndex = 2
        Me.grpLocalCacheDirPath.TabStop = False
        Me.grpLocalCacheDirPath.Text = "ElvaRia Local Cache Location"
        '
        'txtLocalCacheDirPath
        '
        Me.txtLocalCacheDirPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLocalCacheDirPath.Location = New System.Drawing.Point(6, 40)
        Me.txtLocalCacheDirPath.Name = "txtLocalCacheDirPath"
        Me.txtLocalCacheDirPath.ReadOnly = True
        Me.txtLocalCacheDirPath.Size = New System.Drawing.Size(354, 20)
        Me.txtLocalCacheDirPath.TabIndex = 2
        '
        'btnBrowseDirPath
        '
        Me.btnBrowseDirPath.Location = New System.Drawing.Point(334, 38)
        Me.btnBrowseDirPath.Name = "btnBrowseDirPath"
        Me.btnBrowseDirPath.Size = New System.Drawing.Size(26, 23)
        Me.btnBrowseDirPath.TabIndex = 5
        Me.btnBrowseDirPath.Text = "..."
        Me.btnBrowseDirPath.UseVisualStyleBackColor = True
        Me.btnBrowseDirPath.Visible = False
        '
        'lblLocalCacheDirPath
        '
        Me.lblLocalCacheDirPath.Location = New System.Drawing.Point(6, 16)
        Me.lblLocalCacheDirPath.Name = "lblLocalCacheDirPath"
        Me.lblLocalCacheDirPath.Size = New System.Drawing.Size(125, 20)
        Me.lblLocalCacheDirPath.TabIndex = 3
        Me.lblLocalCacheDirPath.Text = "Local Cache Path:"
        Me.lblLocalCacheDirPath.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'btnRelocate
        '
        Me.btnRelocate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRelocate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRelocate.Location = New System.Drawing.Point(256, 69)
        Me.btnRelocate.Name = "btnRelocate"
        Me.btnRelocate.Size = New System.Drawing.Size(104, 24)
        Me.btnRelocate.TabIndex = 4
        Me.btnRelocate.Text = ACTION_DEFAULT_TEXT
        '
        'LocalCacheDataPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpLocalCacheDirPath)
        Me.Name = "LocalCacheDataPanel"
        Me.Size = New System.Drawing.Size(366, 104)
        Me.grpLocalCacheDirPath.ResumeLayout(False)
        Me.grpLocalCacheDirPath.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents grpLocalCacheDirPath As System.Windows.Forms.GroupBox
    Private WithEvents lblLocalCacheDirPath As System.Windows.Forms.Label
    Private WithEvents txtLocalCacheDirPath As System.Windows.Forms.TextBox
    Private WithEvents btnRelocate As System.Windows.Forms.Button
    Private WithEvents btnBrowseDirPath As System.Windows.Forms.Button
    Private WithEvents tooltipMgr As System.Windows.Forms.ToolTip

End Class
End Namespace

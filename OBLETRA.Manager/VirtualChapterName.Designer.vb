<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VirtualChapterName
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
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(VirtualChapterName))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pbOK = New CV247Button()
        Me.txtChapterName = New CV247TextBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label1.Location = New System.Drawing.Point(9, 28)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(127, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "New chapter name:"
        '
        'pbOK
        '
        Me.pbOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(152, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.pbOK.BorderColor = System.Drawing.Color.Empty
        Me.pbOK.BorderStyle = System.Windows.Forms.ButtonBorderStyle.None
        Me.pbOK.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.pbOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.pbOK.FlatAppearance.BorderSize = 0
        Me.pbOK.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(135, Byte), Integer), CType(CType(7, Byte), Integer))
        Me.pbOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.pbOK.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.pbOK.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.pbOK.ForeColor = System.Drawing.Color.White
        Me.pbOK.Location = New System.Drawing.Point(146, 71)
        Me.pbOK.Name = "pbOK"
        Me.pbOK.Size = New System.Drawing.Size(152, 32)
        Me.pbOK.TabIndex = 15
        Me.pbOK.Text = "OK"
        Me.pbOK.UseVisualStyleBackColor = False
        '
        'txtChapterName
        '
        Me.txtChapterName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtChapterName.BackColor = System.Drawing.Color.White
        Me.txtChapterName.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.txtChapterName.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.txtChapterName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.txtChapterName.Location = New System.Drawing.Point(146, 24)
        Me.txtChapterName.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.txtChapterName.Name = "txtChapterName"
        Me.txtChapterName.Size = New System.Drawing.Size(278, 26)
        Me.txtChapterName.TabIndex = 29
        '
        'VirtualChapterName
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(436, 113)
        Me.Controls.Add(Me.txtChapterName)
        Me.Controls.Add(Me.pbOK)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "VirtualChapterName"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Chapter Name"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pbOK As CV247Button
    Friend WithEvents txtChapterName As CV247TextBox
End Class

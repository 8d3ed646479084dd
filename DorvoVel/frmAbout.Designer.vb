<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
    Me.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel
    Me.pibLogo = New System.Windows.Forms.PictureBox
    Me.lbllProductName = New System.Windows.Forms.Label
    Me.lblVersion = New System.Windows.Forms.Label
    Me.lblCopyright = New System.Windows.Forms.Label
    Me.lblCompanyName = New System.Windows.Forms.Label
    Me.txtDescription = New System.Windows.Forms.TextBox
    Me.btnOk = New System.Windows.Forms.Button
    Me.TableLayoutPanel.SuspendLayout()
    CType(Me.pibLogo, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'TableLayoutPanel
    '
    Me.TableLayoutPanel.ColumnCount = 2
    Me.TableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 32.57576!))
    Me.TableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 67.42424!))
    Me.TableLayoutPanel.Controls.Add(Me.pibLogo, 0, 0)
    Me.TableLayoutPanel.Controls.Add(Me.lbllProductName, 1, 0)
    Me.TableLayoutPanel.Controls.Add(Me.lblVersion, 1, 1)
    Me.TableLayoutPanel.Controls.Add(Me.lblCopyright, 1, 2)
    Me.TableLayoutPanel.Controls.Add(Me.lblCompanyName, 1, 3)
    Me.TableLayoutPanel.Controls.Add(Me.txtDescription, 1, 4)
    Me.TableLayoutPanel.Controls.Add(Me.btnOk, 1, 5)
    Me.TableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel.Location = New System.Drawing.Point(9, 9)
    Me.TableLayoutPanel.Name = "TableLayoutPanel"
    Me.TableLayoutPanel.RowCount = 6
    Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
    Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
    Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
    Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 13.17829!))
    Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 46.51163!))
    Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
    Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
    Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
    Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
    Me.TableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
    Me.TableLayoutPanel.Size = New System.Drawing.Size(396, 258)
    Me.TableLayoutPanel.TabIndex = 0
    '
    'pibLogo
    '
    Me.pibLogo.Image = CType(resources.GetObject("pibLogo.Image"), System.Drawing.Image)
    Me.pibLogo.Location = New System.Drawing.Point(3, 3)
    Me.pibLogo.Name = "pibLogo"
    Me.TableLayoutPanel.SetRowSpan(Me.pibLogo, 6)
    Me.pibLogo.Size = New System.Drawing.Size(122, 127)
    Me.pibLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
    Me.pibLogo.TabIndex = 0
    Me.pibLogo.TabStop = False
    '
    'lbllProductName
    '
    Me.lbllProductName.Dock = System.Windows.Forms.DockStyle.Fill
    Me.lbllProductName.Location = New System.Drawing.Point(135, 0)
    Me.lbllProductName.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
    Me.lbllProductName.MaximumSize = New System.Drawing.Size(0, 17)
    Me.lbllProductName.Name = "lbllProductName"
    Me.lbllProductName.Size = New System.Drawing.Size(258, 17)
    Me.lbllProductName.TabIndex = 0
    Me.lbllProductName.Text = "Product Name"
    Me.lbllProductName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblVersion
    '
    Me.lblVersion.Dock = System.Windows.Forms.DockStyle.Fill
    Me.lblVersion.Location = New System.Drawing.Point(135, 25)
    Me.lblVersion.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
    Me.lblVersion.MaximumSize = New System.Drawing.Size(0, 17)
    Me.lblVersion.Name = "lblVersion"
    Me.lblVersion.Size = New System.Drawing.Size(258, 17)
    Me.lblVersion.TabIndex = 0
    Me.lblVersion.Text = "Version"
    Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblCopyright
    '
    Me.lblCopyright.Dock = System.Windows.Forms.DockStyle.Fill
    Me.lblCopyright.Location = New System.Drawing.Point(135, 50)
    Me.lblCopyright.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
    Me.lblCopyright.MaximumSize = New System.Drawing.Size(0, 17)
    Me.lblCopyright.Name = "lblCopyright"
    Me.lblCopyright.Size = New System.Drawing.Size(258, 17)
    Me.lblCopyright.TabIndex = 0
    Me.lblCopyright.Text = "Copyright"
    Me.lblCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblCompanyName
    '
    Me.lblCompanyName.Dock = System.Windows.Forms.DockStyle.Fill
    Me.lblCompanyName.Location = New System.Drawing.Point(135, 75)
    Me.lblCompanyName.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
    Me.lblCompanyName.MaximumSize = New System.Drawing.Size(0, 17)
    Me.lblCompanyName.Name = "lblCompanyName"
    Me.lblCompanyName.Size = New System.Drawing.Size(258, 17)
    Me.lblCompanyName.TabIndex = 0
    Me.lblCompanyName.Text = "Company Name"
    Me.lblCompanyName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'txtDescription
    '
    Me.txtDescription.Dock = System.Windows.Forms.DockStyle.Fill
    Me.txtDescription.Location = New System.Drawing.Point(135, 112)
    Me.txtDescription.Margin = New System.Windows.Forms.Padding(6, 3, 3, 3)
    Me.txtDescription.Multiline = True
    Me.txtDescription.Name = "txtDescription"
    Me.txtDescription.ReadOnly = True
    Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Both
    Me.txtDescription.Size = New System.Drawing.Size(258, 114)
    Me.txtDescription.TabIndex = 0
    Me.txtDescription.TabStop = False
    Me.txtDescription.Text = resources.GetString("txtDescription.Text")
    '
    'btnOk
    '
    Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnOk.Location = New System.Drawing.Point(318, 232)
    Me.btnOk.Name = "btnOk"
    Me.btnOk.Size = New System.Drawing.Size(75, 23)
    Me.btnOk.TabIndex = 0
    Me.btnOk.Text = "&OK"
    '
    'frmAbout
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.btnOk
    Me.ClientSize = New System.Drawing.Size(414, 276)
    Me.Controls.Add(Me.TableLayoutPanel)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmAbout"
    Me.Padding = New System.Windows.Forms.Padding(9)
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "ElvaRia Subtitle Editor"
    Me.TableLayoutPanel.ResumeLayout(False)
    Me.TableLayoutPanel.PerformLayout()
    CType(Me.pibLogo, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Private WithEvents btnOk As System.Windows.Forms.Button
  Private WithEvents lbllProductName As System.Windows.Forms.Label
  Private WithEvents lblVersion As System.Windows.Forms.Label
  Private WithEvents lblCopyright As System.Windows.Forms.Label
  Private WithEvents lblCompanyName As System.Windows.Forms.Label
  Private WithEvents txtDescription As System.Windows.Forms.TextBox
  Private WithEvents TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
  Private WithEvents pibLogo As System.Windows.Forms.PictureBox

End Class

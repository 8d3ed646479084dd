<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataExporterOptionsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents applyButton As System.Windows.Forms.Button
    Friend WithEvents DatafeedTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DatafeedCheckbox As System.Windows.Forms.CheckBox
    Friend WithEvents closeButton As System.Windows.Forms.Button

    Friend WithEvents XmlBrowseButton As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Global.MellaLix.DataExporterOptionsForm))
        Me.okButton = New System.Windows.Forms.Button
        Me.closeButton = New System.Windows.Forms.Button
        Me.applyButton = New System.Windows.Forms.Button
        Me.DatafeedTextBox = New System.Windows.Forms.TextBox
        Me.DatafeedCheckbox = New System.Windows.Forms.CheckBox
        Me.XmlBrowseButton = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.okButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.okButton.Location = New System.Drawing.Point(216, 98)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(72, 24)
        Me.okButton.TabIndex = 7
        Me.okButton.Text = "OK"
        '
        'closeButton
        '
        Me.closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.closeButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.closeButton.Location = New System.Drawing.Point(296, 98)
        Me.closeButton.Name = "closeButton"
        Me.closeButton.Size = New System.Drawing.Size(72, 24)
        Me.closeButton.TabIndex = 8
        Me.closeButton.Text = "Cancel"
        '
        'applyButton
        '
        Me.applyButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.applyButton.Enabled = False
        Me.applyButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.applyButton.Location = New System.Drawing.Point(376, 98)
        Me.applyButton.Name = "applyButton"
        Me.applyButton.Size = New System.Drawing.Size(72, 24)
        Me.applyButton.TabIndex = 9
        Me.applyButton.Text = "Apply"
        '
        'DatafeedTextBox
        '
        Me.DatafeedTextBox.Location = New System.Drawing.Point(16, 60)
        Me.DatafeedTextBox.Name = "DatafeedTextBox"
        Me.DatafeedTextBox.ReadOnly = True
        Me.DatafeedTextBox.Size = New System.Drawing.Size(400, 20)
        Me.DatafeedTextBox.TabIndex = 2
        '
        'DatafeedCheckbox
        '
        Me.DatafeedCheckbox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.DatafeedCheckbox.Location = New System.Drawing.Point(16, 42)
        Me.DatafeedCheckbox.Name = "DatafeedCheckbox"
        Me.DatafeedCheckbox.Size = New System.Drawing.Size(216, 16)
        Me.DatafeedCheckbox.TabIndex = 1
        Me.DatafeedCheckbox.Text = "Publish as an XML Data Feed"
        '
        'XmlBrowseButton
        '
        Me.XmlBrowseButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.XmlBrowseButton.Location = New System.Drawing.Point(428, 60)
        Me.XmlBrowseButton.Name = "XmlBrowseButton"
        Me.XmlBrowseButton.Size = New System.Drawing.Size(20, 20)
        Me.XmlBrowseButton.TabIndex = 3
        Me.XmlBrowseButton.Text = ".."
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(280, 16)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Data Feed files are published once a day at midnight "
        '
        'DataExporterOptionsForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(462, 132)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.XmlBrowseButton)
        Me.Controls.Add(Me.DatafeedCheckbox)
        Me.Controls.Add(Me.DatafeedTextBox)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.closeButton)
        Me.Controls.Add(Me.applyButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DataExporterOptionsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Data Feeder Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class

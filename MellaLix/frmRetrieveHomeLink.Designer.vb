Partial Class frmRetrieveHomeLink
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private WithEvents txtDirectLink As System.Windows.Forms.TextBox
    Private WithEvents txtHtmlLink As System.Windows.Forms.TextBox
    Private WithEvents btnOK As System.Windows.Forms.Button
    Private WithEvents btnGo As System.Windows.Forms.Button
    Private WithEvents lstButton As System.Windows.Forms.ImageList
    Private WithEvents btnCopyDirectLink As System.Windows.Forms.Button
    Private WithEvents btnCopyEmbeddedLink As System.Windows.Forms.Button
    Private WithEvents lstSmallButton As System.Windows.Forms.ImageList
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRetrieveHomeLink))
        Me.txtDirectLink = New System.Windows.Forms.TextBox
        Me.txtHtmlLink = New System.Windows.Forms.TextBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnGo = New System.Windows.Forms.Button
        Me.lstSmallButton = New System.Windows.Forms.ImageList(Me.components)
        Me.lstButton = New System.Windows.Forms.ImageList(Me.components)
        Me.btnCopyDirectLink = New System.Windows.Forms.Button
        Me.btnCopyEmbeddedLink = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'txtDirectLink
        '
        Me.txtDirectLink.BackColor = System.Drawing.SystemColors.Window
        Me.txtDirectLink.Location = New System.Drawing.Point(104, 72)
        Me.txtDirectLink.Name = "txtDirectLink"
        Me.txtDirectLink.ReadOnly = True
        Me.txtDirectLink.Size = New System.Drawing.Size(213, 20)
        Me.txtDirectLink.TabIndex = 1
        Me.txtDirectLink.Text = "(N/A)"
        Me.txtDirectLink.WordWrap = False
        '
        'txtHtmlLink
        '
        Me.txtHtmlLink.BackColor = System.Drawing.SystemColors.Window
        Me.txtHtmlLink.Location = New System.Drawing.Point(104, 104)
        Me.txtHtmlLink.Name = "txtHtmlLink"
        Me.txtHtmlLink.ReadOnly = True
        Me.txtHtmlLink.Size = New System.Drawing.Size(213, 20)
        Me.txtHtmlLink.TabIndex = 3
        Me.txtHtmlLink.Text = "(N/A)"
        Me.txtHtmlLink.WordWrap = False
        '
        'btnOK
        '
        Me.btnOK.BackgroundImage = CType(resources.GetObject("btnOK.BackgroundImage"), System.Drawing.Image)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.Location = New System.Drawing.Point(251, 133)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(93, 26)
        Me.btnOK.TabIndex = 4
        '
        'btnGo
        '
        Me.btnGo.BackgroundImage = CType(resources.GetObject("btnGo.BackgroundImage"), System.Drawing.Image)
        Me.btnGo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGo.Location = New System.Drawing.Point(337, 71)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(15, 21)
        Me.btnGo.TabIndex = 5
        '
        'lstSmallButton
        '
        Me.lstSmallButton.ImageStream = CType(resources.GetObject("lstSmallButton.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.lstSmallButton.TransparentColor = System.Drawing.Color.Transparent
        Me.lstSmallButton.Images.SetKeyName(0, "")
        Me.lstSmallButton.Images.SetKeyName(1, "")
        Me.lstSmallButton.Images.SetKeyName(2, "")
        Me.lstSmallButton.Images.SetKeyName(3, "")
        '
        'lstButton
        '
        Me.lstButton.ImageStream = CType(resources.GetObject("lstButton.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.lstButton.TransparentColor = System.Drawing.Color.Transparent
        Me.lstButton.Images.SetKeyName(0, "")
        Me.lstButton.Images.SetKeyName(1, "")
        '
        'btnCopyDirectLink
        '
        Me.btnCopyDirectLink.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCopyDirectLink.Image = CType(resources.GetObject("btnCopyDirectLink.Image"), System.Drawing.Image)
        Me.btnCopyDirectLink.Location = New System.Drawing.Point(320, 71)
        Me.btnCopyDirectLink.Name = "btnCopyDirectLink"
        Me.btnCopyDirectLink.Size = New System.Drawing.Size(15, 21)
        Me.btnCopyDirectLink.TabIndex = 6
        '
        'btnCopyEmbeddedLink
        '
        Me.btnCopyEmbeddedLink.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCopyEmbeddedLink.Image = CType(resources.GetObject("btnCopyEmbeddedLink.Image"), System.Drawing.Image)
        Me.btnCopyEmbeddedLink.Location = New System.Drawing.Point(320, 103)
        Me.btnCopyEmbeddedLink.Name = "btnCopyEmbeddedLink"
        Me.btnCopyEmbeddedLink.Size = New System.Drawing.Size(15, 21)
        Me.btnCopyEmbeddedLink.TabIndex = 7
        '
        'frmRetrieveHomeLink
        '
        Me.AcceptButton = Me.btnGo
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.CancelButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(356, 164)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCopyEmbeddedLink)
        Me.Controls.Add(Me.btnCopyDirectLink)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtHtmlLink)
        Me.Controls.Add(Me.txtDirectLink)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmRetrieveHomeLink"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia Home Links"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class

Namespace DataManagement
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MissingRecordDisplayOptions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MissingRecordDisplayOptions))
        Me.chkCoverImage = New System.Windows.Forms.CheckBox
        Me.chkSubtitle = New System.Windows.Forms.CheckBox
        Me.chkChapter = New System.Windows.Forms.CheckBox
        Me.chkResource = New System.Windows.Forms.CheckBox
        Me.btnClose = New System.Windows.Forms.Button
        Me.grpLibraryContent = New System.Windows.Forms.GroupBox
        Me.grpLibraryContent.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkCoverImage
        '
        Me.chkCoverImage.AutoSize = True
        Me.chkCoverImage.Location = New System.Drawing.Point(6, 19)
        Me.chkCoverImage.Name = "chkCoverImage"
        Me.chkCoverImage.Size = New System.Drawing.Size(84, 17)
        Me.chkCoverImage.TabIndex = 0
        Me.chkCoverImage.Text = "cover image"
        Me.chkCoverImage.UseVisualStyleBackColor = True
        '
        'chkSubtitle
        '
        Me.chkSubtitle.AutoSize = True
        Me.chkSubtitle.Location = New System.Drawing.Point(6, 65)
        Me.chkSubtitle.Name = "chkSubtitle"
        Me.chkSubtitle.Size = New System.Drawing.Size(59, 17)
        Me.chkSubtitle.TabIndex = 1
        Me.chkSubtitle.Text = "subtitle"
        Me.chkSubtitle.UseVisualStyleBackColor = True
        '
        'chkChapter
        '
        Me.chkChapter.AutoSize = True
        Me.chkChapter.Location = New System.Drawing.Point(6, 42)
        Me.chkChapter.Name = "chkChapter"
        Me.chkChapter.Size = New System.Drawing.Size(62, 17)
        Me.chkChapter.TabIndex = 2
        Me.chkChapter.Text = "chapter"
        Me.chkChapter.UseVisualStyleBackColor = True
        '
        'chkResource
        '
        Me.chkResource.AutoSize = True
        Me.chkResource.Location = New System.Drawing.Point(6, 88)
        Me.chkResource.Name = "chkResource"
        Me.chkResource.Size = New System.Drawing.Size(67, 17)
        Me.chkResource.TabIndex = 3
        Me.chkResource.Text = "resource"
        Me.chkResource.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(80, 131)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "OK"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'grpLibraryContent
        '
        Me.grpLibraryContent.Controls.Add(Me.chkCoverImage)
        Me.grpLibraryContent.Controls.Add(Me.chkSubtitle)
        Me.grpLibraryContent.Controls.Add(Me.chkResource)
        Me.grpLibraryContent.Controls.Add(Me.chkChapter)
        Me.grpLibraryContent.Location = New System.Drawing.Point(12, 12)
        Me.grpLibraryContent.Name = "grpLibraryContent"
        Me.grpLibraryContent.Size = New System.Drawing.Size(210, 113)
        Me.grpLibraryContent.TabIndex = 6
        Me.grpLibraryContent.TabStop = False
        Me.grpLibraryContent.Text = "ElvaRia content displayed"
        '
        'MissingRecordDisplayOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(234, 160)
        Me.Controls.Add(Me.grpLibraryContent)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MissingRecordDisplayOptions"
        Me.Text = "Missing Content Filter"
        Me.grpLibraryContent.ResumeLayout(False)
        Me.grpLibraryContent.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents btnClose As System.Windows.Forms.Button
    Private WithEvents grpLibraryContent As System.Windows.Forms.GroupBox
    Private WithEvents chkCoverImage As System.Windows.Forms.CheckBox
    Private WithEvents chkChapter As System.Windows.Forms.CheckBox
    Private WithEvents chkSubtitle As System.Windows.Forms.CheckBox
    Private WithEvents chkResource As System.Windows.Forms.CheckBox
End Class
End Namespace

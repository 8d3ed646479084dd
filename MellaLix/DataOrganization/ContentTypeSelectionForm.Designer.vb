Namespace DataOrganization
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ContentTypeSelectionForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ContentTypeSelectionForm))
        Me.grpContentType = New System.Windows.Forms.GroupBox
        Me.chkVideo = New System.Windows.Forms.CheckBox
        Me.chkPodcast = New System.Windows.Forms.CheckBox
        Me.chkLearningObject = New System.Windows.Forms.CheckBox
        Me.chkImageCollection = New System.Windows.Forms.CheckBox
        Me.chkAudio = New System.Windows.Forms.CheckBox
        Me.btnClose = New System.Windows.Forms.Button
        Me.grpContentType.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpContentType
        '
        Me.grpContentType.Controls.Add(Me.chkVideo)
        Me.grpContentType.Controls.Add(Me.chkPodcast)
        Me.grpContentType.Controls.Add(Me.chkLearningObject)
        Me.grpContentType.Controls.Add(Me.chkImageCollection)
        Me.grpContentType.Controls.Add(Me.chkAudio)
        Me.grpContentType.Location = New System.Drawing.Point(12, 12)
        Me.grpContentType.Name = "grpContentType"
        Me.grpContentType.Size = New System.Drawing.Size(259, 138)
        Me.grpContentType.TabIndex = 0
        Me.grpContentType.TabStop = False
        Me.grpContentType.Text = "Content type"
        '
        'chkVideo
        '
        Me.chkVideo.AutoSize = True
        Me.chkVideo.Location = New System.Drawing.Point(30, 111)
        Me.chkVideo.Name = "chkVideo"
        Me.chkVideo.Size = New System.Drawing.Size(53, 17)
        Me.chkVideo.TabIndex = 4
        Me.chkVideo.Text = "Video"
        Me.chkVideo.UseVisualStyleBackColor = True
        '
        'chkPodcast
        '
        Me.chkPodcast.AutoSize = True
        Me.chkPodcast.Location = New System.Drawing.Point(30, 88)
        Me.chkPodcast.Name = "chkPodcast"
        Me.chkPodcast.Size = New System.Drawing.Size(65, 17)
        Me.chkPodcast.TabIndex = 3
        Me.chkPodcast.Text = "Podcast"
        Me.chkPodcast.UseVisualStyleBackColor = True
        '
        'chkLearningObject
        '
        Me.chkLearningObject.AutoSize = True
        Me.chkLearningObject.Location = New System.Drawing.Point(30, 65)
        Me.chkLearningObject.Name = "chkLearningObject"
        Me.chkLearningObject.Size = New System.Drawing.Size(99, 17)
        Me.chkLearningObject.TabIndex = 2
        Me.chkLearningObject.Text = "Learning object"
        Me.chkLearningObject.UseVisualStyleBackColor = True
        '
        'chkImageCollection
        '
        Me.chkImageCollection.AutoSize = True
        Me.chkImageCollection.Location = New System.Drawing.Point(30, 42)
        Me.chkImageCollection.Name = "chkImageCollection"
        Me.chkImageCollection.Size = New System.Drawing.Size(103, 17)
        Me.chkImageCollection.TabIndex = 1
        Me.chkImageCollection.Text = "Image collection"
        Me.chkImageCollection.UseVisualStyleBackColor = True
        '
        'chkAudio
        '
        Me.chkAudio.AutoSize = True
        Me.chkAudio.Location = New System.Drawing.Point(30, 19)
        Me.chkAudio.Name = "chkAudio"
        Me.chkAudio.Size = New System.Drawing.Size(53, 17)
        Me.chkAudio.TabIndex = 0
        Me.chkAudio.Text = "Audio"
        Me.chkAudio.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(104, 156)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'ContentTypeSelectionForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(283, 184)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.grpContentType)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ContentTypeSelectionForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select content to display"
        Me.grpContentType.ResumeLayout(False)
        Me.grpContentType.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents grpContentType As System.Windows.Forms.GroupBox
    Private WithEvents chkVideo As System.Windows.Forms.CheckBox
    Private WithEvents chkPodcast As System.Windows.Forms.CheckBox
    Private WithEvents chkLearningObject As System.Windows.Forms.CheckBox
    Private WithEvents chkImageCollection As System.Windows.Forms.CheckBox
    Private WithEvents chkAudio As System.Windows.Forms.CheckBox
    Private WithEvents btnClose As System.Windows.Forms.Button
End Class
End Namespace

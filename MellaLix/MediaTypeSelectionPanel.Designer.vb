<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MediaTypeSelectionPanel
  Inherits ElvaRia.Options.OptionPanelTemplate

  'UserControl overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.lblTitle = New System.Windows.Forms.Label
    Me.chkAudio = New System.Windows.Forms.CheckBox
    Me.chkImageCollection = New System.Windows.Forms.CheckBox
    Me.chkLearningObject = New System.Windows.Forms.CheckBox
    Me.chkPodcast = New System.Windows.Forms.CheckBox
    Me.SuspendLayout()
    '
    'lblTitle
    '
    Me.lblTitle.AutoSize = True
    Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblTitle.Location = New System.Drawing.Point(3, 0)
    Me.lblTitle.Name = "lblTitle"
    Me.lblTitle.Size = New System.Drawing.Size(269, 25)
    Me.lblTitle.TabIndex = 9
    Me.lblTitle.Text = "Supported Media Types:"
    '
    'chkAudio
    '
    Me.chkAudio.AutoSize = True
    Me.chkAudio.Location = New System.Drawing.Point(20, 46)
    Me.chkAudio.Name = "chkAudio"
    Me.chkAudio.Size = New System.Drawing.Size(53, 17)
    Me.chkAudio.TabIndex = 10
    Me.chkAudio.Text = "Audio"
    Me.chkAudio.UseVisualStyleBackColor = True
    '
    'chkImageCollection
    '
    Me.chkImageCollection.AutoSize = True
    Me.chkImageCollection.Location = New System.Drawing.Point(20, 69)
    Me.chkImageCollection.Name = "chkImageCollection"
    Me.chkImageCollection.Size = New System.Drawing.Size(109, 17)
    Me.chkImageCollection.TabIndex = 11
    Me.chkImageCollection.Text = "Image Collections"
    Me.chkImageCollection.UseVisualStyleBackColor = True
    '
    'chkLearningObject
    '
    Me.chkLearningObject.AutoSize = True
    Me.chkLearningObject.Location = New System.Drawing.Point(20, 92)
    Me.chkLearningObject.Name = "chkLearningObject"
    Me.chkLearningObject.Size = New System.Drawing.Size(106, 17)
    Me.chkLearningObject.TabIndex = 12
    Me.chkLearningObject.Text = "Learning Objects"
    Me.chkLearningObject.UseVisualStyleBackColor = True
    '
    'chkPodcast
    '
    Me.chkPodcast.AutoSize = True
    Me.chkPodcast.Location = New System.Drawing.Point(20, 115)
    Me.chkPodcast.Name = "chkPodcast"
    Me.chkPodcast.Size = New System.Drawing.Size(70, 17)
    Me.chkPodcast.TabIndex = 13
    Me.chkPodcast.Text = "Podcasts"
    Me.chkPodcast.UseVisualStyleBackColor = True
    '
    'MediaTypeSelectionPanel
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.Controls.Add(Me.chkPodcast)
    Me.Controls.Add(Me.chkLearningObject)
    Me.Controls.Add(Me.chkImageCollection)
    Me.Controls.Add(Me.chkAudio)
    Me.Controls.Add(Me.lblTitle)
    Me.Name = "MediaTypeSelectionPanel"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Private WithEvents lblTitle As System.Windows.Forms.Label
  Private WithEvents chkAudio As System.Windows.Forms.CheckBox
  Private WithEvents chkImageCollection As System.Windows.Forms.CheckBox
  Private WithEvents chkLearningObject As System.Windows.Forms.CheckBox
  Private WithEvents chkPodcast As System.Windows.Forms.CheckBox

End Class

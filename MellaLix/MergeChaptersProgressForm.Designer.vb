Partial Class MergeChaptersProgressForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents fileLengthLabel As System.Windows.Forms.Label
    Friend WithEvents loadingVideoLabel As System.Windows.Forms.Label
    Friend WithEvents backgroundProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents progressBarImage As System.Windows.Forms.PictureBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MergeChaptersProgressForm))
    Me.fileLengthLabel = New System.Windows.Forms.Label
    Me.loadingVideoLabel = New System.Windows.Forms.Label
    Me.backgroundProgressBar = New System.Windows.Forms.ProgressBar
    Me.progressBarImage = New System.Windows.Forms.PictureBox
    Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
    Me.SuspendLayout()
    '
    'fileLengthLabel
    '
    Me.fileLengthLabel.Location = New System.Drawing.Point(8, 136)
    Me.fileLengthLabel.Name = "fileLengthLabel"
    Me.fileLengthLabel.Size = New System.Drawing.Size(336, 16)
    Me.fileLengthLabel.TabIndex = 6
    Me.fileLengthLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
    '
    'loadingVideoLabel
    '
    Me.loadingVideoLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.loadingVideoLabel.Location = New System.Drawing.Point(8, 16)
    Me.loadingVideoLabel.Name = "loadingVideoLabel"
    Me.loadingVideoLabel.Size = New System.Drawing.Size(336, 48)
    Me.loadingVideoLabel.TabIndex = 5
    Me.loadingVideoLabel.Text = "Merging Chapters ..."
    Me.loadingVideoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'backgroundProgressBar
    '
    Me.backgroundProgressBar.Location = New System.Drawing.Point(8, 80)
    Me.backgroundProgressBar.Name = "backgroundProgressBar"
    Me.backgroundProgressBar.Size = New System.Drawing.Size(336, 48)
    Me.backgroundProgressBar.TabIndex = 4
    '
    'progressBarImage
    '
    Me.progressBarImage.Image = CType(resources.GetObject("progressBarImage.Image"), System.Drawing.Image)
    Me.progressBarImage.Location = New System.Drawing.Point(9, 81)
    Me.progressBarImage.Name = "progressBarImage"
    Me.progressBarImage.Size = New System.Drawing.Size(0, 46)
    Me.progressBarImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    Me.progressBarImage.TabIndex = 7
    Me.progressBarImage.TabStop = False
    '
    'Timer1
    '
    Me.Timer1.Interval = 1000
    '
    'MergeChaptersProgressForm
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(352, 158)
    Me.ControlBox = False
    Me.Controls.Add(Me.progressBarImage)
    Me.Controls.Add(Me.fileLengthLabel)
    Me.Controls.Add(Me.loadingVideoLabel)
    Me.Controls.Add(Me.backgroundProgressBar)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "MergeChaptersProgressForm"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Merge Chapters Progress"
    Me.ResumeLayout(False)

  End Sub

End Class

Partial Class VideoDownloadProgressBar
    Inherits System.Windows.Forms.Form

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
    Friend WithEvents loadingVideoLabel As System.Windows.Forms.Label
    Friend WithEvents fileLengthLabel As System.Windows.Forms.Label
    Friend WithEvents cancelDownloadButton As System.Windows.Forms.Button
    Friend WithEvents backgroundProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents progressBarImage As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(VideoDownloadProgressBar))
        Me.loadingVideoLabel = New System.Windows.Forms.Label
        Me.fileLengthLabel = New System.Windows.Forms.Label
        Me.cancelDownloadButton = New System.Windows.Forms.Button
        Me.backgroundProgressBar = New System.Windows.Forms.ProgressBar
        Me.progressBarImage = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'loadingVideoLabel
        '
        Me.loadingVideoLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.5!)
        Me.loadingVideoLabel.Location = New System.Drawing.Point(0, 16)
        Me.loadingVideoLabel.Name = "loadingVideoLabel"
        Me.loadingVideoLabel.Size = New System.Drawing.Size(352, 48)
        Me.loadingVideoLabel.TabIndex = 1
        Me.loadingVideoLabel.Text = "Loading ..."
        Me.loadingVideoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'fileLengthLabel
        '
        Me.fileLengthLabel.Location = New System.Drawing.Point(16, 136)
        Me.fileLengthLabel.Name = "fileLengthLabel"
        Me.fileLengthLabel.Size = New System.Drawing.Size(320, 16)
        Me.fileLengthLabel.TabIndex = 3
        Me.fileLengthLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cancelDownloadButton
        '
        Me.cancelDownloadButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cancelDownloadButton.Location = New System.Drawing.Point(270, 131)
        Me.cancelDownloadButton.Name = "cancelDownloadButton"
        Me.cancelDownloadButton.TabIndex = 4
        Me.cancelDownloadButton.Text = "Cancel"
        '
        'backgroundProgressBar
        '
        Me.backgroundProgressBar.Location = New System.Drawing.Point(9, 80)
        Me.backgroundProgressBar.Name = "backgroundProgressBar"
        Me.backgroundProgressBar.Size = New System.Drawing.Size(336, 48)
        Me.backgroundProgressBar.TabIndex = 5
        '
        'progressBarImage
        '
        Me.progressBarImage.Image = CType(resources.GetObject("progressBarImage.Image"), System.Drawing.Image)
        Me.progressBarImage.Location = New System.Drawing.Point(8, 80)
        Me.progressBarImage.Name = "progressBarImage"
        Me.progressBarImage.Size = New System.Drawing.Size(0, 46)
        Me.progressBarImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.progressBarImage.TabIndex = 6
        Me.progressBarImage.TabStop = False
        '
        'VideoDownloadProgressBar
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(354, 168)
        Me.ControlBox = False
        Me.Controls.Add(Me.progressBarImage)
        Me.Controls.Add(Me.backgroundProgressBar)
        Me.Controls.Add(Me.cancelDownloadButton)
        Me.Controls.Add(Me.fileLengthLabel)
        Me.Controls.Add(Me.loadingVideoLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "VideoDownloadProgressBar"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Downloading.."
        Me.ResumeLayout(False)

    End Sub

End Class

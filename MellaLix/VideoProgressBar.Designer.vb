Partial Public Class VideoProgressBar : Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents progressBarImage As System.Windows.Forms.PictureBox
    Friend WithEvents backgroundProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents loadingVideoLabel As System.Windows.Forms.Label
    Friend WithEvents fileLengthLabel As System.Windows.Forms.Label

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Me.Cursor = Windows.Forms.Cursors.Default
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(VideoProgressBar))
        Me.backgroundProgressBar = New System.Windows.Forms.ProgressBar
        Me.loadingVideoLabel = New System.Windows.Forms.Label
        Me.progressBarImage = New System.Windows.Forms.PictureBox
        Me.fileLengthLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'backgroundProgressBar
        '
        Me.backgroundProgressBar.Location = New System.Drawing.Point(8, 80)
        Me.backgroundProgressBar.Name = "backgroundProgressBar"
        Me.backgroundProgressBar.Size = New System.Drawing.Size(336, 48)
        Me.backgroundProgressBar.TabIndex = 0
        '
        'loadingVideoLabel
        '
        Me.loadingVideoLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.loadingVideoLabel.Location = New System.Drawing.Point(8, 16)
        Me.loadingVideoLabel.Name = "loadingVideoLabel"
        Me.loadingVideoLabel.Size = New System.Drawing.Size(336, 48)
        Me.loadingVideoLabel.TabIndex = 1
        Me.loadingVideoLabel.Text = "Loading ..."
        Me.loadingVideoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'progressBarImage
        '
        Me.progressBarImage.Image = CType(resources.GetObject("progressBarImage.Image"), System.Drawing.Image)
        Me.progressBarImage.Location = New System.Drawing.Point(9, 81)
        Me.progressBarImage.Name = "progressBarImage"
        Me.progressBarImage.Size = New System.Drawing.Size(0, 46)
        Me.progressBarImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.progressBarImage.TabIndex = 2
        Me.progressBarImage.TabStop = False
        '
        'fileLengthLabel
        '
        Me.fileLengthLabel.Location = New System.Drawing.Point(8, 136)
        Me.fileLengthLabel.Name = "fileLengthLabel"
        Me.fileLengthLabel.Size = New System.Drawing.Size(336, 16)
        Me.fileLengthLabel.TabIndex = 3
        Me.fileLengthLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'VideoProgressBar
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(352, 158)
        Me.ControlBox = False
        Me.Controls.Add(Me.fileLengthLabel)
        Me.Controls.Add(Me.progressBarImage)
        Me.Controls.Add(Me.loadingVideoLabel)
        Me.Controls.Add(Me.backgroundProgressBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "VideoProgressBar"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Importing"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class

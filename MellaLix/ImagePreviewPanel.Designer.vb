Partial Class ImagePreviewPanel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents imagePreviewPanelDivider As System.Windows.Forms.PictureBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImagePreviewPanel))
        Me.BackImagePictureBox = New System.Windows.Forms.PictureBox
        Me.imageNavImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ForwardImagePictureBox = New System.Windows.Forms.PictureBox
        Me.rotateAntiClockwisePictureBox = New System.Windows.Forms.PictureBox
        Me.rotateClockwisePictureBox = New System.Windows.Forms.PictureBox
        Me.imagePreviewPanelDivider = New System.Windows.Forms.PictureBox
        Me.imagePreviewPanelDivider2 = New System.Windows.Forms.PictureBox
        Me.printPictureBox = New System.Windows.Forms.PictureBox
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument
        CType(Me.BackImagePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ForwardImagePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rotateAntiClockwisePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rotateClockwisePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imagePreviewPanelDivider, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imagePreviewPanelDivider2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.printPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BackImagePictureBox
        '
        Me.BackImagePictureBox.Location = New System.Drawing.Point(48, 223)
        Me.BackImagePictureBox.Name = "BackImagePictureBox"
        Me.BackImagePictureBox.Size = New System.Drawing.Size(26, 24)
        Me.BackImagePictureBox.TabIndex = 4
        Me.BackImagePictureBox.TabStop = False
        Me.BackImagePictureBox.Visible = False
        '
        'imageNavImageList
        '
        Me.imageNavImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.imageNavImageList.ImageSize = New System.Drawing.Size(26, 24)
        Me.imageNavImageList.ImageStream = CType(resources.GetObject("imageNavImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageNavImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.imageNavImageList.Images.SetKeyName(0, "left-arrow-icon.png")
        Me.imageNavImageList.Images.SetKeyName(1, "right-arrow-icon.png")
        Me.imageNavImageList.Images.SetKeyName(2, "rotate-image-left.png")
        Me.imageNavImageList.Images.SetKeyName(3, "rotate-image-right.png")
        Me.imageNavImageList.Images.SetKeyName(4, "left-arrow-icon-mouse-enter.png")
        Me.imageNavImageList.Images.SetKeyName(5, "right-arrow-icon-mouse-enter.png")
        Me.imageNavImageList.Images.SetKeyName(6, "rotate-image-left-mouse-enter.png")
        Me.imageNavImageList.Images.SetKeyName(7, "rotate-image-right-mouse-enter.png")
        Me.imageNavImageList.Images.SetKeyName(8, "left-arrow-icon-mouse-down.png")
        Me.imageNavImageList.Images.SetKeyName(9, "right-arrow-icon-mouse-down.png")
        Me.imageNavImageList.Images.SetKeyName(10, "rotate-image-left-mouse-down.png")
        Me.imageNavImageList.Images.SetKeyName(11, "rotate-image-right-mouse-down.png")
        Me.imageNavImageList.Images.SetKeyName(12, "printer-icon.png")
        Me.imageNavImageList.Images.SetKeyName(13, "printer-icon-mouse-enter.png")
        Me.imageNavImageList.Images.SetKeyName(14, "printer-icon-mouse-down.png")
        '
        'ForwardImagePictureBox
        '
        Me.ForwardImagePictureBox.Location = New System.Drawing.Point(88, 224)
        Me.ForwardImagePictureBox.Name = "ForwardImagePictureBox"
        Me.ForwardImagePictureBox.Size = New System.Drawing.Size(26, 24)
        Me.ForwardImagePictureBox.TabIndex = 5
        Me.ForwardImagePictureBox.TabStop = False
        Me.ForwardImagePictureBox.Visible = False
        '
        'rotateAntiClockwisePictureBox
        '
        Me.rotateAntiClockwisePictureBox.Location = New System.Drawing.Point(136, 224)
        Me.rotateAntiClockwisePictureBox.Name = "rotateAntiClockwisePictureBox"
        Me.rotateAntiClockwisePictureBox.Size = New System.Drawing.Size(26, 24)
        Me.rotateAntiClockwisePictureBox.TabIndex = 6
        Me.rotateAntiClockwisePictureBox.TabStop = False
        Me.rotateAntiClockwisePictureBox.Visible = False
        '
        'rotateClockwisePictureBox
        '
        Me.rotateClockwisePictureBox.Location = New System.Drawing.Point(176, 224)
        Me.rotateClockwisePictureBox.Name = "rotateClockwisePictureBox"
        Me.rotateClockwisePictureBox.Size = New System.Drawing.Size(26, 24)
        Me.rotateClockwisePictureBox.TabIndex = 7
        Me.rotateClockwisePictureBox.TabStop = False
        Me.rotateClockwisePictureBox.Visible = False
        '
        'imagePreviewPanelDivider
        '
        Me.imagePreviewPanelDivider.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(175, Byte), Integer))
        Me.imagePreviewPanelDivider.Location = New System.Drawing.Point(128, 224)
        Me.imagePreviewPanelDivider.Name = "imagePreviewPanelDivider"
        Me.imagePreviewPanelDivider.Size = New System.Drawing.Size(1, 19)
        Me.imagePreviewPanelDivider.TabIndex = 8
        Me.imagePreviewPanelDivider.TabStop = False
        Me.imagePreviewPanelDivider.Visible = False
        '
        'imagePreviewPanelDivider2
        '
        Me.imagePreviewPanelDivider2.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(175, Byte), Integer))
        Me.imagePreviewPanelDivider2.Location = New System.Drawing.Point(216, 224)
        Me.imagePreviewPanelDivider2.Name = "imagePreviewPanelDivider2"
        Me.imagePreviewPanelDivider2.Size = New System.Drawing.Size(1, 19)
        Me.imagePreviewPanelDivider2.TabIndex = 9
        Me.imagePreviewPanelDivider2.TabStop = False
        Me.imagePreviewPanelDivider2.Visible = False
        '
        'printPictureBox
        '
        Me.printPictureBox.Location = New System.Drawing.Point(224, 224)
        Me.printPictureBox.Name = "printPictureBox"
        Me.printPictureBox.Size = New System.Drawing.Size(26, 24)
        Me.printPictureBox.TabIndex = 10
        Me.printPictureBox.TabStop = False
        Me.printPictureBox.Visible = False
        '
        'PrintDocument1
        '
        Me.PrintDocument1.DocumentName = "ElvaRia Image"
        '
        'ImagePreviewPanel
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.printPictureBox)
        Me.Controls.Add(Me.imagePreviewPanelDivider2)
        Me.Controls.Add(Me.imagePreviewPanelDivider)
        Me.Controls.Add(Me.rotateClockwisePictureBox)
        Me.Controls.Add(Me.rotateAntiClockwisePictureBox)
        Me.Controls.Add(Me.BackImagePictureBox)
        Me.Controls.Add(Me.ForwardImagePictureBox)
        Me.Name = "ImagePreviewPanel"
        Me.Size = New System.Drawing.Size(296, 248)
        CType(Me.BackImagePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ForwardImagePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rotateAntiClockwisePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rotateClockwisePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imagePreviewPanelDivider, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imagePreviewPanelDivider2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.printPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BackImagePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ForwardImagePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents rotateAntiClockwisePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents rotateClockwisePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents imageNavImageList As System.Windows.Forms.ImageList
    Friend WithEvents printPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents imagePreviewPanelDivider2 As System.Windows.Forms.PictureBox
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
End Class

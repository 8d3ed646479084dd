Partial Class ctrSearchResult
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    Private WithEvents lblDate As System.Windows.Forms.Label
    Private WithEvents lblTime As System.Windows.Forms.Label
    Private WithEvents lblChannel As System.Windows.Forms.Label
    Friend WithEvents lblMore As System.Windows.Forms.LinkLabel
    Friend WithEvents lblTitle As System.Windows.Forms.RichTextBox
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents lblBackground As System.Windows.Forms.LinkLabel
    Friend WithEvents lblTitleId As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblMore = New System.Windows.Forms.LinkLabel()
        Me.lblTitle = New System.Windows.Forms.RichTextBox()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.lblTime = New System.Windows.Forms.Label()
        Me.lblChannel = New System.Windows.Forms.Label()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.lblBackground = New System.Windows.Forms.LinkLabel()
        Me.lblTitleId = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblMore
        '
        Me.lblMore.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.lblMore.LinkColor = System.Drawing.Color.FromArgb(CType(CType(78, Byte), Integer), CType(CType(154, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.lblMore.Location = New System.Drawing.Point(0, 74)
        Me.lblMore.Name = "lblMore"
        Me.lblMore.Size = New System.Drawing.Size(544, 23)
        Me.lblMore.TabIndex = 112
        Me.lblMore.TabStop = True
        Me.lblMore.Text = "More results from "
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.White
        Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblTitle.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(74, Byte), Integer), CType(CType(158, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.lblTitle.Location = New System.Drawing.Point(1, 8)
        Me.lblTitle.Multiline = False
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.ReadOnly = True
        Me.lblTitle.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.lblTitle.Size = New System.Drawing.Size(112, 18)
        Me.lblTitle.TabIndex = 110
        Me.lblTitle.TabStop = False
        Me.lblTitle.Text = "0123456789112345678921234567893123456789412345678951234567896123456789712345678981" & _
            "234567899123456789"
        Me.lblTitle.WordWrap = False
        '
        'lblDate
        '
        Me.lblDate.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.lblDate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(110, Byte), Integer), CType(CType(110, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.lblDate.Location = New System.Drawing.Point(242, 57)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(178, 23)
        Me.lblDate.TabIndex = 109
        Me.lblDate.Text = "lblDate"
        '
        'lblTime
        '
        Me.lblTime.BackColor = System.Drawing.Color.White
        Me.lblTime.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.lblTime.ForeColor = System.Drawing.Color.FromArgb(CType(CType(110, Byte), Integer), CType(CType(110, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.lblTime.Location = New System.Drawing.Point(96, 57)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(146, 23)
        Me.lblTime.TabIndex = 108
        Me.lblTime.Text = "lblTime"
        '
        'lblChannel
        '
        Me.lblChannel.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.lblChannel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(110, Byte), Integer), CType(CType(110, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.lblChannel.Location = New System.Drawing.Point(0, 57)
        Me.lblChannel.Name = "lblChannel"
        Me.lblChannel.Size = New System.Drawing.Size(100, 23)
        Me.lblChannel.TabIndex = 107
        Me.lblChannel.Text = "lblChannel"
        '
        'RichTextBox1
        '
        Me.RichTextBox1.BackColor = System.Drawing.Color.White
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.RichTextBox1.Location = New System.Drawing.Point(0, 30)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.RichTextBox1.Size = New System.Drawing.Size(544, 30)
        Me.RichTextBox1.TabIndex = 111
        Me.RichTextBox1.Text = "0123456789112345678921234567893123456789412345678951234567896123456789712345678981" & _
            "234567899123456789"
        '
        'lblBackground
        '
        Me.lblBackground.ActiveLinkColor = System.Drawing.Color.White
        Me.lblBackground.BackColor = System.Drawing.Color.White
        Me.lblBackground.DisabledLinkColor = System.Drawing.Color.White
        Me.lblBackground.ForeColor = System.Drawing.Color.White
        Me.lblBackground.LinkColor = System.Drawing.Color.White
        Me.lblBackground.Location = New System.Drawing.Point(-3, -2)
        Me.lblBackground.Name = "lblBackground"
        Me.lblBackground.Size = New System.Drawing.Size(120, 24)
        Me.lblBackground.TabIndex = 110
        Me.lblBackground.VisitedLinkColor = System.Drawing.Color.White
        '
        'lblTitleId
        '
        Me.lblTitleId.BackColor = System.Drawing.Color.White
        Me.lblTitleId.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.lblTitleId.ForeColor = System.Drawing.Color.FromArgb(CType(CType(110, Byte), Integer), CType(CType(110, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.lblTitleId.Location = New System.Drawing.Point(426, 58)
        Me.lblTitleId.Name = "lblTitleId"
        Me.lblTitleId.Size = New System.Drawing.Size(88, 23)
        Me.lblTitleId.TabIndex = 113
        Me.lblTitleId.Text = "lblTitleId"
        Me.lblTitleId.Visible = False
        '
        'ctrSearchResult
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.lblMore)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.lblChannel)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lblBackground)
        Me.Controls.Add(Me.lblTitleId)
        Me.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.Name = "ctrSearchResult"
        Me.Size = New System.Drawing.Size(544, 96)
        Me.ResumeLayout(False)

    End Sub
End Class

''' <summary>
''' Shows an exception in a dialog, either its message alone or its full ToString text, with the
''' dialog sized to fit. The constructor measures the text using a Graphics created from the label's
''' handle, at the label's width and a height cap of 5000 pixels. It then stacks the label, the link
''' label and the OK button with 10 pixel gaps, and sets the client size to their extent. If the
''' exception has no HelpLink, a default is written onto the exception object itself. Only the URL
''' after the banner text is clickable, and a click passes it to Process.Start. OK disposes the
''' form, and the ErrorMessage setter ignores Nothing.
''' </summary>
Public Class CDVRExceptionForm

    Public Sub New(ByVal ex As Exception, ByVal showErrMsgOnly As Boolean)
        InitializeComponent()

        If showErrMsgOnly Then
            errMsgLabel.Text = ex.Message
        Else
            errMsgLabel.Text = ex.ToString
        End If

        'Calculate how much space we need.
        Dim errorSize As SizeF
        Dim gr As System.Drawing.Graphics
        gr = System.Drawing.Graphics.FromHwnd(errMsgLabel.Handle)

        errorSize = gr.MeasureString(errMsgLabel.Text, errMsgLabel.Font, New SizeF(errMsgLabel.Width, 5000))

        gr.Dispose()

        'Resize the controls to fit the size of the text.
        Me.SuspendLayout()

        errMsgLabel.Location = New Point(96, 24)
        errMsgLabel.Height = errorSize.Height
        kbLinkLabel.Location = New Point(96, errMsgLabel.Location.Y + errorSize.Height + 10)
        Dim kbMessage As String = vbCrLf & vbCrLf & "*************************************************************" & vbCrLf & "Please visit ElvaRia knowledge base articles at:" & vbCrLf
        If ex.HelpLink Is Nothing Then
            ex.HelpLink = "http://support.example/knowledge.php#CaptureDevice"
        End If
        kbLinkLabel.Text = kbMessage + ex.HelpLink

        Dim linkEnd As Integer = ex.HelpLink.Length
        kbLinkLabel.Links.Add(kbMessage.Length, linkEnd, ex.HelpLink)
        okButton.Location = New Point(176, kbLinkLabel.Location.Y + kbLinkLabel.Height + 10)

        iconPictureBox.Image = SystemIcons.Warning.ToBitmap
        Me.ClientSize = New Size(errMsgLabel.Location.X + errMsgLabel.Width, okButton.Location.Y + okButton.Height + 15)

        Me.ResumeLayout(False)
    End Sub

    Private Sub kbLinkLabel_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles kbLinkLabel.LinkClicked
        Dim url As String = e.Link.LinkData
        System.Diagnostics.Process.Start(url)
    End Sub

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        Me.Dispose(True)
    End Sub

    Public Property ErrorMessage() As String
        Get
            Return Me.errMsgLabel.Text
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then
                Me.errMsgLabel.Text = value
            End If
        End Set
    End Property

End Class

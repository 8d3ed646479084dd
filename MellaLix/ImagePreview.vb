' Shows an image scaled to fit a panel that fills the given ImagePreviewPanel, redrawing it on
' each Paint event. The constructor stores the image, creates and attaches the panel and wires the
' handler. Clear unhooks the handler and disposes both the image and the panel.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Public Class ImagePreview

    Private sourceImage As Image
    Public imagePanel As Panel

    Public Sub New(ByRef parentForm As ImagePreviewPanel, ByRef sourceImage As Image)
        Me.sourceImage = sourceImage

        Me.imagePanel = New Panel()
        imagePanel.Size = New Size(parentForm.Width, parentForm.Height)
        imagePanel.Location = New Point(0, 0)
        AddHandler imagePanel.Paint, AddressOf Me.ImagePreviewPanel_Paint
        parentForm.Controls.Add(imagePanel)

        Dim imgPanelGraphics As Graphics = imagePanel.CreateGraphics()
        imgPanelGraphics.Dispose()
    End Sub

    Private Sub ImagePreviewPanel_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)

        Dim x As Integer = 0
        Dim y As Integer = 0

        e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic


        Dim newImgWidth As Integer
        Dim newImgHeight As Integer
        ' Images smaller than the panel (less 32 pixels of height) are drawn at natural size.
        ' Otherwise both sides are divided by the larger ratio, so the image fits while keeping
        ' its aspect. For example, 800x400 in a 400x332 panel gives rates 2 and 1.33, so it is
        ' drawn at 400x200.
        If sourceImage.Width < imagePanel.Width And sourceImage.Height < imagePanel.Height - 32 Then
            newImgWidth = sourceImage.Width
            newImgHeight = sourceImage.Height
        Else
            Dim _rateX As Double = sourceImage.Width / imagePanel.Width
            Dim _rateY As Double = sourceImage.Height / (imagePanel.Height - 32)

            If _rateX > _rateY Then
                newImgWidth = CInt(sourceImage.Width / _rateX)
                newImgHeight = CInt(sourceImage.Height / _rateX)
            Else
                newImgWidth = CInt(sourceImage.Width / _rateY)
                newImgHeight = CInt(sourceImage.Height / _rateY)
            End If
        End If

        ' Centers horizontally across the full width and vertically within the height less 24
        ' pixels.
        x = CInt((imagePanel.Width - newImgWidth) / 2)
        y = CInt((imagePanel.Height - 24 - newImgHeight) / 2)

        e.Graphics.DrawImage(sourceImage, x, y, newImgWidth, newImgHeight)

        imagePanel.BackColor = Color.White
    End Sub

    Public Sub Clear()
        ' Each step has its own Try, so a failure in one still lets the later disposals run;
        ' errors are ignored.
        Try
            RemoveHandler imagePanel.Paint, AddressOf Me.ImagePreviewPanel_Paint
        Catch innerEx As Exception
        End Try

        Try
            sourceImage.Dispose()
            sourceImage = Nothing
        Catch innerEx As Exception
        End Try

        Try
            imagePanel.Dispose()
            imagePanel = Nothing
        Catch innerEx As Exception
        End Try
    End Sub
End Class

' Shows one image file in a preview with back/forward, rotate and print buttons, rotated by a
' stored angle, and saves each new angle to the CV_ImageFiles table. displayPreviewImage is the
' entry point: it loads the file, applies the absolute angle and hands the bitmap to an
' ImagePreview. The rotate methods step currentRotation, write it through SaveRotate, then call
' displayPreviewImage again. Back and forward only move the selection in the shared ListView,
' found by matching item Tags to imageID. Printing draws whatever bitmap the image field holds at
' that moment, rotation included.
Option Strict Off
Option Explicit On 

Imports System.ComponentModel
Imports ElvaRia.Enums
Imports ElvaRia.Constant

Imports System.Data.OleDb
Imports System.Drawing.Printing

Public Class ImagePreviewPanel
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Row ID of the shown image, used both as the key in SaveRotate and to find the matching
    ''' ListView item by its Tag.
    ''' </summary>
    Dim imageID As Integer
    Private image As Image
    Private ip As ImagePreview
    Private filename As String
    ''' <summary>
    ''' Absolute angle in degrees relative to the file on disk, not a running delta; the rotate
    ''' methods only step through 0, 90, 180 and 270, so any other value is left as it is.
    ''' </summary>
    Private currentRotation As Integer = 0

    Private imageFilesListView As ListView


    ''' <summary>
    ''' The ListView is kept so back and forward can change its selection; the image list holds each
    ''' button in three looks: normal at 0 to 3 and 12, hover at 4 to 7 and 13, pressed at 8 to 11
    ''' and 14.
    ''' </summary>
    Public Sub New(ByRef imageFilesListView As ListView)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.imageFilesListView = imageFilesListView

        BackImagePictureBox.Image = imageNavImageList.Images.Item(0)
        ForwardImagePictureBox.Image = imageNavImageList.Images.Item(1)
        rotateAntiClockwisePictureBox.Image = imageNavImageList.Images.Item(2)
        rotateClockwisePictureBox.Image = imageNavImageList.Images.Item(3)
        printPictureBox.Image = imageNavImageList.Images.Item(12)
        Dim toolTip1 As New ToolTip
        toolTip1.SetToolTip(BackImagePictureBox, "Previous Image")
        Dim toolTip2 As New ToolTip
        toolTip2.SetToolTip(ForwardImagePictureBox, "Next Image")
        Dim toolTip3 As New ToolTip
        toolTip3.SetToolTip(rotateAntiClockwisePictureBox, "Rotate Counterclockwise")
        Dim toolTip4 As New ToolTip
        toolTip4.SetToolTip(rotateClockwisePictureBox, "Rotate Clockwise")
        Dim toolTip5 As New ToolTip
        toolTip5.SetToolTip(printPictureBox, "Print Image")


    End Sub

    ''' <summary>
    ''' The bitmap is always rebuilt from the file, so rotations never pile up: 90 applied twice
    ''' yields 90, not 180. Any angle other than 90, 180 or 270 shows the file unrotated.
    ''' </summary>
    Public Sub displayPreviewImage(ByVal filename As String, ByVal rotateImage As Integer, ByVal imageID As Integer)

        Me.imageID = imageID
        Try
            BackImagePictureBox.Visible = True
            ForwardImagePictureBox.Visible = True

            rotateAntiClockwisePictureBox.Visible = True
            rotateClockwisePictureBox.Visible = True

            imagePreviewPanelDivider.Visible = True
            printPictureBox.Visible = True
            imagePreviewPanelDivider2.Visible = True

            ' The buttons are shown even when the file is missing; in that case filename, image
            ' and ip keep their earlier values and no new preview is built.
            If System.IO.File.Exists(filename) Then

                Me.filename = filename
                ' A Bitmap made from a path keeps that file locked until it is disposed, which
                ' Clear does.
                image = New Bitmap(filename)
                currentRotation = rotateImage
                Select Case rotateImage
                    Case 90
                        image.RotateFlip(RotateFlipType.Rotate90FlipNone)
                    Case 180
                        image.RotateFlip(RotateFlipType.Rotate180FlipNone)
                    Case 270
                        image.RotateFlip(RotateFlipType.Rotate270FlipNone)
                End Select
                ip = New ImagePreview(Me, image)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Each release has its own Try, so a failure in disposing the bitmap still lets ip be cleared.
    ''' Both fields end as Nothing, so calling Clear twice is harmless.
    ''' </summary>
    Public Sub Clear()
        Try
            If Not image Is Nothing Then
                image.Dispose()
                image = Nothing
            End If
        Catch ex As Exception

        End Try
        Try
            If Not ip Is Nothing Then
                ip.Clear()
                ip = Nothing
            End If
        Catch ex As Exception

        End Try

        GC.Collect()

    End Sub

    Private Sub ImagePreviewPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        If Not ip Is Nothing Then
            If Not ip.imagePanel Is Nothing Then
                ip.imagePanel.CreateGraphics().Dispose()
            End If
        End If
    End Sub

    Private Sub rotateClockwiseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rotateClockwisePictureBox.Click
        RotateClockwise()
    End Sub

    Private Sub rotateAntiClockwiseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rotateAntiClockwisePictureBox.Click
        RotateAntiClockwise()
    End Sub


    ''' <summary>
    ''' The step wraps around, for example 270 becomes 0. If ip is Nothing, the first line throws,
    ''' the outer Try swallows it and nothing is saved or redrawn, but the cursor is still reset
    ''' because that line sits after the Try.
    ''' </summary>
    Public Sub RotateClockwise()
        Me.Cursor = Cursors.WaitCursor
        Try
            ip.Clear()

            Select Case currentRotation
                Case 0
                    currentRotation = 90
                Case 90
                    currentRotation = 180
                Case 180
                    currentRotation = 270
                Case 270
                    currentRotation = 0
            End Select

            ' A failed database write only shows a message; the preview is still redrawn at the
            ' new angle, so the screen and the stored value can differ.
            Try
                SaveRotate(currentRotation, imageID)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

            displayPreviewImage(filename, currentRotation, imageID)
        Catch ex As Exception

        End Try
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Mirror of RotateClockwise, stepping the other way: 0 becomes 270 and 90 becomes 0.
    ''' </summary>
    Public Sub RotateAntiClockwise()
        Me.Cursor = Cursors.WaitCursor
        Try
            ip.Clear()
            Select Case currentRotation
                Case 0
                    currentRotation = 270
                Case 90
                    currentRotation = 0
                Case 180
                    currentRotation = 90
                Case 270
                    currentRotation = 180
            End Select
            Try
                SaveRotate(currentRotation, imageID)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

            displayPreviewImage(filename, currentRotation, imageID)
        Catch ex As Exception

        End Try
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' OleDb binds "?" markers by position, not by name, so the Rotate value must be added before
    ''' the ID to match the SQL order.
    ''' </summary>
    Public Sub SaveRotate(ByVal RotationVal As Integer, ByVal imageID As Integer)
        Dim sql = "UPDATE CV_ImageFiles SET Rotate = ? WHERE ID = ?;"
        Dim db As Database = New Database
        Dim conn As OleDbConnection = db.GetConnection
        Dim cmd As OleDbCommand = New OleDbCommand(sql, conn)
        cmd.Parameters.AddWithValue("@Rotate", RotationVal)
        cmd.Parameters.AddWithValue("@ID", imageID)
        Try
            cmd.Connection.Open()
            cmd.ExecuteNonQuery()
        Finally
            cmd.Connection.Close()
            cmd.Dispose()
            conn.Close()
            conn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Lays the buttons out in one row 26 pixels above the bottom edge, centred roughly on the
    ''' middle. With a width of 400, widthHalf is 180, giving back at 120, forward at 146, divider
    ''' at 180, the rotate buttons at 189 and 215, the second divider at 248 and print at 257. CInt
    ''' rounds halves to even, so width 401 also gives 200 before the subtraction.
    ''' </summary>
    Private Sub ImagePreviewPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim widthHalf As Integer
        Dim newY As Integer
        Try
            widthHalf = CInt(Me.Width / 2) - 20
        Catch ex As Exception

        End Try
        Try
            newY = Me.Height - 26
        Catch ex As Exception

        End Try
        BackImagePictureBox.Location = New Point(widthHalf - 8 - 26 - 26, newY)
        ForwardImagePictureBox.Location = New Point(widthHalf - 8 - 26, newY)

        imagePreviewPanelDivider.Location = New Point(widthHalf, newY + 2)

        rotateAntiClockwisePictureBox.Location = New Point(widthHalf + 9, newY)
        rotateClockwisePictureBox.Location = New Point(widthHalf + 9 + 26, newY)

        imagePreviewPanelDivider2.Location = New Point(widthHalf + 9 + 26 + 9 + 24, newY)

        printPictureBox.Location = New Point(widthHalf + 9 + 26 + 9 + 24 + 9, newY)
    End Sub

    ''' <summary>
    ''' Handling DoubleClick as well as Click lets a quick second press rotate once more instead of
    ''' being taken as a double click and dropped.
    ''' </summary>
    Private Sub rotateAntiClockwisePictureBox_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rotateAntiClockwisePictureBox.DoubleClick
        RotateAntiClockwise()
    End Sub

    Private Sub rotateClockwisePictureBox_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rotateClockwisePictureBox.DoubleClick
        RotateClockwise()
    End Sub

    Private Sub ForwardImagePictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ForwardImagePictureBox.Click, ForwardImagePictureBox.DoubleClick
        Try
            forwardImage()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only moves the ListView selection one step on; it does not load the image or change imageID,
    ''' which changes only on the next displayPreviewImage call. At the last item nothing happens.
    ''' </summary>
    Private Sub forwardImage()
        Try
            Dim i As Integer = CInt(ListViewIndex(imageID))
            If i + 1 < imageFilesListView.Items.Count Then
                imageFilesListView.Items.Item(i).Selected = False
                imageFilesListView.Items.Item(i + 1).Selected = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the position of the first item whose Tag converts to imageID; items whose Tag does
    ''' not convert are skipped but still counted. With no match the function ends and returns
    ''' Nothing, which CInt in the callers turns into 0.
    ''' </summary>
    Private Function ListViewIndex(ByVal imageID As Integer)
        Dim index As Integer = 0
        For Each lvi As ListViewItem In imageFilesListView.Items
            Try
                If CInt(lvi.Tag) = imageID Then
                    Return index
                End If
            Catch ex As Exception

            End Try
            index += 1

        Next

    End Function


    Private Sub BackImagePictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackImagePictureBox.Click, BackImagePictureBox.DoubleClick
        Try
            backImage()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' At the first item, index 0, the selection is left unchanged.
    ''' </summary>
    Private Sub backImage()
        Try
            Dim i As Integer = CInt(ListViewIndex(imageID))
            If i > 0 Then
                imageFilesListView.Items.Item(i).Selected = False
                imageFilesListView.Items.Item(i - 1).Selected = True
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub BackImagePictureBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackImagePictureBox.MouseEnter
        BackImagePictureBox.Image = imageNavImageList.Images.Item(4)
    End Sub

    Private Sub BackImagePictureBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackImagePictureBox.MouseLeave
        BackImagePictureBox.Image = imageNavImageList.Images.Item(0)
    End Sub

    Private Sub BackImagePictureBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BackImagePictureBox.MouseDown
        BackImagePictureBox.Image = imageNavImageList.Images.Item(8)
    End Sub

    ''' <summary>
    ''' Releasing the button shows the hover look again, since the pointer is still over it.
    ''' </summary>
    Private Sub BackImagePictureBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BackImagePictureBox.MouseUp
        BackImagePictureBox.Image = imageNavImageList.Images.Item(4)
    End Sub

    Private Sub ForwardImagePictureBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ForwardImagePictureBox.MouseEnter
        ForwardImagePictureBox.Image = imageNavImageList.Images.Item(5)
    End Sub

    Private Sub ForwardImagePictureBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ForwardImagePictureBox.MouseLeave
        ForwardImagePictureBox.Image = imageNavImageList.Images.Item(1)
    End Sub

    Private Sub ForwardImagePictureBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ForwardImagePictureBox.MouseDown
        ForwardImagePictureBox.Image = imageNavImageList.Images.Item(9)
    End Sub

    Private Sub ForwardImagePictureBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ForwardImagePictureBox.MouseUp
        ForwardImagePictureBox.Image = imageNavImageList.Images.Item(5)
    End Sub

    Private Sub rotateAntiClockwisePictureBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles rotateAntiClockwisePictureBox.MouseEnter
        rotateAntiClockwisePictureBox.Image = imageNavImageList.Images.Item(6)
    End Sub

    Private Sub rotateAntiClockwisePictureBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles rotateAntiClockwisePictureBox.MouseLeave
        rotateAntiClockwisePictureBox.Image = imageNavImageList.Images.Item(2)
    End Sub

    Private Sub rotateAntiClockwisePictureBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rotateAntiClockwisePictureBox.MouseDown
        rotateAntiClockwisePictureBox.Image = imageNavImageList.Images.Item(10)
    End Sub

    Private Sub rotateAntiClockwisePictureBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rotateAntiClockwisePictureBox.MouseUp
        rotateAntiClockwisePictureBox.Image = imageNavImageList.Images.Item(6)
    End Sub

    Private Sub rotateClockwisePictureBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles rotateClockwisePictureBox.MouseEnter
        rotateClockwisePictureBox.Image = imageNavImageList.Images.Item(7)
    End Sub

    Private Sub rotateClockwisePictureBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles rotateClockwisePictureBox.MouseLeave
        rotateClockwisePictureBox.Image = imageNavImageList.Images.Item(3)
    End Sub

    Private Sub rotateClockwisePictureBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rotateClockwisePictureBox.MouseDown
        rotateClockwisePictureBox.Image = imageNavImageList.Images.Item(11)
    End Sub

    Private Sub rotateClockwisePictureBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rotateClockwisePictureBox.MouseUp
        rotateClockwisePictureBox.Image = imageNavImageList.Images.Item(7)
    End Sub

    Private Sub printPictureBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles printPictureBox.MouseEnter
        printPictureBox.Image = imageNavImageList.Images.Item(13)
    End Sub

    ''' <summary>
    ''' Print has no MouseUp handler, so its pressed look remains until the pointer leaves.
    ''' </summary>
    Private Sub printPictureBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles printPictureBox.MouseDown
        printPictureBox.Image = imageNavImageList.Images.Item(14)
    End Sub

    Private Sub printPictureBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles printPictureBox.MouseLeave
        printPictureBox.Image = imageNavImageList.Images.Item(12)
    End Sub

    ''' <summary>
    ''' Paper source and size are reset on every page, overriding whatever the print dialog chose.
    ''' Page sizes and margins come in hundredths of an inch, and the printable box is the paper
    ''' size minus the margins.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        ' Uses the current in-memory bitmap, so the printout follows the on-screen rotation; with
        ' no image loaded the page prints blank.
        Dim customImage As Image = image
        Dim height As Integer
        Dim width As Integer
        Dim left As Integer
        Dim top As Integer
        For Each source As PaperSource In PrintDocument1.PrinterSettings.PaperSources
            If (source.Kind = PaperSourceKind.AutomaticFeed) Then
                PrintDocument1.DefaultPageSettings.PaperSource = source
                Exit For
            End If
        Next
        For Each size As PaperSize In PrintDocument1.PrinterSettings.PaperSizes
            If (size.Kind = PaperKind.Letter) Then
                PrintDocument1.DefaultPageSettings.PaperSize = size
                Exit For
            End If
        Next

        ' Runs after the Letter search, so A4 wins whenever the printer lists both; Letter stays
        ' only when A4 is absent, and if neither is found the earlier paper size is kept.
        For Each size As PaperSize In PrintDocument1.PrinterSettings.PaperSizes
            If (size.Kind = PaperKind.A4) Then
                PrintDocument1.DefaultPageSettings.PaperSize = size
                Exit For
            End If
        Next


        With PrintDocument1.DefaultPageSettings
            height = .PaperSize.Height - .Margins.Top - .Margins.Bottom
            width = .PaperSize.Width - .Margins.Left - .Margins.Right
            left = .Margins.Left
            top = .Margins.Top
        End With

        ' PaperSize is given in portrait terms, so in landscape the usable width and height are
        ' swapped.
        If PrintDocument1.DefaultPageSettings.Landscape Then
            Dim Temp As Integer = height
            height = width
            width = Temp
        End If

        Dim a4Rectangle As RectangleF = New RectangleF(left, top, width, height)
        If Not customImage Is Nothing Then

            ' The image is scaled only when it overflows, by the smaller of the width and height
            ' ratios. A 1200 x 800 image on A4 is drawn 627 wide and 800 * 627 / 1200 = 418
            ' high. A 600 x 2000 image is drawn 969 high and 600 * 969 / 2000 = 290.7 wide. The
            ' "/" operator divides in floating point, so the ratios are not truncated.
            If customImage.Width > width Or customImage.Height > height Then
                Dim drawWidth, drawHeight As Single
                Dim scale As Double = Math.Min(width / customImage.Width, height / customImage.Height)
                drawWidth = customImage.Width * scale
                drawHeight = customImage.Height * scale
                e.Graphics.DrawImage(customImage, left, top, drawWidth, drawHeight)
            Else
                ' An image that fits is drawn from the top-left margin corner without scaling.
                e.Graphics.DrawImage(customImage, left, top)
            End If
        End If


        ' Only one page is ever printed.
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Assigning the document to the dialog lets the printer the user picks go into
    ''' PrintDocument1's settings before Print raises PrintPage; cancelling prints nothing.
    ''' </summary>
    Private Sub PrintImageItem(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim pdi As New PrintDialog
        pdi.Document = Me.PrintDocument1
        Dim results As DialogResult = pdi.ShowDialog()


        If (results = System.Windows.Forms.DialogResult.OK) Then
            Me.PrintDocument1.Print()
        End If
    End Sub

    Private Sub printPictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles printPictureBox.Click
        PrintImageItem(sender, e)

    End Sub
End Class

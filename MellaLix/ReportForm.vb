Imports System.IO
Imports System.Text
Imports ElvaRia.Data.Local

''' <summary>
''' Tools > Create PDF: a PDF list of the library content, one section per checked category with the
''' titles of its records. The library data come from the owner's DirectLibraryDataSource service.
''' </summary>
Public Class ReportForm
    Inherits Form

    Private ReadOnly categoryList As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
    Private ReadOnly titleBox As New TextBox With {.Dock = DockStyle.Top, .Text = "ElvaRia Library content"}
    Private ReadOnly createButton As New Button With {.Text = "Create PDF...", .Dock = DockStyle.Right, .Width = 110}
    Private ReadOnly closeButton As New Button With {.Text = "Close", .Dock = DockStyle.Right, .Width = 80, .DialogResult = DialogResult.Cancel}
    Private ReadOnly allButton As New Button With {.Text = "Select all", .Dock = DockStyle.Left, .Width = 90}
    Private dataSource As DirectLibraryDataSource

    Public Sub New()
        Text = "Create PDF content"
        Size = New Size(420, 460)
        StartPosition = FormStartPosition.CenterParent
        Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 32, .Padding = New Padding(4)}
        buttons.Controls.Add(createButton)
        buttons.Controls.Add(closeButton)
        buttons.Controls.Add(allButton)
        Dim titleLabel As New Label With {.Dock = DockStyle.Top, .Text = "Report title:", .Height = 18}
        Dim listLabel As New Label With {.Dock = DockStyle.Top, .Text = "Categories to list:", .Height = 18}
        Controls.Add(categoryList)
        Controls.Add(listLabel)
        Controls.Add(titleBox)
        Controls.Add(titleLabel)
        Controls.Add(buttons)
        CancelButton = closeButton
        AddHandler createButton.Click, AddressOf CreateButton_Click
        AddHandler allButton.Click, Sub()
                                        For i As Integer = 0 To categoryList.Items.Count - 1
                                            categoryList.SetItemChecked(i, True)
                                        Next
                                    End Sub
    End Sub

    Private Class CategoryItem
        Public Property Id As Integer
        Public Property Title As String
        Public Overrides Function ToString() As String
            Return Title
        End Function
    End Class

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Try
            Dim provider As IServiceProvider = TryCast(Owner, IServiceProvider)
            If provider IsNot Nothing Then dataSource = TryCast(provider.GetService(GetType(DirectLibraryDataSource)), DirectLibraryDataSource)
            If dataSource Is Nothing Then Throw New InvalidOperationException("The library data source is not available.")
            dataSource.LoadCategoryContent()
            dataSource.LoadRecordBriefContent()
            For Each row In dataSource.RawDataOfSource.CV_Categories.OrderBy(Function(r) r.CategoryTitle)
                categoryList.Items.Add(New CategoryItem With {.Id = row.ID, .Title = row.CategoryTitle})
            Next
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while loading the library for the PDF report.", "{6E1B7C44-2D5A-4F0E-8B3C-9A7D1E5F2C60}")
            MessageBox.Show(Me, "The library content could not be read: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            createButton.Enabled = False
        End Try
    End Sub

    Private Sub CreateButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        If categoryList.CheckedItems.Count = 0 Then
            MessageBox.Show(Me, "Please check at least one category.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Using dialog As New SaveFileDialog With {.Filter = "PDF files (*.pdf)|*.pdf", .FileName = "LibraryContent.pdf"}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                Dim lines As New List(Of String)
                For Each item As CategoryItem In categoryList.CheckedItems
                    lines.Add("#" & item.Title)
                    Dim id As Integer = item.Id
                    For Each record In dataSource.RawDataOfSource.CV_Videos.Where(Function(r) Not r.IsNull("CategoryID") AndAlso r.CategoryID = id).OrderBy(Function(r) r.VideoTitle)
                        lines.Add("    " & If(record.IsNull("VideoTitle"), String.Empty, record.VideoTitle))
                    Next
                    lines.Add(String.Empty)
                Next
                File.WriteAllBytes(dialog.FileName, BuildPdf(titleBox.Text, lines))
                MessageBox.Show(Me, "The PDF was created: " & dialog.FileName, Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while writing the PDF report.", "{0A5D2E93-7C61-4B8F-A2E4-3F9C1D6B8E71}")
                MessageBox.Show(Me, "The PDF could not be written: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A plain PDF 1.4 document (A4, Helvetica): the title, then the lines, 48 to a page. Lines starting
    ''' with '#' are headings (bold). Text outside Latin-1 is written as '?'.
    ''' </summary>
    Friend Shared Function BuildPdf(ByVal title As String, ByVal lines As IList(Of String)) As Byte()
        Const LinesPerPage As Integer = 48
        Dim pages As New List(Of List(Of String))
        Dim current As New List(Of String) From {"#" & title, String.Empty}
        For Each line In lines
            If current.Count >= LinesPerPage Then
                pages.Add(current)
                current = New List(Of String)
            End If
            current.Add(line)
        Next
        pages.Add(current)

        Dim latin1 As Encoding = Encoding.GetEncoding("ISO-8859-1")
        Dim objects As New List(Of String)
        ' 1 catalog, 2 pages, 3 font, 4 bold font, then (page, content) pairs
        Dim kids As New StringBuilder()
        For i As Integer = 0 To pages.Count - 1
            kids.AppendFormat("{0} 0 R ", 5 + i * 2)
        Next
        objects.Add("<< /Type /Catalog /Pages 2 0 R >>")
        objects.Add(String.Format("<< /Type /Pages /Kids [{0}] /Count {1} >>", kids.ToString().Trim(), pages.Count))
        objects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>")
        objects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica-Bold /Encoding /WinAnsiEncoding >>")
        For i As Integer = 0 To pages.Count - 1
            Dim content As New StringBuilder("BT" & vbLf)
            Dim y As Integer = 800
            For Each line In pages(i)
                Dim heading As Boolean = line.StartsWith("#")
                Dim text As String = If(heading, line.Substring(1), line)
                content.AppendFormat("/{0} {1} Tf 1 0 0 1 50 {2} Tm ({3}) Tj" & vbLf, If(heading, "F2", "F1"), If(heading, 13, 11), y, Escape(text))
                y -= 16
            Next
            content.Append("ET")
            objects.Add(String.Format("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R /F2 4 0 R >> >> /Contents {0} 0 R >>", 6 + i * 2))
            Dim stream As String = content.ToString()
            objects.Add(String.Format("<< /Length {0} >>" & vbLf & "stream" & vbLf & "{1}" & vbLf & "endstream", latin1.GetByteCount(stream), stream))
        Next

        Using output As New MemoryStream()
            Dim offsets As New List(Of Long)
            Dim write = Sub(s As String)
                            Dim bytes = latin1.GetBytes(s)
                            output.Write(bytes, 0, bytes.Length)
                        End Sub
            write("%PDF-1.4" & vbLf)
            For i As Integer = 0 To objects.Count - 1
                offsets.Add(output.Position)
                write(String.Format("{0} 0 obj" & vbLf & "{1}" & vbLf & "endobj" & vbLf, i + 1, objects(i)))
            Next
            Dim xref As Long = output.Position
            Dim table As New StringBuilder()
            table.AppendFormat("xref" & vbLf & "0 {0}" & vbLf & "0000000000 65535 f " & vbLf, objects.Count + 1)
            For Each offset In offsets
                table.AppendFormat("{0:0000000000} 00000 n " & vbLf, offset)
            Next
            table.AppendFormat("trailer" & vbLf & "<< /Size {0} /Root 1 0 R >>" & vbLf & "startxref" & vbLf & "{1}" & vbLf & "%%EOF" & vbLf, objects.Count + 1, xref)
            write(table.ToString())
            Return output.ToArray()
        End Using
    End Function

    Private Shared Function Escape(ByVal text As String) As String
        Dim result As New StringBuilder()
        For Each c As Char In If(text, String.Empty)
            Select Case c
                Case "\"c, "("c, ")"c
                    result.Append("\"c).Append(c)
                Case Else
                    result.Append(If(AscW(c) < 32 OrElse AscW(c) > 255, "?"c, c))
            End Select
        Next
        Return result.ToString()
    End Function

End Class

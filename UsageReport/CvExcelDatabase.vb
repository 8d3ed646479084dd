Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.SS
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util

''' <summary>
''' The report workbook (.xls) used like a small database: each named range of the template is a
''' table whose columns are numbered from 1 (F1, F2, ...), with a header row when HasHeaderRow.
''' A row is picked by the marker text it holds and filled in place; a row given without a marker
''' is added below the range, which grows to take it. The workbook is written back when the
''' connection closes.
''' </summary>
Friend Class CvExcelDatabase
    Implements IDisposable

    Private ReadOnly excelFilePath As String
    Private workbook As HSSFWorkbook
    Private workbookChanged As Boolean
    Private ReadOnly formatter As New DataFormatter(Globalization.CultureInfo.InvariantCulture)

    Public Sub New(ByVal filePath As String)
        excelFilePath = filePath
    End Sub

    ''' <summary>
    ''' True when the first row of each range holds column names rather than data.
    ''' </summary>
    Public Property HasHeaderRow As Boolean = True

    Public Sub OpenExcelConnection()
        Using stream As New FileStream(excelFilePath, FileMode.Open, FileAccess.Read, FileShare.Read)
            workbook = New HSSFWorkbook(stream)
        End Using
        workbookChanged = False
    End Sub

    Public Sub CloseExcelConnection()
        If workbook Is Nothing Then Return
        Try
            If workbookChanged Then
                Using stream As New FileStream(excelFilePath, FileMode.Create, FileAccess.Write)
                    workbook.Write(stream)
                End Using
            End If
        Finally
            workbook.Close()
            workbook = Nothing
            workbookChanged = False
        End Try
    End Sub

    ''' <summary>
    ''' In the row of the range whose column selectCell.ColumnNumber holds selectCell.Content, puts
    ''' dataCell.Content into column dataCell.ColumnNumber. No matching row changes nothing.
    ''' </summary>
    Public Sub SaveStatisticsInfo(ByVal rangeName As String, ByVal selectCell As CvExcelCellContent, ByVal dataCell As CvExcelCellContent)
        Dim range = OpenRange(rangeName)
        Dim row = FindRow(range, selectCell.ColumnNumber, selectCell.Content)
        If row IsNot Nothing Then
            SetCellValue(row, range.Column(dataCell.ColumnNumber), dataCell.Content)
        End If
    End Sub

    ''' <summary>
    ''' Writes a title and its access count into the first two columns: over the row whose title
    ''' is selectCell.Title, or, with no selectCell, as a new row below the range.
    ''' </summary>
    Public Sub SaveStatisticsInfo(ByVal rangeName As String, ByVal selectCell As CvExcelStatisticsCells, ByVal dataCell As CvExcelStatisticsCells)
        Dim range = OpenRange(rangeName)
        Dim row As IRow
        If selectCell IsNot Nothing Then
            row = FindRow(range, 1, selectCell.Title)
            If row Is Nothing Then Return
        Else
            row = AppendRow(range)
        End If
        SetCellValue(row, range.Column(1), dataCell.Title)
        SetCellValue(row, range.Column(2), dataCell.AccessCount)
    End Sub

    ''' <summary>
    ''' Adds one row per request: type, record, domain, user, machine, date, time.
    ''' </summary>
    Public Sub SaveDetailsRequestInfo(ByVal rangeName As String, ByVal requests As List(Of CvDetailRequest))
        Dim range = OpenRange(rangeName)
        For Each request In requests
            AppendRequestRow(range, request, request.RecordID)
        Next
    End Sub

    ''' <summary>
    ''' Adds one row per request: type, file name, domain, user, machine, date, time.
    ''' </summary>
    Public Sub SaveBinaryRequestInfo(ByVal rangeName As String, ByVal requests As List(Of CvBinaryRequest))
        Dim range = OpenRange(rangeName)
        For Each request In requests
            AppendRequestRow(range, request, If(request.BinaryFile Is Nothing, String.Empty, request.BinaryFile.ID & request.BinaryFile.Extension))
        Next
    End Sub

    ''' <summary>
    ''' Adds one row per request: type, domain, user, machine, date, time.
    ''' </summary>
    Public Sub SaveSearchRequestInfo(ByVal rangeName As String, ByVal requests As List(Of CvSearchRequest))
        Dim range = OpenRange(rangeName)
        For Each request In requests
            AppendRequestRow(range, request)
        Next
    End Sub

    Private Sub AppendRequestRow(ByVal range As NamedRange, ByVal request As CvRequest, ByVal ParamArray subject() As Object)
        Dim values As New List(Of Object) From {request.Command}
        values.AddRange(subject)
        Dim client = If(request.ClientDetails, New CvClientDetails())
        values.AddRange({client.Domain, client.User, client.Machine, request.RequestDate.ToShortDateString(), request.RequestTime.ToShortTimeString()})
        Dim row = AppendRow(range)
        For index As Integer = 0 To values.Count - 1
            SetCellValue(row, range.Column(index + 1), values(index))
        Next
    End Sub

#Region "Ranges"

    ''' <summary>
    ''' A named range: its sheet, its area and the name that defines it.
    ''' </summary>
    Private Class NamedRange
        Public Property Name As IName
        Public Property Sheet As ISheet
        Public Property Area As AreaReference
        Public Property FirstDataRow As Integer

        Public ReadOnly Property Column(ByVal columnNumber As Integer) As Integer
            Get
                Return Area.FirstCell.Col + columnNumber - 1
            End Get
        End Property
    End Class

    Private Function OpenRange(ByVal rangeName As String) As NamedRange
        If workbook Is Nothing Then
            Throw New InvalidOperationException("The Excel connection is not open.")
        End If
        Dim name = workbook.GetName(rangeName)
        If name Is Nothing Then
            Throw New ArgumentException(String.Format("The report template has no range named {0}.", rangeName))
        End If
        Dim area As New AreaReference(name.RefersToFormula, SpreadsheetVersion.EXCEL97)
        Return New NamedRange With {.Name = name, .Sheet = workbook.GetSheet(name.SheetName), .Area = area,
                                    .FirstDataRow = area.FirstCell.Row + If(HasHeaderRow, 1, 0)}
    End Function

    Private Function FindRow(ByVal range As NamedRange, ByVal columnNumber As Integer, ByVal content As String) As IRow
        For rowIndex As Integer = range.FirstDataRow To range.Area.LastCell.Row
            Dim row = range.Sheet.GetRow(rowIndex)
            If row Is Nothing Then Continue For
            Dim cell = row.GetCell(range.Column(columnNumber))
            If cell IsNot Nothing AndAlso String.Equals(formatter.FormatCellValue(cell), content) Then
                Return row
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Opens a row straight below the range (moving anything below it down), styled like the
    ''' range's last row, and stretches the range over it.
    ''' </summary>
    Private Function AppendRow(ByVal range As NamedRange) As IRow
        Dim lastRowIndex = range.Area.LastCell.Row
        Dim newRowIndex = lastRowIndex + 1
        If newRowIndex <= range.Sheet.LastRowNum Then
            range.Sheet.ShiftRows(newRowIndex, range.Sheet.LastRowNum, 1)
        End If
        Dim newRow = range.Sheet.CreateRow(newRowIndex)
        Dim lastRow = range.Sheet.GetRow(lastRowIndex)
        If lastRow IsNot Nothing Then
            For column As Integer = range.Area.FirstCell.Col To range.Area.LastCell.Col
                Dim styleCell = lastRow.GetCell(column)
                If styleCell IsNot Nothing Then newRow.CreateCell(column).CellStyle = styleCell.CellStyle
            Next
        End If
        Dim grown As New AreaReference(range.Area.FirstCell, New CellReference(newRowIndex, range.Area.LastCell.Col, True, True), SpreadsheetVersion.EXCEL97)
        range.Name.RefersToFormula = String.Format("'{0}'!{1}", range.Sheet.SheetName, grown.FormatAsString().Split("!"c).Last())
        range.Area = grown
        workbookChanged = True
        Return newRow
    End Function

    ''' <summary>
    ''' Numbers go in as numbers, everything else as text.
    ''' </summary>
    Private Sub SetCellValue(ByVal row As IRow, ByVal column As Integer, ByVal value As Object)
        Dim cell = If(row.GetCell(column), row.CreateCell(column))
        Dim number As Double
        If value Is Nothing Then
            cell.SetCellValue(String.Empty)
        ElseIf TypeOf value IsNot String AndAlso TypeOf value IsNot Date AndAlso Double.TryParse(value.ToString(), number) Then
            cell.SetCellValue(number)
        ElseIf TypeOf value Is String AndAlso Double.TryParse(CStr(value), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, number) Then
            cell.SetCellValue(number)
        Else
            cell.SetCellValue(value.ToString())
        End If
        workbookChanged = True
    End Sub

#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseExcelConnection()
    End Sub
End Class

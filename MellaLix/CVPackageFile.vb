Imports System.IO
Imports System.Text

''' <summary>
''' A package file (.clk, as FenviNor's ClkReader reads it): the files it carries one after the
''' other, then a footer that starts at the last lone "&gt;" and lists every file as
''' "type|position|name|length" (x = the record XML, v = chapter, r = resource, ...).
''' </summary>
Public Class CVPackageFile

    Private Const FOOTER_SEARCH_LENGTH As Integer = 1024 * 1024
    Private Const COPY_BUFFER_SIZE As Integer = 64 * 1024

    Private ReadOnly parentProvider As IServiceProvider
    Private ReadOnly files As New List(Of CVPackagedFileInfo)
    Private packagePath As String
    Private stopping As Boolean

    Public Sub New(ByVal parentProvider As IServiceProvider)
        Me.parentProvider = parentProvider
    End Sub

    ''' <summary>Reads the package's file list from its footer.</summary>
    Public Sub LoadFile(ByVal filePath As String)
        packagePath = filePath
        files.Clear()
        Using stream As FileStream = File.OpenRead(filePath)
            Dim tailLength As Integer = CInt(Math.Min(stream.Length, FOOTER_SEARCH_LENGTH))
            Dim tail(tailLength - 1) As Byte
            stream.Seek(-tailLength, SeekOrigin.End)
            stream.Read(tail, 0, tailLength)

            Dim footerStart As Integer = -1
            For index As Integer = tail.Length - 1 To 0 Step -1
                If tail(index) = AscW(">"c) AndAlso Not (index >= 1 AndAlso tail(index - 1) = AscW(">"c)) AndAlso Not (index >= 2 AndAlso tail(index - 2) = AscW(">"c)) Then
                    footerStart = index + 1
                    Exit For
                End If
            Next
            If footerStart < 0 Then Throw New InvalidDataException(String.Format("The package {0} has no file list.", filePath))

            Dim footer As String = Encoding.UTF8.GetString(tail, footerStart, tail.Length - footerStart).Trim("."c, "|"c)
            Dim values As String() = footer.Split("|"c)
            For index As Integer = 0 To values.Length - 4 Step 4
                files.Add(New CVPackagedFileInfo With {
                    .Type = values(index).Trim(),
                    .Position = Long.Parse(values(index + 1)),
                    .Name = values(index + 2),
                    .Length = Long.Parse(values(index + 3))})
            Next
        End Using
    End Sub

    ''' <summary>The record XML the package carries (item type "x").</summary>
    Public Function GetXMLFile() As Stream
        Dim xmlInfo As CVPackagedFileInfo = files.FirstOrDefault(Function(f) String.Equals(f.Type, "x", StringComparison.OrdinalIgnoreCase))
        If xmlInfo Is Nothing Then Throw New InvalidDataException(String.Format("The package {0} holds no record information.", packagePath))
        Dim data(CInt(xmlInfo.Length) - 1) As Byte
        Using stream As FileStream = File.OpenRead(packagePath)
            stream.Seek(xmlInfo.Position, SeekOrigin.Begin)
            stream.Read(data, 0, data.Length)
        End Using
        Return New MemoryStream(data)
    End Function

    Public Function FindFile(ByVal fileName As String) As CVPackagedFileInfo
        Return files.FirstOrDefault(Function(f) String.Equals(f.Name, fileName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Writes one carried file to targetPath; displayer (Progress 0..1, Message) follows the copy when given.</summary>
    Public Sub Copy(ByVal fileName As String, ByVal targetPath As String, ByVal displayer As Object)
        CopyWithDisplayer(fileName, targetPath, displayer, Path.GetFileNameWithoutExtension(fileName))
    End Sub

    Public Sub CopyWithDisplayer(ByVal fileName As String, ByVal targetPath As String, ByVal displayer As Object, ByVal title As String)
        Dim info As CVPackagedFileInfo = FindFile(fileName)
        If info Is Nothing Then Throw New FileNotFoundException(String.Format("The package does not hold {0}.", fileName), fileName)
        stopping = False
        Using source As FileStream = File.OpenRead(packagePath), target As FileStream = File.Create(targetPath)
            source.Seek(info.Position, SeekOrigin.Begin)
            Dim buffer(COPY_BUFFER_SIZE - 1) As Byte
            Dim remaining As Long = info.Length
            While remaining > 0
                If stopping Then Throw New OperationCanceledException("The package import was stopped.")
                Dim read As Integer = source.Read(buffer, 0, CInt(Math.Min(buffer.Length, remaining)))
                If read <= 0 Then Throw New EndOfStreamException(String.Format("The package ends inside {0}.", fileName))
                target.Write(buffer, 0, read)
                remaining -= read
                If displayer IsNot Nothing AndAlso info.Length > 0 Then
                    displayer.Progress = (info.Length - remaining) / info.Length
                    If Not String.IsNullOrEmpty(title) Then displayer.Message = String.Format("Saving {0}... {1}%", title, CInt(displayer.Progress * 100))
                End If
            End While
        End Using
    End Sub

    ''' <summary>Stops a copy in progress (it ends with OperationCanceledException).</summary>
    Public Sub StopTranscoding()
        stopping = True
    End Sub

End Class

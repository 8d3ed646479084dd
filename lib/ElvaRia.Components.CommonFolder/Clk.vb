Imports System.IO
Imports System.Xml.Linq

Namespace ElvaRia.Components.CommonFolder

    ''' <summary>
    ''' The package description (.clk XML) kept in a package's working folder: the package's
    ''' details and its chapters, whose paths are relative to the folder of the .clk file.
    ''' BaseUrl is the path the package was loaded from; callers set it after LoadXml.
    ''' </summary>
    Partial Public Class CLK

        Public Property BaseUrl As String
        Public Property Title As String
        Public ReadOnly Property Chapters As New List(Of CLKChapter)

        ''' <summary>
        ''' Reads a package description written as
        ''' &lt;CLK&gt;&lt;Title/&gt;&lt;Chapters&gt;&lt;Chapter&gt;&lt;Title/&gt;&lt;Path/&gt;&lt;Checksum/&gt;&lt;/Chapter&gt;...&lt;/Chapters&gt;&lt;/CLK&gt;.
        ''' </summary>
        Public Shared Function LoadXml(ByVal path As String) As CLK
            Dim root As XElement = XDocument.Load(path).Root
            Dim result As New CLK()
            result.Title = CStr(root.Element("Title"))
            Dim chaptersElement As XElement = root.Element("Chapters")
            If chaptersElement IsNot Nothing Then
                For Each chapterElement As XElement In chaptersElement.Elements("Chapter")
                    result.Chapters.Add(New CLKChapter() With {
                        .Title = CStr(chapterElement.Element("Title")),
                        .Path = CStr(chapterElement.Element("Path")),
                        .Checksum = CStr(chapterElement.Element("Checksum"))})
                Next
            End If
            ReadDetails(root, result)
            Return result
        End Function

    End Class

    ''' <summary>
    ''' One chapter of a package: its title, its file path relative to the package folder and
    ''' the checksum that identifies it.
    ''' </summary>
    Partial Public Class CLKChapter
        Inherits CLKFileItem
    End Class

End Namespace

Imports System.IO
Imports System.Xml.Linq

Namespace ElvaRia.Components.CommonFolder

    ''' <summary>
    ''' A shared (working) folder shown under the library tree's root folder node: its packages
    ''' are .clk descriptions kept below Path.
    ''' </summary>
    Public Interface IFolder
        ReadOnly Property Name As String
        ReadOnly Property Path As String
        ReadOnly Property IsEnabled As Boolean
    End Interface

    ''' <summary>
    ''' The details of a working package beyond its title and chapters (see Clk.vb), its resource
    ''' files, and Save, which gives the XML that LoadXml reads back.
    ''' </summary>
    Partial Public Class CLK

        ''' <summary>Object type values as the library database stores them (CV_Videos.ObjectTypeID).</summary>
        Public Enum ObjectTypeID
            Video = 1
            Audio = 3
            ImageCollection = 4
            LearningObject = 5
            Podcast = 6
        End Enum

        Public Enum OBJECT_TYPE
            VIDEO = ObjectTypeID.Video
            AUDIO = ObjectTypeID.Audio
            IMAGE_COLLECTION = ObjectTypeID.ImageCollection
            LEARNING_OBJECT = ObjectTypeID.LearningObject
            PODCAST = ObjectTypeID.Podcast
        End Enum

        Public Property ObjectTypeValue As Integer = ObjectTypeID.Video
        Public Property Description As String
        Public Property Duration As String
        Public Property Year As String
        Public Property Producer As String
        Public Property Publisher As String
        Public Property Distributor As String
        Public Property Source As String
        Public Property ItemCode As String
        Public Property Series As String
        Public Property Tags As String
        ''' <summary>Intended audience: the sum of the minimum and maximum level indexes.</summary>
        Public Property Audience As Integer
        Public Property Rating As Integer
        Public Property BroadcastDate As Date?
        ''' <summary>Cover image path, relative to the folder of the .clk file.</summary>
        Public Property CoverImage As String
        ''' <summary>1 = screening rights, 0 = none.</summary>
        Public Property Attributes As Integer
        Public Property ProtectedValue As Integer
        Public Property ProtectedKey As String
        Public Property IsExportable As Integer = 1
        ''' <summary>9138 marks a package whose item code came from the library and may not be edited.</summary>
        Public Property LocalRefFactor As Integer
        ''' <summary>The library record this package was imported as (0 = not imported).</summary>
        Public Property ImportedRecordId As Integer
        Public ReadOnly Property Resources As New List(Of CLKFileItem)

        ''' <summary>The package as XML: save it with .Save(BaseUrl, options).</summary>
        Public Function Save() As XDocument
            Dim root As New XElement("CLK",
                New XElement("Title", If(Title, String.Empty)),
                New XElement("ObjectTypeID", ObjectTypeValue),
                New XElement("Description", If(Description, String.Empty)),
                New XElement("Duration", If(Duration, String.Empty)),
                New XElement("Year", If(Year, String.Empty)),
                New XElement("Producer", If(Producer, String.Empty)),
                New XElement("Publisher", If(Publisher, String.Empty)),
                New XElement("Distributor", If(Distributor, String.Empty)),
                New XElement("Source", If(Source, String.Empty)),
                New XElement("ItemCode", If(ItemCode, String.Empty)),
                New XElement("Series", If(Series, String.Empty)),
                New XElement("Tags", If(Tags, String.Empty)),
                New XElement("Audience", Audience),
                New XElement("Rating", Rating),
                New XElement("BroadcastDate", If(BroadcastDate.HasValue, BroadcastDate.Value.ToString("yyyy-MM-dd"), String.Empty)),
                New XElement("CoverImage", If(CoverImage, String.Empty)),
                New XElement("Attributes", Attributes),
                New XElement("ProtectedValue", ProtectedValue),
                New XElement("ProtectedKey", If(ProtectedKey, String.Empty)),
                New XElement("IsExportable", IsExportable),
                New XElement("LocalRefFactor", LocalRefFactor),
                New XElement("ImportedRecordId", ImportedRecordId))
            Dim chaptersElement As New XElement("Chapters")
            For Each chapter As CLKChapter In Chapters
                chaptersElement.Add(New XElement("Chapter",
                    New XElement("Title", If(chapter.Title, String.Empty)),
                    New XElement("Path", If(chapter.Path, String.Empty)),
                    New XElement("Checksum", If(chapter.Checksum, String.Empty)),
                    New XElement("Duration", chapter.Duration)))
            Next
            root.Add(chaptersElement)
            Dim resourcesElement As New XElement("Resources")
            For Each resource As CLKFileItem In Resources
                resourcesElement.Add(New XElement("Resource",
                    New XElement("Title", If(resource.Title, String.Empty)),
                    New XElement("Path", If(resource.Path, String.Empty)),
                    New XElement("Checksum", If(resource.Checksum, String.Empty))))
            Next
            root.Add(resourcesElement)
            Return New XDocument(root)
        End Function

        ''' <summary>Reads what Save writes beyond the title and the chapters' title, path and checksum.</summary>
        Private Shared Sub ReadDetails(ByVal root As XElement, ByVal result As CLK)
            result.ObjectTypeValue = ReadInteger(root, "ObjectTypeID", ObjectTypeID.Video)
            result.Description = CStr(root.Element("Description"))
            result.Duration = CStr(root.Element("Duration"))
            result.Year = CStr(root.Element("Year"))
            result.Producer = CStr(root.Element("Producer"))
            result.Publisher = CStr(root.Element("Publisher"))
            result.Distributor = CStr(root.Element("Distributor"))
            result.Source = CStr(root.Element("Source"))
            result.ItemCode = CStr(root.Element("ItemCode"))
            result.Series = CStr(root.Element("Series"))
            result.Tags = CStr(root.Element("Tags"))
            result.Audience = ReadInteger(root, "Audience", 0)
            result.Rating = ReadInteger(root, "Rating", 0)
            Dim broadcast As Date
            If Date.TryParse(CStr(root.Element("BroadcastDate")), broadcast) Then result.BroadcastDate = broadcast
            result.CoverImage = CStr(root.Element("CoverImage"))
            result.Attributes = ReadInteger(root, "Attributes", 0)
            result.ProtectedValue = ReadInteger(root, "ProtectedValue", 0)
            result.ProtectedKey = CStr(root.Element("ProtectedKey"))
            result.IsExportable = ReadInteger(root, "IsExportable", 1)
            result.LocalRefFactor = ReadInteger(root, "LocalRefFactor", 0)
            result.ImportedRecordId = ReadInteger(root, "ImportedRecordId", 0)
            Dim chapterElements As List(Of XElement) = If(root.Element("Chapters")?.Elements("Chapter").ToList(), New List(Of XElement))
            For index As Integer = 0 To Math.Min(chapterElements.Count, result.Chapters.Count) - 1
                result.Chapters(index).Duration = ReadInteger(chapterElements(index), "Duration", 0)
            Next
            Dim resourcesElement As XElement = root.Element("Resources")
            If resourcesElement IsNot Nothing Then
                For Each resourceElement As XElement In resourcesElement.Elements("Resource")
                    result.Resources.Add(New CLKFileItem() With {
                        .Title = CStr(resourceElement.Element("Title")),
                        .Path = CStr(resourceElement.Element("Path")),
                        .Checksum = CStr(resourceElement.Element("Checksum"))})
                Next
            End If
        End Sub

        Private Shared Function ReadInteger(ByVal parent As XElement, ByVal name As String, ByVal defaultValue As Integer) As Integer
            Dim value As Integer
            If Integer.TryParse(CStr(parent.Element(name)), value) Then Return value
            Return defaultValue
        End Function

    End Class

    Partial Public Class CLKChapter
        ''' <summary>Length in seconds.</summary>
        Public Property Duration As Integer
    End Class

    ''' <summary>A file of a package (a resource, or the base of a chapter): title, path relative to the .clk folder, checksum.</summary>
    Public Class CLKFileItem
        Public Property Title As String
        Public Property Path As String
        Public Property Checksum As String
    End Class

    ''' <summary>A package (.clk) appeared in a shared folder.</summary>
    Public Class CLKAddedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal folderId As Integer, ByVal fileName As String)
            Me.FolderId = folderId
            Me.FileName = fileName
        End Sub

        Public ReadOnly Property FolderId As Integer
        Public ReadOnly Property FileName As String
    End Class

End Namespace

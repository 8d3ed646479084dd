' Builds the on-disk location of each kind of library file and reports free disk space, through
' shared functions that the verification code calls once per file. Each path is the data
' directory, then a fixed subfolder, then a name made from an ID or a checksum with the file
' extension appended. The controller also hands out an empty XML document whose root element sits
' in the controller's own namespace.
Imports System.Xml
Imports System.IO
Imports System.Management
Imports FenviNor


Namespace DataManagement

Friend Class DataManagementController
    Inherits ProcedureControllerBase

    ''' <summary>
    ''' Chains to the parameterless constructor first, so the designer components exist before the
    ''' container takes the component and disposes it with its other members.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        If (container IsNot Nothing) Then
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally lets the base class dispose even when disposing the designer components
        ' throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Namespace of the root element built by CreateEmptyXmlDocument and of the cv prefix set up in
    ''' LoadXmlDocument.
    ''' </summary>
    Private Const XML_NAMESPACE As String = "www.elvaria2.com"

    Public Shared Function GetCoverImageFileInfo(ByVal binaryDataDirPath As String, ByVal coverImage As CvdvAttachedFile) As FileInfo
        ' The file is named after the owning record's ID, not the attached file's own ID.
        ' binaryDataDirPath and the extension are joined with no separator or dot added, so the
        ' directory must end with a backslash and the extension must carry its dot: D:\Data\ with
        ' record 42 and .jpg gives D:\Data\CoverImages\42.jpg.
        Dim coverImagePath As String = String.Format("{0}{1}{2}{3}", binaryDataDirPath, "CoverImages\", coverImage.Parent.ID, coverImage.FileExtension)
        Return New FileInfo(coverImagePath)
    End Function

    Public Shared Function GetChapterFileInfo(ByVal binaryDataDirPath As String, ByVal recordType As ClkPackage.ObjectType, ByVal chapter As CvdvAttachedFile) As FileInfo
        Dim chapterPath As String = Nothing
        Dim chapterFolderName As String = Nothing

        ' The subfolder is chosen from the record type. For any other type the folder stays
        ' Nothing, which String.Format writes as an empty string, so the file is looked for
        ' directly under the data directory.
        If recordType = ClkPackage.ObjectType.Audio Then
            'audio
            chapterFolderName = "Audio\"
        ElseIf recordType = ClkPackage.ObjectType.ImageCollection Then
            'image collection
            chapterFolderName = "Images\"
        ElseIf recordType = ClkPackage.ObjectType.LearningObject Then
            'learning object
            chapterFolderName = "LearningObjects\"
        ElseIf recordType = ClkPackage.ObjectType.Video Then
            'attached file
            chapterFolderName = "Files\"
        End If

        ' Chapters use their own ID: an audio chapter with ID 7 and extension .mp3 resolves to
        ' Audio\7.mp3 under the data directory.
        chapterPath = String.Format("{0}{1}{2}{3}", binaryDataDirPath, chapterFolderName, chapter.ID, chapter.FileExtension)
        Return New FileInfo(chapterPath)
    End Function

    Public Shared Function GetSubtitleFileInfo(ByVal binaryDataDirPath As String, ByVal subtitle As CvdvVideoSubtitle) As FileInfo
        ' Because subtitle is typed as CvdvVideoSubtitle, Parent here is the shadowed chapter
        ' property, so the file is named after the chapter's ID.
        Dim subtitlePath As String = String.Format("{0}{1}{2}{3}", binaryDataDirPath, "Subtitles\", subtitle.Parent.ID, subtitle.FileExtension)
        Return New FileInfo(subtitlePath)
    End Function

    Public Shared Function GetCachedFileInfo(ByVal binaryDataDirPath As String, ByVal cachedFile As CvdvCachedFile) As FileInfo
        ' Cached media is named from the Checksum of the cached file's Parent, prefixed with CV_,
        ' under Cache\Home\Media.
        Dim cachedFilePath As String = String.Format("{0}Cache\Home\Media\CV_{1}{2}", binaryDataDirPath, cachedFile.Parent.Checksum, cachedFile.FileExtension)
        Return New FileInfo(cachedFilePath)
    End Function

    Public Shared Function GetResourceFileInfo(ByVal binaryDataDirPath As String, ByVal resource As CvdvAttachedFile) As FileInfo
        Dim resourcePath As String = String.Format("{0}{1}{2}{3}", binaryDataDirPath, "Resources\", resource.ID, resource.FileExtension)
        Return New FileInfo(resourcePath)
    End Function

    Public Shared Function GetDiskSpace(ByVal targetDirPath As String) As Long
        Dim diskFreeBytesAvailable As Long = -1
        Try
            ' The first two characters of the path root form the drive name for the WMI query, so
            ' C:\Media\ yields C:. A relative path has an empty root, so Substring throws, and
            ' that lands in the Catch.
            Dim targetDisk As String = Path.GetPathRoot(targetDirPath).Substring(0, 2)
            Dim targetPartition As ManagementObject = New ManagementObject(String.Format("win32_logicaldisk.deviceid=""{0}""", targetDisk))
            targetPartition.Get()
            ' FreeSpace is the Win32_LogicalDisk property holding the bytes free on that logical
            ' disk.
            diskFreeBytesAvailable = Convert.ToInt64(targetPartition("FreeSpace"))
        Catch ex As Exception
            ' Any failure is written to the console and the function returns -1, so callers must
            ' treat a negative result as unknown space.
            Console.WriteLine(ex.ToString())
        End Try
        Return diskFreeBytesAvailable
    End Function

    ''' <summary>
    ''' The public entry point hands out the document built by the private CreateEmptyXmlDocument.
    ''' </summary>
    Public Function CreateXmlDocument() As XmlDocument
        Return CreateEmptyXmlDocument()
    End Function

    Private Function CreateEmptyXmlDocument() As XmlDocument
        Dim xmlDoc As XmlDocument = New XmlDocument()
        ' The declaration is appended first so that it comes before the root. The explicit xmlns
        ' attribute writes the default namespace onto the MissingContent root.
        Dim decl As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", "utf-8", "yes")
        xmlDoc.AppendChild(decl)
        Dim xmlElem As XmlElement = xmlDoc.CreateElement("MissingContent", XML_NAMESPACE)
        xmlElem.SetAttribute("xmlns", XML_NAMESPACE)
        xmlDoc.AppendChild(xmlElem)
        Return xmlDoc
    End Function

    ''' <summary>
    ''' Returns through its ByRef parameters a fresh document and a namespace manager built on that
    ''' document's name table. The manager binds cv to XML_NAMESPACE, so XPath queries against the
    ''' document can name elements as cv:Name.
    ''' </summary>
    Private Sub LoadXmlDocument(ByRef xmlDoc As XmlDocument, ByRef nsMgr As XmlNamespaceManager, ByRef prefix As String)
        xmlDoc = New XmlDocument()
        prefix = "cv"
        nsMgr = New XmlNamespaceManager(xmlDoc.NameTable)
        nsMgr.AddNamespace(prefix, XML_NAMESPACE)
    End Sub

End Class

End Namespace

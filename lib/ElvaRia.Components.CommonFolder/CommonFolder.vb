Imports System.IO
Imports FenviNor

Namespace ElvaRia.Components.CommonFolder

    ''' <summary>
    ''' Receives the progress and messages of a long job, such as an import.
    ''' </summary>
    Public Interface IDisplayer
        Property Progress As Double
        Property Message As String
        Property Status As Integer
    End Interface

    ''' <summary>
    ''' The Media Store's folder in the library share, where downloaded videos are kept. Path is
    ''' the folder's name below the share's "Shared" directory.
    ''' </summary>
    Partial Public NotInheritable Class MediaStoreFolder
        Public Shared ReadOnly Instance As New MediaStoreFolder()

        Private Sub New()
        End Sub

        Public ReadOnly Property Path As String
            Get
                Return "MediaStore"
            End Get
        End Property
    End Class

    Public Class ImportContext
        Public Property BaseName As String
        Public Property BinaryDirPath As String
        Public Property LocalRefFactor As Integer
        Public Property Package As ClkPackage
        Public Property ShareFolderName As String
    End Class

    ''' <summary>
    ''' Copies a package into a folder of its own in the library share, reporting to the
    ''' IDisplayer the service provider holds.
    ''' </summary>
    Public Class ShareDataImporter
        Implements IDisposable

        Private ReadOnly services As IServiceProvider

        Public Sub New(services As IServiceProvider)
            Me.services = services
        End Sub

        ''' <summary>
        ''' The base name of an asset's files: the asset id without the characters a file name
        ''' can't hold, so "{A1-B2}" gives "A1-B2".
        ''' </summary>
        Public Shared Function GetFileName(assetId As String) As String
            Dim invalid = Path.GetInvalidFileNameChars().Concat({"{"c, "}"c}).ToArray()
            Return New String(assetId.Where(Function(c) Not invalid.Contains(c)).ToArray())
        End Function

        ''' <summary>
        ''' Puts the package into the share's folder ShareFolderName (below BinaryDirPath\Shared) as
        ''' the other writers put theirs: in the item's folder BaseName, the catalogue BaseName.xml
        ''' (CLK.Save) beside the folder BaseName of its chapter files (encrypted, as the share keeps
        ''' them), subtitles, cover image and resources. Returns the item's folder.
        ''' </summary>
        Public Function CopyPackageToShare(context As ImportContext) As String
            Dim displayer = CType(services.GetService(GetType(IDisplayer)), IDisplayer)
            Dim destDirPath = Path.Combine(context.BinaryDirPath, "Shared", context.ShareFolderName, context.BaseName)
            Dim filesDirPath = Path.Combine(destDirPath, context.BaseName)
            Directory.CreateDirectory(filesDirPath)

            If displayer IsNot Nothing Then displayer.Message = "Copying " & context.Package.Title & " to the library share."
            ' A package read without its content has no files to write: its videos, subtitles,
            ' images and resources are extracted from the package file first.
            Dim pkg As ClkPackage = context.Package
            Dim attached = pkg.Chapters.Cast(Of ClkPackage.AttachedFile)().Concat(pkg.Audios).Concat(pkg.Chapters.Select(Function(c) c.SubtitleFile)).Concat(pkg.Images).Concat(pkg.Resources).Concat({pkg.CoverImage})
            For Each item In attached.Where(Function(f) f IsNot Nothing AndAlso f.Location > -1 AndAlso String.IsNullOrEmpty(f.Path)).ToList()
                item.Extract()
            Next

            Dim sharedItem As New CLK With {.Title = pkg.Title, .Description = pkg.Description, .Duration = pkg.Duration, .Year = pkg.Year, .Producer = pkg.Producer,
                .Publisher = pkg.Publisher, .Distributor = pkg.Distributor, .Source = pkg.Source, .ItemCode = pkg.Identifier, .Audience = pkg.IntendedAudienceValue,
                .Rating = pkg.AudienceRatingID, .Attributes = pkg.Attributes, .ProtectedValue = pkg.ProtectedValue, .ProtectedKey = pkg.ProtectedKey,
                .IsExportable = If(pkg.IsExportable, 1, 0), .LocalRefFactor = context.LocalRefFactor,
                .ObjectTypeValue = If(pkg.Package_Type = ClkPackage.ObjectType.Audio, CLK.ObjectTypeID.Audio, CLK.ObjectTypeID.Video)}
            ' Files are named as the writers name them: chapters 1.ext, 2.ext, ... (a subtitle takes
            ' its chapter's name), resources by their checksum. Paths are relative to destDirPath.
            Dim copy = Function(source As String, name As String) As String
                           File.Copy(source, Path.Combine(filesDirPath, name), True)
                           Return context.BaseName & "\" & name
                       End Function
            Using calculator As New CvCalculator(), crypto As New CvCrypto()
                Dim number As Integer = 0
                For Each chapter As Object In pkg.Chapters.Cast(Of Object)().Concat(pkg.Audios)
                    number += 1
                    Dim source As String = chapter.Path
                    sharedItem.Chapters.Add(New CLKChapter With {.Title = chapter.Title, .Path = copy(source, number & Path.GetExtension(source)), .Checksum = calculator.MD5CalcFile(source), .Duration = Math.Max(0, CInt(chapter.Time))})
                    crypto.EncryptFile(Path.Combine(filesDirPath, number & Path.GetExtension(source)))
                    If TypeOf chapter Is ClkPackage.Chapter AndAlso chapter.SubtitleFile IsNot Nothing AndAlso File.Exists(chapter.SubtitleFile.Path) Then copy(chapter.SubtitleFile.Path, number & Path.GetExtension(chapter.SubtitleFile.Path))
                Next
                If pkg.CoverImage IsNot Nothing AndAlso File.Exists(pkg.CoverImage.Path) Then sharedItem.CoverImage = copy(pkg.CoverImage.Path, "cover" & Path.GetExtension(pkg.CoverImage.Path))
                For Each resource In pkg.Resources
                    Dim checksum = calculator.MD5CalcFile(resource.Path)
                    sharedItem.Resources.Add(New CLKFileItem With {.Title = resource.Title, .Path = copy(resource.Path, checksum & Path.GetExtension(resource.Path)), .Checksum = checksum})
                Next
            End Using
            ' The catalogue comes last, once its files are all there.
            sharedItem.BaseUrl = Path.Combine(destDirPath, context.BaseName & ".xml")
            sharedItem.Save().Save(sharedItem.BaseUrl)
            If displayer IsNot Nothing Then displayer.Progress = 1

            Return destDirPath
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Components.CommonFolder.Models

    ''' <summary>
    ''' A Media Store video kept in the library share, with the share folders that hold it.
    ''' </summary>
    Public Class AssetInfo
        Public Property CvcId As Integer
        Public Property Id As Guid
        Public Property ItemCode As String
        Public Property ModificationTime As Date
        Public Property Title As String
        Public ReadOnly Property SharedInfo As New List(Of AssetSharedInfo)
    End Class

    Public Class AssetSharedInfo
        Public Property CreationTime As Date
        Public Property Id As String
    End Class

End Namespace

Namespace ElvaRia.Components.CommonFolder.Controllers

    Public Interface IMediaStoreAssetManager
        Sub SaveAssetInfo(info As Models.AssetInfo)
    End Interface

    Public Interface IMediaStoreSharedManager
        Sub SaveSharedInfo(sharedInfo As Models.AssetSharedInfo, info As Models.AssetInfo)
    End Interface

    ''' <summary>
    ''' Keeps the asset records of the Media Store folder as XML: Assets\{id}.xml for each asset,
    ''' and Shared.xml in each share folder naming the asset it holds.
    ''' </summary>
    Public Class MediaStoreAssetManager
        Implements IMediaStoreAssetManager, IMediaStoreSharedManager

        Private ReadOnly folderPath As String

        Public Sub New(folderPath As String)
            Me.folderPath = folderPath
        End Sub

        Public Sub SaveAssetInfo(info As Models.AssetInfo) Implements IMediaStoreAssetManager.SaveAssetInfo
            Dim assetXml = <Asset Id=<%= info.Id %> CvcId=<%= info.CvcId %> ItemCode=<%= If(info.ItemCode, "") %> Title=<%= If(info.Title, "") %> ModificationTime=<%= info.ModificationTime %>>
                               <%= From s In info.SharedInfo Select <Shared Id=<%= s.Id %> CreationTime=<%= s.CreationTime %>/> %>
                           </Asset>
            Dim assetsDir = Path.Combine(folderPath, "Assets")
            Directory.CreateDirectory(assetsDir)
            assetXml.Save(Path.Combine(assetsDir, info.Id.ToString() & ".xml"))
        End Sub

        Public Sub SaveSharedInfo(sharedInfo As Models.AssetSharedInfo, info As Models.AssetInfo) Implements IMediaStoreSharedManager.SaveSharedInfo
            Dim sharedDir = Path.Combine(folderPath, sharedInfo.Id)
            Directory.CreateDirectory(sharedDir)
            Dim sharedXml = <Shared Id=<%= sharedInfo.Id %> CreationTime=<%= sharedInfo.CreationTime %> AssetId=<%= info.Id %>/>
            sharedXml.Save(Path.Combine(sharedDir, "Shared.xml"))
        End Sub
    End Class

    ''' <summary>
    ''' The services the common folder jobs share for the whole process.
    ''' </summary>
    Public Class BasicServiceProvider
        Inherits System.ComponentModel.Design.ServiceContainer

        Public Shared ReadOnly Property BasicService As New BasicServiceProvider()

        Public Overloads Function GetService(Of T)() As T
            Return CType(GetService(GetType(T)), T)
        End Function
    End Class

End Namespace

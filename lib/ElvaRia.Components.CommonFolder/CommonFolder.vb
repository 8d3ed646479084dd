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
    ''' the folder's name below the library's binary data directory.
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
        ''' Writes the package to BinaryDirPath\ShareFolderName\BaseName\BaseName.clk and returns
        ''' that folder.
        ''' </summary>
        Public Function CopyPackageToShare(context As ImportContext) As String
            Dim displayer = CType(services.GetService(GetType(IDisplayer)), IDisplayer)
            Dim destDirPath = Path.Combine(context.BinaryDirPath, context.ShareFolderName, context.BaseName)
            Directory.CreateDirectory(destDirPath)

            If displayer IsNot Nothing Then displayer.Message = "Copying " & context.Package.Title & " to the library share."
            ' A package read without its content has no files to write: its videos, subtitles,
            ' images and resources are extracted from the package file first.
            Dim pkg As ClkPackage = context.Package
            Dim attached = pkg.Chapters.Cast(Of ClkPackage.AttachedFile)().Concat(pkg.Chapters.Select(Function(c) c.SubtitleFile)).Concat(pkg.Images).Concat(pkg.Resources).Concat({pkg.CoverImage})
            For Each item In attached.Where(Function(f) f IsNot Nothing AndAlso f.Location > -1 AndAlso String.IsNullOrEmpty(f.Path)).ToList()
                item.Extract()
            Next
            context.Package.WriteClk(Path.Combine(destDirPath, context.BaseName & ".clk"))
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

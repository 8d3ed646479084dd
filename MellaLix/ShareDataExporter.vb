Imports System.IO
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Data.Local
Imports FenviNor

Namespace Global.ElvaRia.Components.CommonFolder.Controllers

    ''' <summary>
    ''' Imports a working-folder package (the .clk XML of a shared folder, see CommonFolder.CLK) into the
    ''' library as a new record: its details, chapters (audio chapters when ObjectTypeValue is 3), cover image
    ''' and resources. The package's files are copied, so the shared folder keeps them; the copies are taken
    ''' into the library's binary folder by FenviNor's ClkPackage.SaveToLibrary.
    ''' </summary>
    Public Class ShareDataExporter
        Implements IDisposable

        Private ReadOnly services As IServiceProvider
        Private tempDirPath As String

        Public Sub New(ByVal services As IServiceProvider)
            Me.services = services
        End Sub

        ''' <summary>Adds the package under the category; returns the new record ID.</summary>
        Public Function ExportToLibrary(ByVal clk As CLK, ByVal categoryId As Integer, ByVal datasource As DirectLibraryDataSource) As Integer
            If clk Is Nothing Then Throw New ArgumentNullException("clk")
            If datasource Is Nothing Then Throw New ArgumentNullException("datasource")

            Dim binaryDirPath As String = Global.MellaLix.LibraryMain.DataPath
            If String.IsNullOrEmpty(binaryDirPath) Then binaryDirPath = Path.GetDirectoryName(datasource.DatabaseFilePath)
            binaryDirPath = binaryDirPath.TrimEnd(Path.DirectorySeparatorChar, "\"c) & Path.DirectorySeparatorChar
            tempDirPath = Path.Combine(binaryDirPath, "Temp", Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(tempDirPath)

            Dim baseDirPath As String = If(String.IsNullOrEmpty(clk.BaseUrl), String.Empty, Path.GetDirectoryName(clk.BaseUrl))
            Dim isAudio As Boolean = clk.ObjectTypeValue = CLK.ObjectTypeID.Audio

            Using package As New ClkPackage()
                package.Title = clk.Title
                package.Description = clk.Description
                package.Duration = clk.Duration
                package.Year = clk.Year
                package.Producer = clk.Producer
                package.Publisher = clk.Publisher
                package.Distributor = clk.Distributor
                package.Source = clk.Source
                package.Identifier = clk.ItemCode
                package.IntendedAudienceValue = clk.Audience
                package.AudienceRatingID = clk.Rating
                package.Attributes = clk.Attributes
                package.ProtectedValue = clk.ProtectedValue
                package.ProtectedKey = clk.ProtectedKey
                package.IsExportable = clk.IsExportable <> 0
                package.Package_Type = If(isAudio, ClkPackage.ObjectType.Audio, ClkPackage.ObjectType.Video)

                Dim number As Integer = 0
                For Each item As CLKChapter In clk.Chapters
                    number += 1
                    Dim copy As String = CopyToTemp(baseDirPath, item.Path)
                    If isAudio Then
                        package.Audios.Add(New ClkPackage.Audio() With {.Title = item.Title, .Number = number, .Path = copy, .Checksum = item.Checksum})
                    Else
                        package.Chapters.Add(New ClkPackage.Chapter() With {.Title = item.Title, .Number = number, .Path = copy, .Checksum = item.Checksum})
                    End If
                Next

                If Not String.IsNullOrEmpty(clk.CoverImage) Then
                    Dim cover As String = CopyToTemp(baseDirPath, clk.CoverImage)
                    If cover IsNot Nothing Then package.CoverImage = New ClkPackage.AttachedFile() With {.Path = cover}
                End If

                number = 0
                For Each item As CLKFileItem In clk.Resources
                    Dim copy As String = CopyToTemp(baseDirPath, item.Path)
                    If copy Is Nothing Then Continue For
                    number += 1
                    package.Resources.Add(New ClkPackage.Resource() With {.Title = item.Title, .Number = number, .Path = copy})
                Next

                package.SaveToLibrary(categoryId, Nothing, datasource.DatabaseFilePath, binaryDirPath, Global.MellaLix.LibraryMain.LocalCachePath)
                Return package.ID
            End Using
        End Function

        ''' <summary>Copies a package file (relative to the package folder) into the temporary folder; Nothing when it is missing.</summary>
        Private Function CopyToTemp(ByVal baseDirPath As String, ByVal relativePath As String) As String
            If String.IsNullOrEmpty(relativePath) Then Return Nothing
            Dim source As String = If(Path.IsPathRooted(relativePath), relativePath, Path.Combine(baseDirPath, relativePath))
            If Not File.Exists(source) Then Return Nothing
            Dim destination As String = Path.Combine(tempDirPath, Guid.NewGuid().ToString("N") & Path.GetExtension(source))
            File.Copy(source, destination)
            Return destination
        End Function

        ''' <summary>Removes what is left of the temporary copies (SaveToLibrary moves the ones it takes).</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                If tempDirPath IsNot Nothing AndAlso Directory.Exists(tempDirPath) Then Directory.Delete(tempDirPath, True)
            Catch ex As Exception
                ' A locked leftover stays in the Temp folder.
            End Try
            tempDirPath = Nothing
        End Sub

    End Class

End Namespace

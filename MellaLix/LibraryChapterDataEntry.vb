' Chapter entry for a library record that produces a playable file at DataPath. PrepareFile copies
' the chapter's own file when it exists at the chapter's Path. Otherwise it looks for an encrypted
' cached copy keyed by the chapter checksum, copies it, and decrypts it in place. The file is
' marked ready only when one of those two paths runs.
Imports ElvaRia.Upload.Components.Data
Imports ElvaRia.Upload.Components.Controller
Imports FenviNor
Imports ElvaRia.Io

Friend Class LibraryChapterDataEntry
    Inherits ChapterDataEntry


    Private _chapter As FenviNor.ClkPackage.Chapter

    ''' <summary>
    ''' Chapter info
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ChapterInfo() As FenviNor.ClkPackage.Chapter
        Get
            Return Me._chapter
        End Get
    End Property

    ''' <summary>
    ''' A Nothing chapter is rejected here, so _chapter is set for the entry's whole life.
    ''' </summary>
    Public Sub New(ByVal chapter As FenviNor.ClkPackage.Chapter)

        If Not chapter Is Nothing Then
            Me._chapter = chapter
        Else
            Throw New ArgumentException("Chapter info cannot be null.")
        End If

    End Sub

    Public Overrides Sub PrepareFile()

        ' With no chapter or an empty DataPath, nothing is done and FileReady stays False.
        If (Me._chapter IsNot Nothing) AndAlso Not String.IsNullOrEmpty(Me.DataPath) Then

            If IO.File.Exists(Me._chapter.Path) Then

                Me._chapter.CopyTo(Me.DataPath)

            Else

                Dim cacheFilePath As String = Me.GetChapterCachedFilePath()
                If String.IsNullOrEmpty(cacheFilePath) Then
                    ' If no cached copy is found in any location, the method leaves without
                    ' calling the base, so FileReady stays False and a later call can try again.
                    Exit Sub
                End If

                ' The decrypted cache is treated as MP4 whatever extension the temp path had, e.g.
                ' "a\7.abc" becomes "a\7.mp4"; callers must read DataPath again after this call.
                Me.DataPath = IO.Path.ChangeExtension(Me.DataPath, ".mp4")
                Me.CopyAndDecryptCachedFile(cacheFilePath, Me.DataPath)

            End If

            ' 設定不用再準備了
            MyBase.PrepareFile()

        End If

    End Sub

    Private Function GetChapterCachedFilePath() As String

        Dim cacheFilePath As String = Nothing

        ' 1. 先在 Cache 地方找找能否找到
        Dim locationTypes As ElvaRia.Upload.Components.Controller.Database.DataLocations() = [Enum].GetValues(GetType(ElvaRia.Upload.Components.Controller.Database.DataLocations))
        ' Locations are tried in enum order, skipping Invalid, and the first existing file wins.
        For Each locationType In locationTypes
            If locationType <> ElvaRia.Upload.Components.Controller.Database.DataLocations.Invalid Then

                Dim bpath As String = Nothing
                ' The cache root is LocalCachePath when it is set; otherwise it falls back to the
                ' library's DataPath.
                If String.IsNullOrEmpty(LibraryMain.LocalCachePath) Then
                    bpath = FilePathFinder.GetCachedFilePath(LibraryMain.DataPath, Me._chapter.Checksum, locationType)
                Else
                    bpath = FilePathFinder.GetCachedFilePath(LibraryMain.LocalCachePath, Me._chapter.Checksum, locationType)
                End If

                If IO.File.Exists(bpath) Then
                    cacheFilePath = bpath
                    Exit For
                End If

            End If
        Next

        ' Nothing here means no location held a file for this checksum.
        Return cacheFilePath

    End Function

    Private Sub CopyAndDecryptCachedFile(ByVal sourceFilePath As String, ByVal destinationFilePath As String)

        ' 1. Copy the file to local temporary directory
        Using hdlFileCopier As New FenviNor.CvFileCopier()
            hdlFileCopier.CopyFile(sourceFilePath, destinationFilePath, True)
        End Using

        ' 2. Decrypt the file
        If IO.File.Exists(destinationFilePath) Then
            Using hdlCrypto As New FenviNor.CvCrypto()
                hdlCrypto.DecryptFile(destinationFilePath)
            End Using
        End If

    End Sub

End Class

' Gathers the chapters a user picked from a video, makes decrypted working copies of their files,
' finds cached or online sources for them, and records a new merged video in the library.
' GetSelectedChapterIds reads integer tags from selected list items. GetSelectedChapterDetails
' turns those numbers into package chapters sorted by number. The copy functions take files either
' from DataPath\Files or from the local cache paths found by GetChapterLocalCacheFiles, and
' GetChapterFileDownloadLinks picks one online URL per checksum. Each function catches and logs
' its own exceptions, so results must be checked for Nothing, a short list or zero.
Imports ElvaRia
Imports ElvaRia.Data.Local
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Upload.Components.Data
Imports ElvaRia.Upload.Forms
Imports ElvaRia.CvControls.Interfaces
Imports FenviNor
Imports FenviNor.Log
Imports DigitalVideoRecorder
Imports System.IO

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ILibraryTreeView, IServiceProvider

    ''' <summary>
    ''' Retrieves the selected chapters and returns them.
    ''' </summary>
    Private Function GetSelectedChapterDetails(clkPkg As ClkPackage, videoChapterIds As List(Of Integer)) As List(Of ClkPackage.Chapter)
        ' Stays Nothing when the package, its Chapters or the id list is Nothing. An empty list
        ' means valid input with no match.
        Dim selectedChapters As List(Of ClkPackage.Chapter) = Nothing

        Try
            If (clkPkg IsNot Nothing) AndAlso (videoChapterIds IsNot Nothing) AndAlso (clkPkg.Chapters IsNot Nothing) Then
                ' Chapters are matched by their Number, not by position, and ids with no chapter
                ' are dropped. For example, ids {3, 1, 9} against chapters numbered 1 to 4 give
                ' chapters 1 and 3.
                Dim filteredVideoChapters = From videoChapter In clkPkg.Chapters
                                            Where videoChapterIds.Contains(videoChapter.Number)
                                            Select videoChapter
                ' Sorting by Number makes the result independent of the order of the ids. Both
                ' queries are deferred and run only in the For Each below.
                Dim sortedVideoChapters = From videoChapter In filteredVideoChapters
                                          Order By videoChapter.Number
                                          Select videoChapter
                selectedChapters = New List(Of ClkPackage.Chapter)()

                For Each videoChapter As ClkPackage.Chapter In sortedVideoChapters
                    selectedChapters.Add(videoChapter)
                Next
            End If
        Catch ex As Exception
            ' If enumeration throws after the list was created, the partly filled list is returned
            ' rather than Nothing.
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{4759C0F3-EBD8-48BB-899D-20D33CB5E9A7}")
        End Try

        Return selectedChapters
    End Function

    ''' <summary>
    ''' Retrieves the selected chapters and returns them.
    ''' </summary>
    Private Function GetSelectedChapterIds(videoChapters As ListView.SelectedListViewItemCollection) As List(Of Integer)
        ' Nothing only when the collection itself is Nothing or an exception happens before the
        ' list is created.
        Dim selectedChapterIds As List(Of Integer) = Nothing

        Try
            If videoChapters IsNot Nothing Then
                selectedChapterIds = New List(Of Integer)()

                If selectedChapterIds IsNot Nothing Then
                    For Each item As ListViewItem In videoChapters
                        Dim itemNumberObj As Object = item.Tag

                        ' Items whose Tag is not a boxed Integer, such as Nothing or the string
                        ' "3", are skipped, so the result can be shorter than the selection.
                        If (itemNumberObj IsNot Nothing) AndAlso (TypeOf itemNumberObj Is Integer) Then
                            Dim itemNumber As Integer = CInt(itemNumberObj)

                            selectedChapterIds.Add(itemNumber)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' An exception part way through returns the ids gathered so far.
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{53EA48DF-9FD0-42C2-ACA6-4A14BE327D55}")
        End Try

        Return selectedChapterIds
    End Function

    ''' <summary>
    ''' Loads the selected chapter files.
    ''' </summary>
    ''' <param name="videoFileList">The chapter video file information.</param>
    ''' <returns>the file paths</returns>
    Private Function LoadSelectedChapters(videoFileList As List(Of String), progressForm As frmDVRVideoTranscodingProgress) As List(Of String)
        ' Starts empty, so an empty or Nothing input list gives an empty list, while any failure
        ' below gives Nothing.
        Dim selectedChapterFiles As List(Of String) = New List(Of String)()
        Dim sourceFilePath As String = Nothing
        Dim targetFilePath As String = Nothing
        Dim targetPath As String = Nothing

        Try
            If videoFileList IsNot Nothing Then
                Using cvCrypto As CvCrypto = New CvCrypto()
                    ' Working copies go to CommonApplicationData\ElvaRia\VideoEditor, shared by
                    ' every call, so the same file name always maps to the same target path.
                    targetPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                              "ElvaRia\VideoEditor")

                    If Not Directory.Exists(targetPath) Then
                        Directory.CreateDirectory(targetPath)
                    End If

                    For Each videoFile As String In videoFileList
                        ' For example, "ab.clk" reads from DataPath\Files\ab.clk and writes to
                        ' ...\VideoEditor\ab.clk. A rooted name would replace both base folders,
                        ' as Path.Combine does.
                        sourceFilePath = Path.Combine(DataPath, Path.Combine("Files", videoFile))
                        targetFilePath = Path.Combine(targetPath, videoFile)

                        Try
                            CopyFileWithProgressUpdate(sourceFilePath, targetFilePath, True, progressForm)
                        Catch ex As Exception
                            ' All-or-nothing: one failed copy discards the whole result.
                            ' Callers must treat Nothing as failure and an empty list as "no
                            ' files given". The decrypted copies made so far are deleted.
                            selectedChapterFiles.ForEach(AddressOf File.Delete)
                            selectedChapterFiles = Nothing
                            LoggerManager(Of GeneralLogger).RecordMessage(ex, String.Format("Failed to copy chapter file from {0} to {1}", sourceFilePath, targetFilePath), "{B8DE6BCA-626B-497C-BAC9-1F17A372704E}")
                            Exit For
                        End Try

                        ' Existence is checked because the copy can end without throwing yet
                        ' produce no file. Decryption runs on the copy's path only, not on the
                        ' source.
                        If File.Exists(targetFilePath) Then
                            If cvCrypto IsNot Nothing Then
                                cvCrypto.DecryptFile(targetFilePath)
                            End If

                            selectedChapterFiles.Add(targetFilePath)
                        Else
                            ' Mirrors the catch above: copies already added are deleted and
                            ' Nothing marks the whole batch as failed.
                            selectedChapterFiles.ForEach(AddressOf File.Delete)
                            selectedChapterFiles = Nothing
                            LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("Unable to copy the file from {0} to {1}. Please ensure sufficient file access permission is granted for the current user.", sourceFilePath, targetFilePath), "{C048E7CB-4AD0-437C-8BB8-95283CF72316}")
                            Exit For
                        End If
                    Next
                End Using
            End If
        Catch ex As Exception
            ' Covers failures outside the per-file steps, such as creating the folder or the
            ' CvCrypto object. Any copies made before that point are not deleted here.
            selectedChapterFiles = Nothing
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{87C331F6-AC4F-4518-9531-3703D1F16BF5}")
        End Try

        Return selectedChapterFiles
    End Function

    ''' <summary>
    ''' Variant for the local cache. The caller picks the target folder, each cached file is copied
    ''' as &lt;base name&gt;.mp4 and decrypted there, and errors are shown in message boxes. Copies
    ''' made before a failure are left on disk.
    ''' </summary>
    Private Function LoadSelectedChaptersFromLocalCache(targetDirPath As String, videoLocalCacheFileList As List(Of String), progressForm As frmDVRVideoTranscodingProgress) As List(Of String)
        Dim selectedChapterFiles As List(Of String) = New List(Of String)()
        Dim targetFilePath As String = Nothing
        Dim cvCrypto As CvCrypto = Nothing

        Try
            ' A Nothing or empty target folder returns Nothing before any copying. A Nothing file
            ' list returns an empty list.
            If String.IsNullOrEmpty(targetDirPath) Then
                Return Nothing
            End If

            If videoLocalCacheFileList IsNot Nothing Then
                cvCrypto = New CvCrypto()

                If Not Directory.Exists(targetDirPath) Then
                    Directory.CreateDirectory(targetDirPath)
                End If

                For Each videoLocalCacheFile As String In videoLocalCacheFileList
                    ' Empty entries are logged and skipped rather than failing the batch, so the
                    ' result can hold fewer paths than the input.
                    If String.IsNullOrEmpty(videoLocalCacheFile) Then
                        LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Invalid cache file path.", "{CB780DD9-B63B-43C8-9202-43887C5204BD}")
                        Continue For
                    End If

                    ' For example, "C:\Cache\ab12.dat" becomes "ab12.mp4" in targetDirPath. Two
                    ' cache files with the same base name would map to the same target.
                    Dim tempUnencryptedVideoFileName As String = String.Format("{0}.mp4", Path.GetFileNameWithoutExtension(videoLocalCacheFile))
                    ' Used only in the user messages below.
                    Dim cacheFileDirPath As String = Path.GetDirectoryName(videoLocalCacheFile)
                    targetFilePath = Path.Combine(targetDirPath, tempUnencryptedVideoFileName)

                    Try
                        CopyFileWithProgressUpdate(videoLocalCacheFile, targetFilePath, True, progressForm)
                    Catch ex1 As UnauthorizedAccessException
                        selectedChapterFiles = Nothing
                        MsgBox("The current user account does not have permission to access ElvaRia cache video folder:" & vbCrLf & vbCrLf &
                               cacheFileDirPath &
                               vbCrLf & vbCrLf & "Please ensure that the current user can read and write to this folder and then try again.",
                               MsgBoxStyle.Exclamation, Text)
                        Exit For
                    Catch ex2 As DirectoryNotFoundException
                        selectedChapterFiles = Nothing
                        MsgBox("ElvaRia local cache data directory could not be located at the following path:" & vbCrLf & vbCrLf &
                               cacheFileDirPath &
                               vbCrLf & vbCrLf & "Please ensure that this folder can be accessed and then try again.",
                               MsgBoxStyle.Exclamation, Text)
                        Exit For
                    Catch ex3 As FileNotFoundException
                        selectedChapterFiles = Nothing
                        MsgBox("An error has occurred whilst trying to locate the following video cache file:" & vbCrLf & vbCrLf & ex3.FileName,
                               MsgBoxStyle.Exclamation, Text)
                        Exit For
                    Catch ex4 As IOException
                        selectedChapterFiles = Nothing
                        MsgBox(String.Format("An I/O error has occurred whilst transferring the compressed video from ElvaRia cache data file system.{0}{1}Please try again.{2}" & vbCrLf & "{3}{4}" & vbCrLf & "For more information please visit {5}",
                            vbCr, vbCr, vbCr, CvUiUtil.GetIOExcpetionDesription(videoLocalCacheFile, targetFilePath, ex4, "video"), vbCr, ElvaRia.Resources.HelpSupport),
                            MsgBoxStyle.Critical, Text)
                        Exit For
                    Catch ex5 As Exception
                        selectedChapterFiles = Nothing
                        MsgBox(String.Format("An error has occurred whilst copying the video cache file to your file system.{0}{1}Please restart ElvaRia Publisher and try again.{2}" & vbCrLf & "{3}{4}" & vbCrLf & "For more information please visit {5}",
                            vbCr, vbCr, vbCr, CvUiUtil.GetIOExcpetionDesription(videoLocalCacheFile, targetFilePath, ex5, "video"), vbCr, ElvaRia.Resources.HelpSupport),
                            MsgBoxStyle.Critical, Text)
                        Exit For
                    End Try

                    ' As in LoadSelectedChapters, a missing copy fails the whole batch, and
                    ' decryption runs on the copy only.
                    If File.Exists(targetFilePath) Then
                        If cvCrypto IsNot Nothing Then
                            cvCrypto.DecryptFile(targetFilePath)
                        End If
                        selectedChapterFiles.Add(targetFilePath)
                    Else
                        selectedChapterFiles = Nothing
                        MsgBox("Unable to copy the file from " &
                               cacheFileDirPath &
                               " to " &
                               targetFilePath &
                               vbCr & vbCr & "Chapters merging/editing operation failed. Please ensure sufficient file access permission is granted for the current user and then try again later." &
                               vbCr & vbCr & "For more information please visit " & ElvaRia.Resources.HelpSupport,
                               MsgBoxStyle.Critical, Text)
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            ' Logged rather than shown to the user. This covers failures such as creating the
            ' target folder.
            selectedChapterFiles = Nothing
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{E3D01CC8-43FD-43B7-967E-BDCA623BC170}")
        Finally
            ' Runs on every exit, including the early Return and each Exit For. Disposal is manual
            ' because the object exists only when a file list was given.
            If cvCrypto IsNot Nothing Then
                cvCrypto.Dispose()
            End If
        End Try

        Return selectedChapterFiles
    End Function

    ''' <summary>
    ''' Looks up one cache file per non-empty checksum, under LocalCachePath or, when that is empty,
    ''' under DataPath. The result follows checksum order.
    ''' </summary>
    Private Function GetChapterLocalCacheFiles(chapterChecksums As List(Of String)) As List(Of String)
        Dim chapterLocalCacheFiles As List(Of String) = New List(Of String)()

        Try
            For Each chapterChecksum As String In chapterChecksums
                If Not String.IsNullOrEmpty(chapterChecksum) Then
                    Dim chapterLocalCacheFilesEnum As IEnumerable(Of String) = Nothing

                    If String.IsNullOrEmpty(LocalCachePath) Then
                        chapterLocalCacheFilesEnum = CacheFileUtility.EnumerateLocalCacheVideoFiles(DataPath, chapterChecksum)
                    Else
                        chapterLocalCacheFilesEnum = CacheFileUtility.EnumerateLocalCacheVideoFiles(LocalCachePath, chapterChecksum)
                    End If

                    ' Exit For instead of Continue For keeps the result a prefix of the checksum
                    ' order. For example, checksums A, B and C with B uncached give only A's file,
                    ' so a count below the number of non-empty checksums signals a miss.
                    If (chapterLocalCacheFilesEnum Is Nothing) OrElse Not chapterLocalCacheFilesEnum.Any() Then
                        Exit For
                    End If

                    ' When several files match a checksum, only the first one enumerated is used.
                    chapterLocalCacheFiles.Add(chapterLocalCacheFilesEnum.FirstOrDefault())
                End If
            Next
        Catch ex As Exception
            ' A Nothing checksum list ends up here and yields an empty list. Other failures return
            ' the files found so far.
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{8F4569F6-398C-4ECF-AAC4-9F8CCB954F60}")
        End Try

        Return chapterLocalCacheFiles
    End Function

    ''' <summary>
    ''' Maps each checksum to one download URL from the online video info. That info is fetched
    ''' lazily at most once, using the package's home link.
    ''' </summary>
    Private Function GetChapterFileDownloadLinks(clkPkg As ClkPackage, chapterChecksums As List(Of String)) As List(Of String)
        Dim chapterFileDownloadLinks As List(Of String) = New List(Of String)()
        Dim video As Video = Nothing

        Try
            If clkPkg Is Nothing Then
                LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Invalid video info.", "{9F2BFDDA-BA18-4BA3-841B-20E00913B1BB}")
                Return Nothing
            End If

            For Each chapterChecksum As String In chapterChecksums
                If Not String.IsNullOrEmpty(chapterChecksum) Then
                    ' No request is made until the first non-empty checksum, so a list of only
                    ' empty checksums returns an empty list without network access.
                    If video Is Nothing Then
                        Dim libraryClient As IWebplayerApiClient = Nothing
                        libraryClient = ServiceProviderExtension.GetService(Of IWebplayerApiClient)(Me)
                        video = OnlineUtility.GetOnlineVideo(clkPkg.HomeDirectLink, libraryClient, LibraryMain.CurrentProxy)

                        If video Is Nothing Then
                            LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("Unable to retrieve the online video info with the provided home link: {0}", clkPkg.HomeDirectLink), "{BF3A7CF2-18B5-46DA-BF62-53D2DEBAAB64}")
                            ' Returning Nothing here separates a failed lookup from a video that
                            ' has no matching chapters.
                            Return Nothing
                        End If
                    End If

                    If video.Chapters IsNot Nothing Then
                        ' A checksum with no matching chapter, or with no usable resolution, adds
                        ' nothing. The links are therefore not index-aligned with the checksums.
                        Dim selectedChapter As VideoChapter = (From c In video.Chapters Where c.Checksum = chapterChecksum Select c).FirstOrDefault()

                        If selectedChapter IsNot Nothing Then
                            ' The highest resolution wins, but only when its flag is set and its
                            ' URL is non-empty. For example, Has1080p with an empty Url1080p, plus
                            ' Has720p with a URL, yields the 720p link.
                            If selectedChapter.Has1080p AndAlso Not String.IsNullOrEmpty(selectedChapter.Url1080p) Then
                                chapterFileDownloadLinks.Add(selectedChapter.Url1080p)
                            ElseIf selectedChapter.Has720p AndAlso Not String.IsNullOrEmpty(selectedChapter.Url720p) Then
                                chapterFileDownloadLinks.Add(selectedChapter.Url720p)
                            ElseIf selectedChapter.Has480p AndAlso Not String.IsNullOrEmpty(selectedChapter.Url480p) Then
                                chapterFileDownloadLinks.Add(selectedChapter.Url480p)
                            ElseIf selectedChapter.Has360p AndAlso Not String.IsNullOrEmpty(selectedChapter.Url360p) Then
                                chapterFileDownloadLinks.Add(selectedChapter.Url360p)
                            ElseIf selectedChapter.Has240p AndAlso Not String.IsNullOrEmpty(selectedChapter.Url240p) Then
                                chapterFileDownloadLinks.Add(selectedChapter.Url240p)
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any exception discards the links gathered so far.
            chapterFileDownloadLinks = Nothing
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{AD7D08D5-8815-40C5-94EB-82F0C3B9D3F4}")
        End Try

        Return chapterFileDownloadLinks
    End Function

    ''' <summary>
    ''' Creates a new library record titled "&lt;old title&gt; (Merged)" that copies most metadata
    ''' from the old package. Returns the new ID, or 0 when no record was written.
    ''' </summary>
    Private Function CreateNewVideoWithMergedChapter(oldVideoClkPkg As ClkPackage, mergedVideo As ExternalVideoFile, selectedChaptersForMerging As List(Of ClkPackage.Chapter), parentNode As TreeNode) As Integer
        Dim videoClkId As Integer = 0
        Dim newVideoClkPkg As ClkPackage = Nothing
        Dim dataSource As DirectLibraryDataSource = Nothing
        Dim treeNode As TreeNode = Nothing

        Try
            newVideoClkPkg = New ClkPackage()

            dataSource = ServiceProviderExtension.GetService(Of DirectLibraryDataSource)(Me)

            newVideoClkPkg.Title = oldVideoClkPkg.Title & " (Merged)"
            newVideoClkPkg.SeriesID = oldVideoClkPkg.SeriesID
            newVideoClkPkg.Series = oldVideoClkPkg.Series
            newVideoClkPkg.Tags.AddRange(oldVideoClkPkg.Tags)
            newVideoClkPkg.CategoryID = oldVideoClkPkg.CategoryID
            newVideoClkPkg.Category = oldVideoClkPkg.Category
            ' Home links are cleared, so the new record is not tied to the old video's online
            ' copy. HomeStatus is 1 only when the old package was synchronized.
            newVideoClkPkg.HomeDirectLink = String.Empty
            newVideoClkPkg.HomeHtmlLink = String.Empty

            If oldVideoClkPkg.Synchronized Then
                newVideoClkPkg.HomeStatus = 1
            Else
                newVideoClkPkg.HomeStatus = 0
            End If

            newVideoClkPkg.Package_Type = oldVideoClkPkg.Package_Type
            newVideoClkPkg.Duration = oldVideoClkPkg.Duration
            newVideoClkPkg.Year = oldVideoClkPkg.Year
            newVideoClkPkg.Producer = oldVideoClkPkg.Producer
            newVideoClkPkg.Identifier = oldVideoClkPkg.Identifier
            newVideoClkPkg.Distributor = oldVideoClkPkg.Distributor
            newVideoClkPkg.Description = oldVideoClkPkg.Description
            newVideoClkPkg.IntendedAudienceValue = oldVideoClkPkg.IntendedAudienceValue
            newVideoClkPkg.AudienceRatingID = oldVideoClkPkg.AudienceRatingID
            newVideoClkPkg.Publisher = oldVideoClkPkg.Publisher
            newVideoClkPkg.Source = oldVideoClkPkg.Source
            newVideoClkPkg.GradeLevel = oldVideoClkPkg.GradeLevel
            newVideoClkPkg.PermissionValue = oldVideoClkPkg.PermissionValue
            newVideoClkPkg.Attributes = oldVideoClkPkg.Attributes
            newVideoClkPkg.ProtectedKey = oldVideoClkPkg.ProtectedKey
            newVideoClkPkg.ProtectedValue = oldVideoClkPkg.ProtectedValue
            newVideoClkPkg.IsExportable = oldVideoClkPkg.IsExportable

            ' The old cover path is reused only when the file still exists. An error while
            ' checking is logged, and the record is still created without a cover.
            If (oldVideoClkPkg.CoverImage IsNot Nothing) AndAlso Not String.IsNullOrEmpty(oldVideoClkPkg.CoverImage.Path) Then
                Try
                    If File.Exists(oldVideoClkPkg.CoverImage.Path) Then
                        If newVideoClkPkg.CoverImage Is Nothing Then
                            newVideoClkPkg.CoverImage = New ClkPackage.AttachedFile()
                        End If

                        newVideoClkPkg.CoverImage.Path = oldVideoClkPkg.CoverImage.Path
                    End If
                Catch ex As Exception
                    LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{416FCA38-56E6-411A-8717-8C1CFBA89C93}")
                End Try
            End If

            ' The record is written and the writer disposed before the ID is read. An ID above
            ' zero is taken as proof the insert worked.
            Using writer As CvdbWriter = New CvdbWriter(LibraryDatabasePath)
                writer.BinaryDataPath = DataPath
                writer.AddRecordToLibrary(newVideoClkPkg, dataSource.RawData)
            End Using

            If newVideoClkPkg.ID > 0 Then
                videoClkId = newVideoClkPkg.ID

                ' Chapters, duplicated resources and the tree node are added only once the new
                ' record has an ID.
                AddVideoChapters(newVideoClkPkg.ID, oldVideoClkPkg, mergedVideo, selectedChaptersForMerging, True)

                ' duplicate the existing cover, thumbnail and etc to the new video
                Dim duplicatedResourceFiles As List(Of ClkPackage.Resource) = DuplicateVideoResourceFiles(newVideoClkPkg, oldVideoClkPkg, dataSource)

                ' update the resource list view
                If duplicatedResourceFiles IsNot Nothing Then
                    For Each resourceFile As ClkPackage.Resource In duplicatedResourceFiles
                        AddResourceToListView(videoResourcesListView, resourceFile.ID, resourceFile.Title, resourceFile.Extension)
                    Next
                End If

                libraryTreeView.Focus()
                ' The new node is shown and selected, and the status label is recounted only when
                ' the node was created.
                treeNode = AddRecordNode(contentNodeList, parentNode, newVideoClkPkg.ID, newVideoClkPkg.Title, newVideoClkPkg.Package_Type)

                If treeNode IsNot Nothing Then
                    treeNode.ShowAndSelect()
                    CountSyncAudioVideosAndUpdateStatusLabel(True)
                End If
            End If
        Catch ex As Exception
            ' A failure after the ID was stored still returns that ID, so a nonzero result does
            ' not guarantee that chapters, resources or the tree node were added.
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{21261B69-51E6-4719-9AA1-05DED4897393}")
        End Try

        Return videoClkId
    End Function
End Class

' Packs a package's cover image and chapter caches into a destination file, and unpacks them again
' into a temp cache tree. BuildCachedData validates its inputs, then handles the cover and then
' each chapter. Both routes end in the private BuildCachedData overload. That overload adds a
' HomeCache metadata row, appends a footer entry and streams the bytes through the writer.
' ExtractCachedData runs the reverse: it copies each cached item under the temp controller's
' TempPath\Cache\Home\ and repoints its Path there. Both directions read the temp file controller,
' so DesignatedTempFileController must be set before either entry point is called.
Imports FenviNor.CvReader
Imports FenviNor.Log
Imports ElvaRia.Media


Namespace CvCache
  Friend Class ClkCacheWriter
    Implements IDisposable

    ''' <summary>
    ''' Width and height passed to CvImageProcessor when a cover is converted into its cached JPEG.
    ''' </summary>
    Private Const COVER_WIDTH As Int32 = 640
    Private Const COVER_HEIGHT As Int32 = 320

    Private blDisposed As Boolean = False
    ''' <summary>
    ''' Shared by both packing and extraction. Cover conversion creates temp files through it, and
    ''' extraction builds paths from its TempPath and registers copies for auto-delete. Dispose only
    ''' drops this reference; it does not dispose the controller.
    ''' </summary>
    Private hdlDesignatedCtrlTmpFile As CvTempFileController = Nothing
    Public Property DesignatedTempFileController() As CvTempFileController
      Get
        Return hdlDesignatedCtrlTmpFile
      End Get
      Set(value As CvTempFileController)
        hdlDesignatedCtrlTmpFile = value
      End Set
    End Property
    ''' <summary>
    ''' Clears the controller reference the first time it is called. The flag is set on every call,
    ''' so later calls do nothing further. The parameter shadows the field, which is why the field
    ''' is reached through Me.
    ''' </summary>
    Protected Overridable Sub Dispose(blDisposed As Boolean)
      If Not Me.blDisposed Then
        hdlDesignatedCtrlTmpFile = Nothing
      End If
      Me.blDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      Me.Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The checks throw inside the Try, so a missing argument or controller is logged here and
    ''' never reaches the caller. Only ThreadAbortException propagates. The cover is packed before
    ''' the chapters, which fixes the cover's place as the first footer entry and stream segment.
    ''' </summary>
    Public Sub BuildCachedData(ByVal lpHdlWriterInfo As ClkWriterInfo, ByVal lpSrcClkPkg As ClkPackage)
      Try
        If lpHdlWriterInfo Is Nothing Then Throw New NullReferenceException("Writer info is missing.")
        If lpHdlWriterInfo.Footer Is Nothing Then Throw New ArgumentException("Destination Clk file footer is missing.")
        If lpSrcClkPkg Is Nothing Then Throw New ArgumentException("Source clk package is missing.")
        If hdlDesignatedCtrlTmpFile Is Nothing Then Throw New NullReferenceException("No temp file controller is assigned.")
        BuildCoverImageCachedData(lpHdlWriterInfo, lpSrcClkPkg.CoverImage)
        BuildChapterCachedData(lpHdlWriterInfo, lpSrcClkPkg)

      Catch ex As System.Threading.ThreadAbortException
        Throw

      Catch ex As Exception
        LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{E523F2C6-0C37-46fb-BD52-D6609C22E19E}")
      End Try
    End Sub

    ''' <summary>
    ''' A cover whose CachedData is empty gets converted once into a temp JPEG. The result is stored
    ''' back on the cover, so repeated packing reuses it. The entry name comes from the cover's own
    ''' Title and Extension, not the JPEG's. Covers with an empty path or a missing file are skipped
    ''' silently.
    ''' </summary>
    Private Sub BuildCoverImageCachedData(ByVal writerInfo As ClkWriterInfo, ByVal coverImage As ClkPackage.AttachedFile)
      Dim strFileName As String = Nothing
      Dim strTempJpgFileName As String = Nothing
      Dim flInfo As IO.FileInfo = Nothing
      Dim newCachedImage As ClkPackage.AttachedFile = Nothing

      Try
        If coverImage IsNot Nothing AndAlso coverImage.Path.Length <> 0 AndAlso IO.File.Exists(coverImage.Path) Then
          If coverImage.CachedData Is Nothing Then
            ' The temp .jpg is created through the designated controller, so its lifetime follows
            ' that controller.
            strTempJpgFileName = hdlDesignatedCtrlTmpFile.GetTempFile(".jpg", True)
            CvImageProcessor.ConvertToJpgImage(coverImage.Path, strTempJpgFileName, COVER_WIDTH, COVER_HEIGHT)
            flInfo = New IO.FileInfo(strTempJpgFileName)
            newCachedImage = New ClkPackage.AttachedFile With {
              .ID = coverImage.ID,
              .Path = flInfo.FullName,
              .Extension = flInfo.Extension,
              .Record = coverImage.Record,
              .Size = flInfo.Length,
              .Title = coverImage.Title
            }
            coverImage.CachedData = newCachedImage
          End If

          ' Read back from the cover rather than from the local, so a CachedData that already
          ' existed is packed the same way as one built just now.
          newCachedImage = coverImage.CachedData
          If newCachedImage IsNot Nothing Then
            strFileName = String.Format("{0}{1}", coverImage.Title, coverImage.Extension)
            BuildCachedData(writerInfo, strFileName, "CoverImage", Nothing, newCachedImage)
          End If
        End If

      Catch ex As System.Threading.ThreadAbortException
        Throw

      Catch ex As Exception
        LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{F8C11EF9-28D8-4f68-BB74-4602BECCFBFD}")
      End Try
    End Sub

    ''' <summary>
    ''' Each chapter has its own Try, so one failing chapter is logged and the loop moves on to the
    ''' next. Only a CachedData typed as Chapter or ContentCache is packed. Chapters with no
    ''' CachedData, or another type, add nothing to the footer.
    ''' </summary>
    Private Sub BuildChapterCachedData(ByVal writerInfo As ClkWriterInfo, ByVal clkPkg As ClkPackage)
      Try
        For Each itmChapter In clkPkg.Chapters

          Try
            ' The entry name is chapter Number plus Extension, for example 3 and ".mp4" give
            ' "3.mp4".
            Dim strFileName As String = String.Format("{0}{1}", itmChapter.Number, itmChapter.Extension)
            If itmChapter.CachedData IsNot Nothing Then
              If TypeOf itmChapter.CachedData Is ClkPackage.Chapter Then
                BuildCachedData(writerInfo, strFileName, "File", Nothing, itmChapter.CachedData)

              ElseIf TypeOf itmChapter.CachedData Is ClkPackage.ContentCache Then
                Dim strCacheFileName As String = IO.Path.GetFileName(itmChapter.CachedData.Path)
                ' ContentCache entries also record the bare cache file name in the metadata row's
                ' CacheFileName. Chapter entries pass Nothing there.
                BuildCachedData(writerInfo, strFileName, "OriginalCache", strCacheFileName, itmChapter.CachedData)
              End If
            End If

          Catch ex As System.Threading.ThreadAbortException
            Throw

          Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("An error occurred while building chapter cached data. File: {0}; Chapter: {1}", clkPkg.Title, itmChapter.Title), "{941DB43C-E0E5-4688-BB46-EABE12AC1410}")
          End Try
        Next

      Catch ex As System.Threading.ThreadAbortException
        Throw

      Catch ex As Exception
        LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{7F391434-30BD-473c-8F9D-B2190F83A7E6}")
      End Try
    End Sub
    ''' <summary>
    ''' Maps the metadata file type to the short tag written into the footer. Any other string
    ''' yields an empty tag.
    ''' </summary>
    Private Function GetClkCacheDataFooterType(ByVal fileType As String) As String
      Dim strRet As String = String.Empty

      Select Case fileType
        Case "CoverImage" : strRet = "cic"
        Case "File" : strRet = "vc"
        Case "Thumbnail" : strRet = "vct"
        Case "OriginalCache" : strRet = "vco"
      End Select

      Return strRet
    End Function


    ''' <summary>
    ''' Writes one segment and its bookkeeping. Each call appends "tag|offset|name|size|" to Footer
    ''' and advances StreamStartPosition by the reader's DataSize. For example, at position 0 a
    ''' 5000-byte cover adds "cic|0|Title.jpg|5000|" and the next entry starts at 5000. Offsets
    ''' therefore follow call order exactly.
    ''' </summary>
    Private Sub BuildCachedData(ByVal writerInfo As ClkWriterInfo, _
                                ByVal fileName As String, _
                                ByVal fileType As String, _
                                ByVal cacheFileName As String, _
                                ByVal cachedFile As ClkPackage.AttachedFile)
      Dim hdlCvReader As ICvReader = Nothing
      Dim copier As CvFileCopier = Nothing

      Try
        ' A missing or empty file returns before any metadata row or footer text is added, so
        ' nothing is left half-recorded.
        If cachedFile Is Nothing OrElse cachedFile.Path.Length = 0 OrElse IO.File.Exists(cachedFile.Path) = False Then
          Exit Sub
        End If

        Try
          copier = New CvFileCopier
          Dim newCacheData As ElvaRiaVideo.HomeCacheRow = writerInfo.MetaData.HomeCache.NewHomeCacheRow
          newCacheData.FileName = fileName
          newCacheData.FileType = fileType
          newCacheData.CacheFileName = cacheFileName
          ' The row is added before the reader opens. A failure after this point leaves the row in
          ' place while the footer gains no entry.
          writerInfo.MetaData.HomeCache.AddHomeCacheRow(newCacheData)

          '// Create cache data reader
          Dim blIsOriginalEncryptedFile As Boolean = False
          ' The encrypted reader is chosen only for a Chapter whose Record has a positive ID.
          ' Every other case, including chapters without a record, uses the plain reader.
          If TypeOf cachedFile Is ClkPackage.Chapter Then
            If cachedFile.Record IsNot Nothing AndAlso cachedFile.Record.ID > 0 Then
              '// CV file
              blIsOriginalEncryptedFile = True
            Else
              '// Direct file
            End If
          Else
            '// Thumbnail, LCS file, Caption file

          End If
          If blIsOriginalEncryptedFile Then
            hdlCvReader = New CvEncryptedFileReader(cachedFile.Path)
          Else
            hdlCvReader = New CvNormalFileReader(cachedFile.Path)
          End If

          '// Build Footer
          writerInfo.Footer &= String.Format("{0}|{1}|{2}|{3}|", GetClkCacheDataFooterType(fileType), writerInfo.StreamStartPosition, newCacheData.FileName, hdlCvReader.DataSize)
          ' The position advances before the copy runs, so the next entry's offset assumes this
          ' copy writes exactly DataSize bytes.
          writerInfo.StreamStartPosition += hdlCvReader.DataSize
          copier.CopyFile(hdlCvReader, writerInfo.ClkFileWriter)

        Catch ex As System.Threading.ThreadAbortException
          Throw

        Catch ex As Exception
          LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while packing cache data. Record: {0}; Chapter: {1}; File: {2}; Type: {3}", If(cachedFile.Record Is Nothing, String.Empty, cachedFile.Record.Title), cachedFile.Title, fileName, fileType), "{A37E46AD-9BB2-420d-83D8-CB90254235FB}")
        End Try

      Catch ex As System.Threading.ThreadAbortException
        Throw

      Catch ex As Exception
        LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{08B481E1-8EB5-4a1b-8294-FEEE5E738638}")

      Finally
        ' Runs on success or on a logged failure, so the source file handle and copier are
        ' released either way.
        If hdlCvReader IsNot Nothing Then hdlCvReader.Dispose()
        If copier IsNot Nothing Then copier.Dispose()
      End Try
    End Sub

    ''' <summary>
    ''' Unlike BuildCachedData, these checks run outside any Try and throw to the caller. Failures
    ''' further in are logged inside the helpers.
    ''' </summary>
    Public Sub ExtractCachedData(ByVal lpSrcClkPkg As ClkPackage)
      If lpSrcClkPkg Is Nothing Then Throw New ArgumentException("No clk file provided.")
      If hdlDesignatedCtrlTmpFile Is Nothing Then Throw New ArgumentException("No designated temp file controller provided.")
      ExtractCachedCoverImage(lpSrcClkPkg)
      ExtractCachedVideos(lpSrcClkPkg)
    End Sub
    Private Sub ExtractCachedCoverImage(ByVal lpSrcClkPkg As ClkPackage)
      Dim strCoverImageDirPath As String = Nothing
      Dim newCachedImage As ClkPackage.AttachedFile = Nothing

      Try
        ' Only a cover that has a path and cached data is extracted. A cached image with a
        ' negative Location is skipped next.
        If lpSrcClkPkg.CoverImage Is Nothing OrElse lpSrcClkPkg.CoverImage.Path.Length = 0 OrElse lpSrcClkPkg.CoverImage.CachedData Is Nothing Then
          Exit Sub
        End If

        newCachedImage = lpSrcClkPkg.CoverImage.CachedData
        If newCachedImage.Location < 0 Then Exit Sub

        strCoverImageDirPath = String.Format("{0}{1}{2}", hdlDesignatedCtrlTmpFile.TempPath, "Cache\Home\", "CoverImages\")
        CreateDirectoryIfNotExists(strCoverImageDirPath)

        ' The target is CoverImages\CVCI_ plus the cover file's base name and .jpg. The path is
        ' assigned before copying, so CachedData.Path names the extracted copy afterwards.
        newCachedImage.Path = String.Format("{0}{1}{2}{3}", strCoverImageDirPath, "CVCI_", IO.Path.GetFileNameWithoutExtension(lpSrcClkPkg.CoverImage.Path), ".jpg")
        hdlDesignatedCtrlTmpFile.AddToAutoDeleteList(newCachedImage.Path)
        TryToDo(Sub() newCachedImage.CopyTo(newCachedImage.Path))

      Catch ex As System.Threading.ThreadAbortException
        Throw

      Catch ex As Exception
        LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{14B245F0-F8A3-44bf-9CB2-4C77E04C8111}")
      End Try
    End Sub
    ''' <summary>
    ''' Both target directories are created once before the loop. Each chapter then gets its own
    ''' Try, so one failure does not stop the rest.
    ''' </summary>
    Private Sub ExtractCachedVideos(ByVal clkPkg As ClkPackage)
      Dim strChapterDirPath As String = Nothing
      Dim strThumbnailDirPath As String = Nothing

      Try
        '// If cached chapter files exists, export and copy
        strThumbnailDirPath = String.Format("{0}{1}{2}", hdlDesignatedCtrlTmpFile.TempPath, "Cache\Home\", "Thumbnails\")
        CreateDirectoryIfNotExists(strThumbnailDirPath)
        strChapterDirPath = String.Format("{0}{1}{2}", hdlDesignatedCtrlTmpFile.TempPath, "Cache\Home\", "Media\")
        CreateDirectoryIfNotExists(strChapterDirPath)

        For Each itmChapter In clkPkg.Chapters
          Try
            If itmChapter.CachedData IsNot Nothing Then
              If TypeOf itmChapter.CachedData Is ClkPackage.Chapter Then
                '// Original Cached file. It may be a encrypted chapter file
                Dim chapter As ClkPackage.Chapter = itmChapter.CachedData
                ' Chapter caches are named from the chapter checksum, giving
                ' Media\CV_<checksum>.cache. GetFileName keeps only the last path segment of the
                ' built name.
                chapter.Path = String.Format("{0}{1}", strChapterDirPath, IO.Path.GetFileName(String.Format("{0}{1}{2}", "CV_", itmChapter.Checksum, ".cache")))
                hdlDesignatedCtrlTmpFile.AddToAutoDeleteList(chapter.Path)
                TryToDo(Sub() chapter.CopyTo(chapter.Path))

              ElseIf TypeOf itmChapter.CachedData Is ClkPackage.ContentCache Then
                ' Other cached data (not encrypted, no need to decrypt)
                Dim contentCache As ClkPackage.ContentCache = itmChapter.CachedData
                ' ContentCache copies keep their Title as the file name. Path is assigned only
                ' after CopyTo returns, and this copy is not added to the auto-delete list.
                Dim strTitle As String = IO.Path.GetFileName(contentCache.Title)
                Dim strPath As String = String.Format("{0}{1}", strChapterDirPath, strTitle)
                contentCache.CopyTo(strPath)
                contentCache.Path = strPath
              End If
            End If

            If itmChapter.Thumbnail IsNot Nothing Then
              '// If there is a cached thumbnail, export and copy
              With itmChapter.Thumbnail
                ' Thumbnails go to Thumbnails\CVCH_<checksum>.jpg and are registered for
                ' auto-delete before copying.
                .Path = String.Format("{0}{1}", strThumbnailDirPath, IO.Path.GetFileName(String.Format("{0}{1}{2}", "CVCH_", itmChapter.Checksum, ".jpg")))
                hdlDesignatedCtrlTmpFile.AddToAutoDeleteList(.Path)
                .CopyTo(.Path)
              End With
            End If

          Catch ex As System.Threading.ThreadAbortException
            Throw

          Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while extracting cached video. File: {0}; Chapter: {1}", clkPkg.ClkFileInfo.FullName, itmChapter.Title), "{9AEC1E71-B868-4472-AD85-A0094F259CEF}")
          End Try
        Next

      Catch ex As System.Threading.ThreadAbortException
        Throw

      Catch ex As Exception
        LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{299A9207-0C23-4686-9F97-64BCF9FA9E9B}")
      End Try
    End Sub

    ''' <summary>
    ''' Reports success as True. Null or empty input, or a failure to create the directory, is
    ''' logged and gives False instead of throwing.
    ''' </summary>
    Private Function CreateDirectoryIfNotExists(ByVal dirPath As String) As Boolean
      Dim blRet As Boolean = False

      Try
        If dirPath Is Nothing Then Throw New NullReferenceException("{AAC44EC8-D49D-4aa6-9AC1-5E21ED0CE137}")
        If dirPath.Length = 0 Then Throw New ArgumentException("{67821E62-9059-4ffa-909C-DB546CD77FC2}")

        If Not IO.Directory.Exists(dirPath) Then
          IO.Directory.CreateDirectory(dirPath)
        End If
        blRet = True

      Catch ex As System.Threading.ThreadAbortException
        Throw

      Catch ex As Exception
        LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while trying to create directory if not exists. Directory: {0}", dirPath), "{1DB483CF-8C30-471e-8256-7C5014661503}")
        blRet = False
      End Try

      Return blRet
    End Function
  End Class

End Namespace

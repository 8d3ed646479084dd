' Finds previously cached files in a local cache directory and attaches them to a package, setting
' CachedData on the cover and chapters and Thumbnail on chapters. The layout is under
' <root>\Cache\Home\: CoverImages\CVCI_<record id>.jpg, Media\CV_<checksum><resolution>.cache and
' Thumbnails\CVCH_<checksum>.jpg. FillCachedData is the entry point. A thumbnail is looked up only
' for a chapter whose media cache was found. Zero-length files count as absent.
Imports ElvaRia.HttpUtils
Imports FenviNor.Log

Namespace CvCache
  Public Class CvdbCacheReader : Implements IDisposable
    Private disposed As Boolean
    ''' <summary>
    ''' Resolution suffixes in search order; the first non-empty match wins.
    ''' </summary>
    Private cacheResolutionPartList As List(Of String)
    Private localCacheDirPath As String
    Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Only sets the flag; the reader holds nothing that needs releasing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not Me.disposed Then
        disposed = True
      End If
    End Sub
    ''' <summary>
    ''' The setter makes the path absolute and ends it with exactly one separator. For example,
    ''' "C:\cache\\" becomes "C:\cache\". Null or empty input clears the path, after which every
    ''' Fill method logs and returns False.
    ''' </summary>
    Public Property LocalCacheDataPath() As String
      Get
        Return localCacheDirPath
      End Get
      Set(ByVal value As String)
        If String.IsNullOrEmpty(value) Then
          localCacheDirPath = String.Empty
          Exit Property
        End If
        ' Will clean directory seperator
        localCacheDirPath = IO.Path.GetFullPath(value)
        localCacheDirPath = localCacheDirPath.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
      End Set
    End Property
    Public Sub New()
      disposed = False
      localCacheDirPath = String.Empty
      cacheResolutionPartList = New List(Of String)({"_MP4_720", "_MP4_480", "_MP4_360", "_MP4_240"})
    End Sub
    ''' <summary>
    ''' Assigns the field directly, so unlike the property setter the value is not made absolute or
    ''' given a trailing separator.
    ''' </summary>
    Public Sub New(ByVal binaryDirPath As String)
      Me.New()
      localCacheDirPath = binaryDirPath
    End Sub
    ''' <summary>
    ''' Both lookups always run. The result is False if either reports False. A package with no
    ''' cached cover therefore returns False even when every chapter cache was found.
    ''' </summary>
    Public Function FillCachedData(ByVal lpClkPkg As ClkPackage) As Boolean
      Dim blAllDone As Boolean = True
      Try
        If Not FillCoverImageCachedData(lpClkPkg) Then blAllDone = False
        If Not FillChapterCachedData(lpClkPkg) Then blAllDone = False
        Return blAllDone

      Catch ex As System.Threading.ThreadAbortException
        Throw

      Catch ex As Exception
        LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{B975D18C-B97D-4f56-A7C6-FCB2E165A4EF}")
        Return False
      End Try
    End Function
    Private Function FillCoverImageCachedData(ByVal clkPkg As ClkPackage) As Boolean
      Try
        If clkPkg Is Nothing Then Throw New NullReferenceException("{21FE6334-A8A3-419a-B81B-48623EBE85C2}")
        If String.IsNullOrEmpty(localCacheDirPath) Then Throw New NullReferenceException("{9C3BCFEE-0A10-4bde-B344-039C6896B495}")
        ' No cover, or a cover without a path, means there is nothing to attach, so it returns
        ' False without touching the disk.
        If clkPkg.CoverImage Is Nothing Then Return False
        If String.IsNullOrEmpty(clkPkg.CoverImage.Path) Then Return False
        ' The cached cover is keyed by the package's ID, not by the cover file name. The attached
        ' record carries the package Title.
        Dim intRecordID As Integer = clkPkg.ID
        Dim strCvdbCachedCoverImageDirPath As String = GetCachedCoverImageDirPath()
        Dim strCvdbCachedCoverImageFileName As String = GetCachedCoverImageFileName(intRecordID)
        Dim strCvdbCachedCoverImagePath As String = IO.Path.Combine(strCvdbCachedCoverImageDirPath, strCvdbCachedCoverImageFileName)

        If IO.File.Exists(strCvdbCachedCoverImagePath) Then
          Dim newCachedCoverImageFlInfo As New IO.FileInfo(strCvdbCachedCoverImagePath)
          If newCachedCoverImageFlInfo.Length > 0 Then
            Dim newCachedCoverImage As New ClkPackage.AttachedFile With {
                 .ID = intRecordID,
                 .Path = newCachedCoverImageFlInfo.FullName,
                 .Extension = newCachedCoverImageFlInfo.Extension,
                 .Record = clkPkg,
                 .Size = newCachedCoverImageFlInfo.Length,
                 .Title = clkPkg.Title
            }
            clkPkg.CoverImage.CachedData = newCachedCoverImage
            Return True
          End If
        End If
        Return False

      Catch ex As System.Threading.ThreadAbortException
        Throw

      Catch ex As Exception
        LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{C1C7AE6A-0B89-4c81-8C99-642DE953BDDD}")
        Return False
      End Try
    End Function
    ''' <summary>
    ''' Returns True whenever the loop finishes, even if no chapter found a cache. Chapters without
    ''' a checksum are skipped, and a failing chapter is logged per chapter.
    ''' </summary>
    Private Function FillChapterCachedData(ByVal clkPkg As ClkPackage) As Boolean
      Try
        If clkPkg Is Nothing Then Throw New NullReferenceException("{23441B33-5788-4bca-A26B-3B3879A19395}")
        If String.IsNullOrEmpty(localCacheDirPath) Then Throw New NullReferenceException("{E1A6C81A-E305-4314-AB83-19E1177562B3}")
        Dim strCvdbChapterDirPath As String = GetCachedChapterDirPath()

        For Each itmChapter In clkPkg.Chapters
          Try
            Dim strCvdbCachedChapterFileChecksum As String = itmChapter.Checksum
            If String.IsNullOrEmpty(strCvdbCachedChapterFileChecksum) Then Continue For

            ' For checksum "ab12" this tries CV_ab12_MP4_720.cache, then _480, _360 and _240. It
            ' stops at the first existing non-empty file, so a higher resolution always wins.
            For Each strResolutionPart In cacheResolutionPartList
              Dim strCvdbCachedChapterFileName As String = GetCachedChapterFileName(strCvdbCachedChapterFileChecksum, strResolutionPart)
              Dim strCvdbCachedChapterFilePath As String = IO.Path.Combine(strCvdbChapterDirPath, strCvdbCachedChapterFileName)

              If IO.File.Exists(strCvdbCachedChapterFilePath) Then
                Dim newChapterCacheFlInfo As New IO.FileInfo(strCvdbCachedChapterFilePath)

                If newChapterCacheFlInfo.Length > 0 Then
                  Dim newCachedChapter As New ClkPackage.ContentCache With {
                       .ID = itmChapter.ID,
                       .Path = newChapterCacheFlInfo.FullName,
                       .Extension = newChapterCacheFlInfo.Extension,
                       .Record = clkPkg,
                       .Size = newChapterCacheFlInfo.Length,
                       .Title = newChapterCacheFlInfo.Name
                  }

                  ' The media cache is attached as a ContentCache before the thumbnail lookup. A
                  ' thumbnail failure does not remove it.
                  itmChapter.CachedData = newCachedChapter
                  FillChapterCachedThumbnail(itmChapter)
                  Exit For
                End If
              End If
            Next
          Catch ex As System.Threading.ThreadAbortException
            Throw

          Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while getting cached data for a chapter. Record ID: {0}; Chapter Number: {1}", clkPkg.ID, itmChapter.Number), "{AFC7CCC0-BA13-47a9-BC6A-075D9445964F}")
          End Try
        Next

        Return True

      Catch ex As System.Threading.ThreadAbortException
        Throw

      Catch ex As Exception
        LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{D2454B27-EF3D-4bc8-9FEF-CE585D7BCDE8}")
        Return False
      End Try
    End Function
    ''' <summary>
    ''' Reads chapter.Record.ID, so a chapter without a Record raises inside the Try and is logged
    ''' as False. No thumbnail is attached in that case.
    ''' </summary>
    Private Function FillChapterCachedThumbnail(ByVal chapter As ClkPackage.Chapter) As Boolean
      Try
        If chapter Is Nothing Then Throw New NullReferenceException("{8BC478FE-51DE-4710-8929-35FFAF4C4D7A}")
        If String.IsNullOrEmpty(localCacheDirPath) Then Throw New NullReferenceException("{EF4E7934-D548-4197-963A-1395DCBF6EF4}")
        If String.IsNullOrEmpty(chapter.Checksum) Then Return False
        Dim strCvdbChapterFileChecksum As String = chapter.Checksum
        Dim strCvdbChapterThumbnailDirPath As String = GetCachedThumbnailDirPath()
        Dim strCvdbChapterThumbnailFileName As String = GetCachedThumbnailFileName(strCvdbChapterFileChecksum)
        Dim strCvdbChapterThumbnailPath As String = IO.Path.Combine(strCvdbChapterThumbnailDirPath, strCvdbChapterThumbnailFileName)

        If IO.File.Exists(strCvdbChapterThumbnailPath) Then
          Dim newThumbnailFileInfo As New IO.FileInfo(strCvdbChapterThumbnailPath)
          If newThumbnailFileInfo.Length > 0 Then
            Dim newCachedThumbnail As New ClkPackage.AttachedFile With {
                 .ID = chapter.ID,
                 .Path = newThumbnailFileInfo.FullName,
                 .Extension = newThumbnailFileInfo.Extension,
                 .Record = chapter.Record,
                 .Size = newThumbnailFileInfo.Length,
                 .Title = chapter.Title,
                 .RecordID = chapter.Record.ID,
                 .Number = chapter.Number
            }
            chapter.Thumbnail = newCachedThumbnail
            Return True
          End If
        End If
        Return False

      Catch ex As System.Threading.ThreadAbortException
        Throw

      Catch ex As Exception
        LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{11166E4C-01B8-4165-8773-D39F24E33979}")
        Return False
      End Try
    End Function

#Region "Abstract"
    ''' <summary>
    ''' The Abstract helpers build the cache layout. Path.Combine inserts a separator after
    ''' localCacheDirPath when it lacks one, which covers a path set through the constructor.
    ''' </summary>
    Private Function GetCachedCoverImageDirPath() As String
      Dim strCvdbCachedRelCoverImageDirPath As String = String.Format("{0}{1}", "Cache\Home\", "CoverImages\")
      Return IO.Path.Combine(localCacheDirPath, strCvdbCachedRelCoverImageDirPath)
    End Function
    Private Function GetCachedCoverImageFileName(ByVal recordId As Integer) As String
      Return String.Format("{0}{1}{2}", "CVCI_", recordId, ".jpg")
    End Function
    Private Function GetCachedChapterDirPath() As String
      Dim strCvdbCachedRelChapterDirPath As String = String.Format("{0}{1}", "Cache\Home\", "Media\")
      Return IO.Path.Combine(localCacheDirPath, strCvdbCachedRelChapterDirPath)
    End Function
    Private Function GetCachedChapterFileName(ByVal checksum As String, ByVal resolutionPart As String) As String
      Return String.Format("{0}{1}{2}{3}", "CV_", checksum, resolutionPart, ".cache")
    End Function
    Private Function GetCachedThumbnailDirPath() As String
      Dim strCvdbCachedRelThumbnailDirPath As String = String.Format("{0}{1}", "Cache\Home\", "Thumbnails\")
      Return IO.Path.Combine(localCacheDirPath, strCvdbCachedRelThumbnailDirPath)
    End Function
    Private Function GetCachedThumbnailFileName(ByVal checksum As String) As String
      Return String.Format("{0}{1}{2}", "CVCH_", checksum, ".jpg")
    End Function
#End Region

  End Class
End Namespace

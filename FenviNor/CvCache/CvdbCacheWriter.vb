' Moves a content package's cached data, a cover image and per-chapter media, out of a binary data
' area into a local cache directory tree, then records the result through
' CvdbCacheWriterInfoController. A caller sets DatabasePath and BinaryPath, and optionally
' LocalCacheDataPath, then calls MoveCachedData. That method checks compatibility and the required
' paths, creates the cache root, moves the cover image, then each chapter's media, and updates the
' record only when every chapter succeeds. Each helper either copies from an embedded resource
' (empty Path, non-negative Location) or moves a standalone file (existing Path), clearing Path
' after a move. Failures are logged and returned as False rather than thrown, except
' ThreadAbortException.
Imports FenviNor.Log

Imports System
Imports System.IO

Imports ElvaRia.Interop.Media

Namespace CvCache

   ''' <summary>
   ''' Represents the cache writer in ElvaRia Publisher's local cache database.
   ''' </summary>
   Public Class CvdbCacheWriter
    Implements IDisposable

      ''' <summary>
      ''' Starts all three paths as String.Empty rather than Nothing, so the Length checks in
      ''' IsDestinationDataReady and the empty-string fallback in MoveCachedData never meet a null.
      ''' </summary>
      Public Sub New()
         Me.databaseFilePath = String.Empty
         Me.binaryDirPath = String.Empty
         Me.localCacheDirPath = String.Empty
      End Sub

      ''' <summary>
      ''' Chains to the parameterless constructor, then sends the arguments through the property
      ''' setters so they are normalized; LocalCacheDataPath stays empty here and later falls back
      ''' to the binary path.
      ''' </summary>
      Public Sub New(databaseFilePath As String, _
                     binaryDirPath As String)
         Me.New()

         Me.DatabasePath = databaseFilePath
         Me.BinaryPath = binaryDirPath

      End Sub

      ''' <summary>
      ''' Only records that disposal happened; the class holds no disposable fields, because the
      ''' info controller is created and disposed within each MoveCachedData call.
      ''' </summary>
      Private isDisposed As Boolean = False

      Protected Overridable Sub Dispose(disposing As Boolean)
         If Not Me.isDisposed Then
         End If

         Me.isDisposed = True
      End Sub

      ''' <summary>
      ''' Standard dispose pattern; SuppressFinalize tells the runtime no finalizer work remains for
      ''' this instance.
      ''' </summary>
      Public Sub Dispose() Implements IDisposable.Dispose
         Me.Dispose(True)
         GC.SuppressFinalize(Me)
      End Sub

      Private databaseFilePath As String
      ''' <summary>
      ''' Null or empty is stored as String.Empty; anything else is resolved by Path.GetFullPath
      ''' against the current working directory. No trailing separator is added, because this names
      ''' a file.
      ''' </summary>
      Public Property DatabasePath As String
         Get
            Return Me.databaseFilePath
         End Get
         Set(value As String)
            If String.IsNullOrEmpty(value) Then
               Me.databaseFilePath = String.Empty
            Else
               Me.databaseFilePath = Path.GetFullPath(value)
            End If
         End Set
      End Property

      Private binaryDirPath As String
      ''' <summary>
      ''' Stored with exactly one trailing separator: TrimEnd strips all of them, then one is
      ''' appended, so "bin\\\" becomes "...\bin\". CopyCacheFromChapterFile combines "Files\"
      ''' beneath it.
      ''' </summary>
      Public Property BinaryPath As String
         Get
            Return Me.binaryDirPath
         End Get
         Set(value As String)
            If String.IsNullOrEmpty(value) Then
               Me.binaryDirPath = String.Empty
            Else
               Me.binaryDirPath = Path.GetFullPath(value)
               Me.binaryDirPath = Me.binaryDirPath.TrimEnd(Path.DirectorySeparatorChar) & _
                                  Path.DirectorySeparatorChar
            End If
         End Set
      End Property

      ''' <summary>
      ''' The Nothing initializer is replaced by String.Empty in the constructor. When it is still
      ''' empty at move time, MoveCachedData writes the binary path into this field, and that
      ''' fallback persists for later calls.
      ''' </summary>
      Private localCacheDirPath As String = Nothing
      Public Property LocalCacheDataPath As String
         Get
            Return Me.localCacheDirPath
         End Get
         Set(value As String)
            If String.IsNullOrEmpty(value) Then
               Me.localCacheDirPath = String.Empty
            Else
               Me.localCacheDirPath = Path.GetFullPath(value)
               Me.localCacheDirPath = Me.localCacheDirPath.TrimEnd(Path.DirectorySeparatorChar) & _
                                      Path.DirectorySeparatorChar
            End If
         End Set
      End Property

      ''' <summary>
      ''' Moves the cahced data from binary data path to its local cache repository
      ''' in the ElvaRia Publisher.
      ''' </summary>
      ''' <param name="package">The ElvaRia Publisher content package.</param>
      Public Sub MoveCachedData(package As ClkPackage)
         ' Declared outside the Try so Finally can reach it; if construction throws, it stays
         ' Nothing and Finally skips the Dispose.
         Dim infoUpdater As CvdbCacheWriterInfoController = Nothing

         Try

            ' binaryDirPath is already a full path with one trailing separator, so the fallback
            ' root is normalized like a value set through LocalCacheDataPath.
            If String.IsNullOrEmpty(Me.localCacheDirPath) Then
               Me.localCacheDirPath = Me.binaryDirPath
            End If

            infoUpdater = New CvdbCacheWriterInfoController() With {
               .DatabasePath = Me.databaseFilePath
            }

            ' Exit Try leaves the block but still runs Finally, so the controller is disposed on
            ' this and every other early exit.
            If Not infoUpdater.IsCompatible() Then
               LoggerManager(Of CvLogger).RecordMessage(Nothing, _
                                                        "The current ElvaRia Publisher is not compatible with cache data.", _
                                                        "{340BCC1F-0AFC-4c43-A94A-92931656BAB9}")
               Exit Try
            End If

            ' Must run before the directory is created: when BinaryPath is empty, the fallback
            ' root is also empty, and CreateDirectoryIfNotExists would throw on it instead of this
            ' check returning False.
            If Not Me.IsDestinationDataReady() Then
               Exit Try
            End If

            Me.CreateDirectoryIfNotExists(Me.localCacheDirPath)

            ' The Boolean result is ignored, so a missing or failed cover image stops neither the
            ' media moves nor the record update. A Nothing package throws here and is logged by
            ' the Catch below.
            Me.MoveCachedCoverImage(package.CoverImage)

            ' MoveCachedMediaFiles keeps going past a failing chapter, so files already moved stay
            ' in the cache even when False means the record is not updated.
            If Me.MoveCachedMediaFiles(package) Then
               infoUpdater.UpdateRecordCacheInfo(package)
            End If

         Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, _
                                                     "An error occurred while moving the cache data to ElvaRia Publisher's local cache repository.", _
                                                     "{B8DA986E-18CD-4213-96BD-75CADFC4C777}")
         Finally
            If infoUpdater IsNot Nothing Then
               infoUpdater.Dispose()
            End If
         End Try
      End Sub

      ''' <summary>
      ''' Moves the cached cover image to local cache repository.
      ''' </summary>
      ''' <param name="coverImage">The object to represent the information of
      ''' cover image file.</param>
      ''' <returns>True if the operation succeeds; otherwise, False.</returns>
      Private Function MoveCachedCoverImage(coverImage As ClkPackage.AttachedFile) As Boolean

         ' The cover's CachedData is itself an AttachedFile, and it is the source that gets copied
         ' or moved.
         If coverImage Is Nothing OrElse coverImage.CachedData Is Nothing Then
            Return False
         End If

         Try
            Dim canUseFileResource = False
            Dim canUsePathResource = False
            Dim cachedData As ClkPackage.AttachedFile = coverImage.CachedData

            ' Chooses the source. An empty Path with Location 0 or above means copying an embedded
            ' resource through CopyTo; a non-empty Path that exists means moving that file. For
            ' example, Path "a.jpg" that does not exist sets neither flag, and the function
            ' returns False without touching the cache.
            If String.IsNullOrEmpty(cachedData.Path) Then
               If cachedData.Location >= 0 Then
                  canUseFileResource = True
               End If
            Else
               If File.Exists(cachedData.Path) Then
                  canUsePathResource = True
               End If
            End If

            If canUseFileResource OrElse _
               canUsePathResource Then

               ' Yields "Cache\Home\CoverImages\" below the cache root; Path.Combine keeps the
               ' root's trailing separator from doubling.
               Dim relativeCoverImageCacheDirPath = String.Format("{0}{1}", _
                  "Cache\Home\", _
                  "CoverImages\")

               Dim fullCoverImageCacheDirPath = Path.Combine(Me.localCacheDirPath, _
                                                             relativeCoverImageCacheDirPath)

               Me.CreateDirectoryIfNotExists(fullCoverImageCacheDirPath)

               ' For a record ID of 42 the name is "CVCI_42.jpg". Any existing file of that name
               ' is deleted first, because File.Move throws when the destination already exists.
               Dim imageFileName = String.Format("{0}{1}{2}", _
                                                 "CVCI_", _
                                                 cachedData.Record.ID, _
                                                 ".jpg")

               Dim imageFilePath = Path.Combine(fullCoverImageCacheDirPath, _
                                                imageFileName)

               If File.Exists(imageFilePath) Then
                  File.Delete(imageFilePath)
               End If

               If canUseFileResource Then
                  cachedData.CopyTo(imageFilePath)
               ElseIf canUsePathResource Then
                  ' After the move, Path is cleared so the object no longer points at the vanished
                  ' source file.
                  File.Move(cachedData.Path, imageFilePath)
                  cachedData.Path = String.Empty
               End If

               ' Success is judged only by whether the destination file now exists, for both copy
               ' and move.
               If File.Exists(imageFilePath) Then
                  Return True
               End If
            End If

            Return False

         Catch ex As Threading.ThreadAbortException
            Throw

         Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, _
                                                     Nothing, _
                                                     "{9BC14695-ED61-46d3-B383-35928BFE19F5}")
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Moves the cached media files to local cache repository.
      ''' </summary>
      ''' <param name="package">The ElvaRia Publisher content package.</param>
      ''' <returns>True if the operation succeeds; otherwise, False.</returns>
      Private Function MoveCachedMediaFiles(package As ClkPackage) As Boolean

         ' Starts True and only ever changes to False, so a package with no chapters reports
         ' success and one failing chapter makes the whole result False.
         Dim result = True

         Try

            For Each chapter As ClkPackage.Chapter In package.Chapters
               ' LocalCacheResolution belongs to the package but is tested per chapter, so every
               ' chapter takes the same branch: with it, a copy from the chapter's binary file;
               ' without it, a move of the chapter's CachedData.
               If Not String.IsNullOrEmpty(package.LocalCacheResolution) Then
                  '
                  ' An exact local cache resolution is specified.
                  '
                  If Not Me.CopyCacheFromChapterFile(chapter, _
                                                     package.LocalCacheResolution) Then
                     LoggerManager(Of CvLogger).RecordMessage(Nothing, _
                                                              String.Format("Failed to copy the local cache data from chapter data in binary data path. Content Title: {0}; Chapter ID: {1}; Resolution: {2}", _
                                                                            package.Title, _
                                                                            chapter.ID, _
                                                                            package.LocalCacheResolution), _
                                                              "{3FA1C0A6-91F0-4920-B164-7855767F4D10}")
                     result = False
                  End If
               Else
                  If Not Me.MoveCachedMediaFile(chapter) Then
                     LoggerManager(Of CvLogger).RecordMessage(Nothing, _
                                                              String.Format("Failed to copy the local cache data. Content Title: {0}; Chapter ID: {1}", _
                                                                            package.Title, _
                                                                            chapter.ID), _
                                                              "{2B0BA642-A36E-4FA2-BC62-CD861747CB4F}")
                     result = False
                  End If
               End If
            Next

            Return result

         Catch ex As Threading.ThreadAbortException
            Throw

         Catch ex As Exception
            ' An exception here, such as a Nothing Chapters collection, ends the loop, so the
            ' remaining chapters are not processed.
            LoggerManager(Of CvLogger).RecordMessage(ex, _
                                                     Nothing, _
                                                     "{E9A3CEDC-AF1B-489c-9EF1-37B1A92344BE}")
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Copies a chapter's raw file into the Media cache under a resolution-specific name. For
      ''' checksum "ab12" and resolution "720" the target is "CV_ab12_MP4_720.cache". The source is
      ''' binaryDirPath\Files\&lt;ID&gt;&lt;Extension&gt;, for example "Files\7.mp4" for ID 7, and
      ''' it is copied, so it stays in place.
      ''' </summary>
      Private Function CopyCacheFromChapterFile(chapter As ClkPackage.Chapter, _
                                                resolution As String) As Boolean
         Try
            Dim relativeCacheDirPath = _
               String.Format("{0}{1}", _
                             "Cache\Home\", _
                             "Media\")

            Dim mediaFileDirPath = Path.Combine(Me.localCacheDirPath, _
                                                relativeCacheDirPath)

            Me.CreateDirectoryIfNotExists(mediaFileDirPath)

            Dim localCacheFileName = String.Format("CV_{0}_MP4_{1}{2}", _
                                                   chapter.Checksum, _
                                                   resolution, _
                                                   ".cache")

            Dim targetFilePath = Path.Combine(mediaFileDirPath, _
                                              localCacheFileName)

            ' An existing target counts as success and is left untouched; this also keeps the
            ' File.Copy below, which does not overwrite, from throwing.
            If File.Exists(targetFilePath) Then
               LoggerManager(Of CvLogger).RecordMessage(Nothing, _
                                                        String.Format("The local cache file already exists. Cache File Name: {0}", _
                                                                      localCacheFileName), _
                                                        "{D5939AD2-F35E-4591-8490-AFDAA1E6F248}")
               Return True
            End If

            ' Only positive chapter IDs map to a file in the binary Files folder.
            If chapter IsNot Nothing AndAlso _
               chapter.ID > 0 Then
               Dim chapterFileDirPath = Path.Combine(Me.binaryDirPath, "Files\")
               Dim chapterFileName = String.Format("{0}{1}", chapter.ID, chapter.Extension)
               Dim chapterFile = Path.Combine(chapterFileDirPath, chapterFileName)

               If File.Exists(chapterFile) Then
                  File.Copy(chapterFile, targetFilePath)
                  Return True
               End If
            End If

         Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, _
                                                     Nothing, _
                                                     "{9C78340D-6FD9-4660-8244-1AFF55B21DEE}")
         End Try

         ' Reached when the ID is not positive, the source file is missing, or an exception was
         ' logged.
         Return False
      End Function

      ''' <summary>
      ''' Moves the cached media files to local cache repository.
      ''' </summary>
      ''' <param name="chapter">The object to represent the information of an
      ''' media file.</param>
      ''' <returns>True if the operation succeeds; otherwise, False.</returns>
      Private Function MoveCachedMediaFile(chapter As ClkPackage.Chapter) As Boolean

         If chapter Is Nothing OrElse _
            chapter.CachedData Is Nothing Then
            Return False
         End If

         Try
            ' CachedData may be a Chapter or a ContentCache; any other type matches neither branch
            ' and leaves result False.
            Dim result = False
            Dim canUseFileResource = False
            Dim canUsePathResource = False

            Dim relativeMediaFileCacheDirPath = String.Format("{0}{1}", _
               "Cache\Home\", _
               "Media\")

            Dim mediaFileCacheDirPath = Path.Combine(Me.localCacheDirPath, _
               relativeMediaFileCacheDirPath)

            Me.CreateDirectoryIfNotExists(mediaFileCacheDirPath)

            ' In the Chapter branch the cache name comes from the checksum, e.g. "CV_ab12.cache",
            ' and the file is encrypted in place after it lands.
            If TypeOf chapter.CachedData Is ClkPackage.Chapter Then
               Dim chapterData As ClkPackage.Chapter = CType(chapter.CachedData, _
                                                             ClkPackage.Chapter)

               If String.IsNullOrEmpty(chapterData.Path) Then
                  If chapterData.Location >= 0 Then
                     canUseFileResource = True
                  End If
               Else
                  If File.Exists(chapterData.Path) Then
                     canUsePathResource = True
                  End If
               End If

               If canUseFileResource OrElse _
                  canUsePathResource Then

                  Dim cacheFileName = String.Format("{0}{1}{2}", _
                                                    "CV_", _
                                                    chapter.Checksum, _
                                                    ".cache")

                  Dim cacheFilePath = Path.Combine(mediaFileCacheDirPath, _
                                                   cacheFileName)

                  If File.Exists(cacheFilePath) Then
                     File.Delete(cacheFilePath)
                  End If

                  If canUseFileResource Then
                     chapterData.CopyTo(cacheFilePath)
                  Else
                     File.Move(chapterData.Path, cacheFilePath)
                     chapterData.Path = String.Empty
                  End If

                  If File.Exists(cacheFilePath) Then
                     ' The Using block disposes CvCrypto even if EncryptFile throws, and in that
                     ' case result stays False and the general handler logs the exception.
                     Using enc As CvCrypto = New CvCrypto()
                        enc.EncryptFile(cacheFilePath)
                     End Using
                     result = True
                  End If
               End If

            ElseIf TypeOf chapter.CachedData Is ClkPackage.ContentCache Then
               ' In the ContentCache branch the file name comes from the cache entry's Title
               ' rather than the checksum, and the file is not encrypted.
               Dim chapterLocalCacheData As ClkPackage.ContentCache = _
                  CType(chapter.CachedData, _
                        ClkPackage.ContentCache)

               If String.IsNullOrEmpty(chapterLocalCacheData.Path) Then
                  If chapterLocalCacheData.Location >= 0 Then
                     canUseFileResource = True
                  End If
               Else
                  If File.Exists(chapterLocalCacheData.Path) Then
                     canUsePathResource = True
                  End If
               End If

               If canUseFileResource OrElse _
                  canUsePathResource Then

                  ' GetFullPath collapses ".." segments, so the containment check below sees the
                  ' real target. A Title of "..\x.cache" resolves to Cache\Home\x.cache, outside
                  ' Media\, and is rejected.
                  Dim cacheFilePath = Path.GetFullPath(Path.Combine(mediaFileCacheDirPath, _
                                                                    chapterLocalCacheData.Title))

                  ' Rejected before any delete or move, so nothing on disk changes for an invalid
                  ' name.
                  If Not IsPathInsideDirectory(cacheFilePath, mediaFileCacheDirPath) Then
                     LoggerManager(Of CvLogger).RecordMessage(Nothing, _
                                                              String.Format("The local cache file name is not valid. Cache File Name: {0}", _
                                                                            chapterLocalCacheData.Title), _
                                                              "{3007C3E3-FF71-4a09-88D5-8BA550EED4B9}")
                     Return False
                  End If

                  If File.Exists(cacheFilePath) Then
                     File.Delete(cacheFilePath)
                  End If

                  If canUseFileResource Then
                     chapterLocalCacheData.CopyTo(cacheFilePath)
                  Else
                     File.Move(chapterLocalCacheData.Path, cacheFilePath)
                     chapterLocalCacheData.Path = String.Empty
                  End If

                  ' Unlike the Chapter branch, success here does not check that the destination
                  ' exists afterwards.
                  result = True
               End If
            End If

            Return result

         Catch ex As Threading.ThreadAbortException
            Throw

         Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, _
                                                     Nothing, _
                                                     "{3007C3E3-FF71-4a09-88D5-8BA550EED4B9}")
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Moves the cached thumbnail image to local cache repository.
      ''' </summary>
      ''' <param name="chapter">The object represent the information of
      ''' media thumbnail file.</param>
      ''' <returns>True if the operation succeeds; otherwise, False.</returns>
      Private Function MoveCachedMediaThumbnailFile(chapter As ClkPackage.Chapter) As Boolean

         If chapter Is Nothing OrElse _
            chapter.Thumbnail Is Nothing Then
            Return False
         End If

         Dim result = False
         Dim canUseFileResource = False
         Dim canUsePathResource = False

         Try
            Dim cachedData As ClkPackage.AttachedFile = chapter.Thumbnail

            If String.IsNullOrEmpty(cachedData.Path) Then
               If cachedData.Location >= 0 Then
                  canUseFileResource = True
               End If
            Else
               If File.Exists(cachedData.Path) Then
                  canUsePathResource = True
               End If
            End If

            If canUseFileResource OrElse _
               canUsePathResource Then

               Dim relativeThumbnailFileDirPath = String.Format("{0}{1}", _
                  "Cache\Home\", _
                  "Thumbnails\")

               Dim fullThumbnailFileDirPath = Path.Combine(Me.localCacheDirPath, _
                                                           relativeThumbnailFileDirPath)

               Me.CreateDirectoryIfNotExists(fullThumbnailFileDirPath)

               Dim thumbnailFileName = String.Format("{0}{1}{2}", _
                                                     "CVCH_", _
                                                     chapter.Checksum, _
                                                     ".jpg")

               Dim thumbnailFilePath = Path.Combine(fullThumbnailFileDirPath, _
                                                    thumbnailFileName)

               ' Deleted first because File.Move does not overwrite; the copy path replaces it as
               ' well.
               If File.Exists(thumbnailFilePath) Then
                  File.Delete(thumbnailFilePath)
               End If

               If canUseFileResource Then
                  cachedData.CopyTo(thumbnailFilePath)
               Else
                  File.Move(cachedData.Path, thumbnailFilePath)
                  cachedData.Path = String.Empty
               End If

               ' As with the cover image, only the presence of the destination file decides the
               ' result.
               If File.Exists(thumbnailFilePath) Then
                  result = True
               End If
            End If
            Return result

         Catch ex As Threading.ThreadAbortException
            Throw

         Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, _
                                                     Nothing, _
                                                     "{B8AA516E-FC0A-432b-B30B-0BC9EE457615}")
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Determines whether the cached data in binary data path is ready for moving.
      ''' </summary>
      ''' <returns>True if data is ready; otherwise, False.</returns>
      Private Function IsDestinationDataReady() As Boolean

         Try
            ' Length is safe to read because the constructor and setter store String.Empty instead
            ' of Nothing.
            If Me.DatabasePath.Length = 0 Then
               Throw New ArgumentException("No database path is found.")
            End If

            If Not File.Exists(Me.DatabasePath) Then
               Throw New FileNotFoundException(String.Format("Cannot find the database. File: {0}", _
                                                             Me.DatabasePath))
            End If

            ' The binary path only has to be non-empty; unlike the database file, it is not
            ' required to exist on disk.
            If Me.BinaryPath.Length = 0 Then
               Throw New ArgumentException("No binary data path is found.")
            End If

            Return True

         Catch ex As Threading.ThreadAbortException
            Throw

         Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, _
                                                     Nothing, _
                                                     "{31AE7A6E-BBB8-403d-8F2C-4A2B6320548D}")
            Return False
         End Try
      End Function

      ''' <summary>
      ''' The directory is normalized to end in exactly one separator, so "C:\c\Media" does not
      ''' match a sibling such as "C:\c\MediaX\a.cache". The length test rejects the directory
      ''' itself, and the comparison ignores case.
      ''' </summary>
      Private Shared Function IsPathInsideDirectory(filePath As String, _
                                                    dirPath As String) As Boolean
         Dim fullDirPath = Path.GetFullPath(dirPath).TrimEnd(Path.DirectorySeparatorChar, _
                                                             Path.AltDirectorySeparatorChar) & _
                           Path.DirectorySeparatorChar
         Dim fullFilePath = Path.GetFullPath(filePath)

         Return fullFilePath.Length > fullDirPath.Length AndAlso _
                fullFilePath.StartsWith(fullDirPath, StringComparison.OrdinalIgnoreCase)
      End Function

      ''' <summary>
      ''' A null path throws NullReferenceException and an empty path throws ArgumentException;
      ''' every caller catches these inside its Try. Directory.CreateDirectory builds any missing
      ''' parents, so "Cache\Home\Media\" is created in one call.
      ''' </summary>
      Private Sub CreateDirectoryIfNotExists(destinationDirPath As String)
         If destinationDirPath Is Nothing Then
            Throw New NullReferenceException("{F8CF4C65-31FA-4e95-A04F-E8A6A62AF728}")
         End If

         If destinationDirPath.Length = 0 Then
            Throw New ArgumentException("{ADC2D8C0-0B6B-432d-B701-DA95F2A08FDD}")
         End If

         If Not Directory.Exists(destinationDirPath) Then
            Directory.CreateDirectory(destinationDirPath)
         End If
      End Sub

   End Class

End Namespace

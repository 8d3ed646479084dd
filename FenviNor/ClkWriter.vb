' Packs a package's cover image, chapter files with subtitles, image files, resources, optional
' cached data and an XML metadata description into one binary container file, and can unpack such
' a container into a temporary folder. Building appends each payload to one stream in a fixed
' order. For each payload it records a footer entry holding a tag, start offset, stored name and
' byte length, then writes the dataset as XML and finally the padded footer string. The running
' offset, footer and metadata dataset live in a ClkWriterInfo shared by every Build step, so the
' steps must run in the order BuildPackage calls them. Extraction copies each item into a
' subfolder of the designated temporary folder, registers it for automatic deletion, fills missing
' checksums and durations, and reports chapter progress through an event.
Imports System.IO
Imports System.Threading
Imports FenviNor.ActionExtension
Imports FenviNor.CvCache
Imports FenviNor.CvReader
Imports FenviNor.CvCopier

Friend Class ClkWriter
    Implements IDisposable

#Region "Variables and Constants"
    ''' <summary>
    ''' Set once by Dispose, which makes repeated disposal a no-op.
    ''' </summary>
    Private disposedValue As Boolean = False
    ''' <summary>
    ''' Package being written or extracted; cleared on Dispose, after which ExtractClkFile rejects
    ''' the call with ArgumentException.
    ''' </summary>
    Private package As ClkPackage = Nothing
    ''' <summary>
    ''' Number of chapters finished in ExtractChapterFiles; numerator of GetChapterProgress.
    ''' </summary>
    Private m_intCurrentExtractingChapter As Integer
    ''' <summary>
    ''' Backing field of AllowDurationCalculation; only ExtractChapterFiles reads it.
    ''' </summary>
    Private blAllowDurationCalculation As Boolean = True
    ''' <summary>
    ''' Computes MD5 checksums and video durations during building and extraction; created in the
    ''' constructor and disposed by this class.
    ''' </summary>
    Private cal As CvCalculator
    ''' <summary>
    ''' Streams each payload into the container writer; created in the constructor and disposed by
    ''' this class.
    ''' </summary>
    Private copier As CvFileCopier
#End Region

#Region "Properties"
    Public ReadOnly Property Disposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property

    ''' <summary>
    ''' Supplies the temporary folder and auto-delete list. Extraction requires it; building only
    ''' hands it on to the cache writer.
    ''' </summary>
    Private designatedCtrlTmpFile As CvTempFileController = Nothing

    Public Property DesignatedTempFileController() As CvTempFileController
        Get
            Return designatedCtrlTmpFile
        End Get
        Set(ByVal value As CvTempFileController)
            designatedCtrlTmpFile = value
        End Set
    End Property

    ''' <summary>
    ''' When False, BuildPackage omits the cached-data section; extraction still attempts cache
    ''' extraction regardless.
    ''' </summary>
    Public Property IncludingCachedFiles As Boolean = True
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Creates the helper objects; reachable only through the public constructor, so a writer never
    ''' exists without a package.
    ''' </summary>
    Private Sub New()
        cal = New CvCalculator
        copier = New CvFileCopier
    End Sub

    Public Sub New(ByVal package As ClkPackage)
        Me.New()

        ' A null package is rejected up front with NullReferenceException rather than
        ' ArgumentNullException, so callers that catch by type must expect that.
        If package Is Nothing Then Throw New NullReferenceException("Parent CLK file cannot be empty.")
        Me.package = package
    End Sub
#End Region

#Region "IDisposable Members"
    ''' <summary>
    ''' Releases the calculator and copier and drops the package and temp controller references; the
    ''' disposedValue guard makes a second call do nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal blDisposing As Boolean)
        If Not Me.disposedValue Then
            If copier IsNot Nothing Then
                copier.Dispose()
            End If
            If cal IsNot Nothing Then
                cal.Dispose()
            End If
            package = Nothing
            designatedCtrlTmpFile = Nothing

            disposedValue = True
        End If
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Package Builder"
    ''' <summary>
    ''' Any existing file at destFilePath is replaced. Sections are written in the order cover,
    ''' chapters, images, resources, cache, metadata XML, footer. Each step starts at the offset the
    ''' previous one left in writerInfo, so changing the order changes every later footer offset.
    ''' </summary>
    Public Sub BuildPackage(ByVal destFilePath As String)
        Dim fiPack As FileInfo = Nothing
        Dim writerInfo As ClkWriterInfo = Nothing

        Try
            writerInfo = New ClkWriterInfo
            fiPack = New FileInfo(destFilePath)
            ' Clearing the attributes first lets a read-only existing file be deleted; CreateNew
            ' below would fail if the file were still there.
            If fiPack.Exists Then
                fiPack.Attributes = FileAttributes.Normal
                fiPack.Delete()
            End If
            writerInfo.ClkFileStream = New FileStream(fiPack.FullName, FileMode.CreateNew, FileAccess.Write)
            writerInfo.ClkFileWriter = New BinaryWriter(writerInfo.ClkFileStream)

            ' Only fills the metadata dataset and writes no bytes, so it may run before any
            ' payload; the cover file name it records matches the name used in the cover footer
            ' entry.
            BuildMainInfoData(writerInfo)
            BuildCoverImageData(writerInfo)
            BuildChapterData(writerInfo)
            BuildImageCollectionData(writerInfo)
            BuildResourceData(writerInfo)
            If IncludingCachedFiles Then
                BuildCachedData(writerInfo)
            End If
            ' Runs after all payload steps so the XML includes the rows they added.
            BuildMetaXmlData(writerInfo)
            ' BinaryWriter writes the string with a length prefix. PadRight fills a short footer
            ' with dots up to ClkReader.DEFAULT_FOOTER_LENGTH characters; a longer footer is left
            ' as it is and not cut.
            writerInfo.ClkFileWriter.Write(writerInfo.Footer.PadRight(ClkReader.DEFAULT_FOOTER_LENGTH, "."c))
        Catch ex As ThreadAbortException
            Throw
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurs while packing files. Package: {0}", package.Title), "{D501A4ED-2082-4700-958A-82D2EF35CDE9}")
            Throw
        Finally
            ' Closing the BinaryWriter also closes its stream; the stream is closed separately for
            ' the case where the writer was never created.
            If writerInfo IsNot Nothing Then
                If writerInfo.ClkFileWriter IsNot Nothing Then writerInfo.ClkFileWriter.Close()
                If writerInfo.ClkFileStream IsNot Nothing Then writerInfo.ClkFileStream.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies the package's descriptive fields into one VideoDetails row; no payload bytes are
    ''' written here.
    ''' </summary>
    Private Sub BuildMainInfoData(writerInfo As ClkWriterInfo)
        Dim drMain As ElvaRiaVideo.VideoDetailsRow = Nothing
        drMain = writerInfo.MetaData.VideoDetails.NewVideoDetailsRow
        drMain.VideoTitle = package.Title
        drMain.Duration = package.Duration
        drMain.ProdYear = package.Year
        drMain.Producer = package.Producer
        drMain.Country = package.Country
        drMain.ItemCode = package.Identifier
        drMain.Distributor = package.Distributor
        drMain.Level = package.GradeLevel
        If package.CoverImage IsNot Nothing Then
            drMain.CoverImage = Path.GetFileName(package.CoverImage.Path)
        Else
            drMain.CoverImage = String.Empty
        End If
        drMain.Description = package.Description
        drMain.Attributes = package.Attributes
        drMain.ObjectTypeId = package.Package_Type
        drMain.Publisher = package.Publisher
        drMain.Source = package.Source
        drMain.IntendedAudienceValue = package.IntendedAudienceValue
        drMain.AudienceRatingID = package.AudienceRatingID
        drMain.CopyrightNotice = package.CopyrightNotice
        ' Series is left unset when there is no series or its name is empty.
        If package.Series IsNot Nothing AndAlso Not String.IsNullOrEmpty(package.Series.Name) Then drMain.Series = package.Series.Name
        writerInfo.MetaData.VideoDetails.Rows.Add(drMain)

        ' Empty tag names are skipped; a failure on one tag is logged and the remaining tags are
        ' still added.
        If package.Tags.Count > 0 Then
            For Each tg As CvTag In package.Tags
                Try
                    If tg.Name.Length > 0 Then
                        writerInfo.MetaData.Tags.AddTagsRow(tg.Name)
                    End If
                Catch ex As ThreadAbortException
                    Throw
                Catch ex As Exception
                    Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while writing tag info to clk file. file: {0}, tag: {1}", package.ClkFileInfo.FullName, tg.Name), "{809E0AA4-4CBD-4da9-800C-403F78FCC844}")
                End Try
            Next
        End If

        ' A LocalCache row is added only when a resolution string is present.
        If Not String.IsNullOrEmpty(package.LocalCacheResolution) Then
            writerInfo.MetaData.LocalCache.AddLocalCacheRow(package.LocalCacheResolution)
        End If
    End Sub

    ''' <summary>
    ''' Appends every chapter whose source file exists, each followed by its subtitle when present.
    ''' Stored names are numbered from 1 in the order of chapters that succeed, so a chapter skipped
    ''' before its data is written leaves no gap. With chapters A, B and C where B's reader cannot
    ''' be opened, A and C are stored as 1 and 2.
    ''' </summary>
    Private Sub BuildChapterData(writerInfo As ClkWriterInfo)
        Dim i As Integer = 1

        For Each c As ClkPackage.Chapter In package.Chapters
            If Not String.IsNullOrEmpty(c.Path) AndAlso File.Exists(c.Path) Then
                Dim dr As ElvaRiaVideo.VideoChaptersRow = Nothing
                Dim reader As ICvReader = Nothing
                Dim entryWritten As Boolean = False

                Try
                    dr = writerInfo.MetaData.VideoChapters.NewVideoChaptersRow
                    dr.ChapterTitle = c.Title
                    ' Stored name is the counter plus the chapter's extension, e.g. 3 and ".mp4"
                    ' give "3.mp4".
                    dr.ChapterFile = String.Format("{0}{1}", i, c.Extension)
                    dr.Checksum = c.Checksum
                    dr.Duration = c.Time
                    writerInfo.MetaData.VideoChapters.Rows.Add(dr)
                    ' A positive package ID selects the encrypted reader, otherwise the plain
                    ' reader; the footer length comes from the reader's DataSize rather than from
                    ' the source file size.
                    If package.ID > 0 Then
                        reader = New CvEncryptedFileReader(c.Path)
                    Else
                        reader = New CvNormalFileReader(c.Path)
                    End If
                    ' Footer entry format is tag|offset|name|length|. With the offset at 5000 and
                    ' a DataSize of 2000, this appends "v|5000|3.mp4|2000|" and moves the offset
                    ' to 7000.
                    writerInfo.Footer += String.Format("{0}|{1}|{2}|{3}|", "v", writerInfo.StreamStartPosition, dr.ChapterFile, reader.DataSize)
                    writerInfo.StreamStartPosition += reader.DataSize
                    ' Set before copying: once the footer claims these bytes, any later failure
                    ' must abort the package, because the offsets of every following entry would
                    ' no longer match the stream.
                    entryWritten = True
                    copier.CopyFile(reader, writerInfo.ClkFileWriter)

                    If c.SubtitleFile IsNot Nothing Then
                        If Not String.IsNullOrEmpty(c.SubtitleFile.Path) AndAlso File.Exists(c.SubtitleFile.Path) Then
                            Dim drSub As ElvaRiaVideo.VideoChapterSubtitlesRow = Nothing
                            Dim subtitleFileStream As FileStream = Nothing

                            Try
                                drSub = writerInfo.MetaData.VideoChapterSubtitles.NewVideoChapterSubtitlesRow()
                                ' Subtitle name reuses the chapter's number, so chapter "3.mp4"
                                ' gets "3.srt".
                                drSub.SubtitleFile = Convert.ToString(i) & ".srt"
                                writerInfo.MetaData.VideoChapterSubtitles.AddVideoChapterSubtitlesRow(drSub)

                                subtitleFileStream = New FileStream(c.SubtitleFile.Path, FileMode.Open, FileAccess.Read)
                                writerInfo.Footer += String.Format("{0}|{1}|{2}|{3}|", "vs", writerInfo.StreamStartPosition, _
                                                                         drSub.SubtitleFile, subtitleFileStream.Length)
                                writerInfo.StreamStartPosition += subtitleFileStream.Length
                                copier.CopyFile(subtitleFileStream, writerInfo.ClkFileWriter)
                            Catch ex As ThreadAbortException
                                Throw
                            Catch ex As Exception
                                Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while packing subtitle file. Chapter Title: " & c.Title, "{93CE87E4-E6CD-4f16-8712-B1319D4E4718}")
                                ' StreamStartPosition moves as soon as the footer entry is added.
                                ' A mismatch with the real stream position therefore means the
                                ' entry was recorded and the package must fail. An equal position
                                ' means nothing was recorded, and the chapter keeps going without
                                ' its subtitle. This relies on StreamStartPosition matching the
                                ' stream position between entries.
                                If writerInfo.ClkFileStream.Position <> writerInfo.StreamStartPosition Then Throw
                                'Skip the subtitle if an error occurs before its data is written. Because this is not a fetal issue.
                            Finally
                                If subtitleFileStream IsNot Nothing Then subtitleFileStream.Close()
                            End Try
                        End If
                    End If

                    ' Counter advances only after the chapter and its subtitle are done, so a
                    ' skipped chapter does not use up a number.
                    i += 1
                Catch ex As ThreadAbortException
                    Throw
                Catch ex As Exception
                    Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while packing chapter. File: {0}; Title: {1}", package.Title, c.Title), "{3C75B540-7645-4a2f-9111-78FB854A6913}")
                    ' Once the footer entry exists the error is rethrown; otherwise the half-built
                    ' row is removed so the metadata never names a chapter file that has no data.
                    If entryWritten Then Throw
                    If dr IsNot Nothing AndAlso dr.RowState <> DataRowState.Detached Then dr.Table.Rows.Remove(dr)
                    'Skip the chapter if an error occurs before its data is written. Because this is not a fetal issue.
                Finally
                    If reader IsNot Nothing Then
                        reader.Dispose()
                    End If
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same scheme as chapters, with tag "ic" and no subtitles. The counter starts again at 1, so
    ''' image and chapter names can coincide and are told apart by tag.
    ''' </summary>
    Private Sub BuildImageCollectionData(writerInfo As ClkWriterInfo)
        Dim i As Integer = 1
        For Each img As ClkPackage.Image In package.Images
            If Not String.IsNullOrEmpty(img.Path) AndAlso File.Exists(img.Path) Then
                Dim dr As ElvaRiaVideo.ImageFilesRow = Nothing
                Dim reader As ICvReader = Nothing
                Dim entryWritten As Boolean = False

                Try
                    dr = writerInfo.MetaData.ImageFiles.NewImageFilesRow
                    dr.Title = img.Title
                    Dim fileName = String.Format("{0}{1}", i, img.Extension)
                    dr.FileName = fileName
                    dr.Checksum = img.Checksum
                    dr.Rotate = img.Rotate
                    writerInfo.MetaData.ImageFiles.Rows.Add(dr)
                    If package.ID > 0 Then
                        reader = New CvEncryptedFileReader(img.Path)
                    Else
                        reader = New CvNormalFileReader(img.Path)
                    End If
                    writerInfo.Footer += String.Format("{0}|{1}|{2}|{3}|", "ic", writerInfo.StreamStartPosition, fileName, reader.DataSize)
                    writerInfo.StreamStartPosition += reader.DataSize
                    entryWritten = True
                    copier.CopyFile(reader, writerInfo.ClkFileWriter)
                    i += 1
                Catch ex As ThreadAbortException
                    Throw
                Catch ex As Exception
                    Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while packing image collection file. File: {0}; Title: {1}", package.Title, img.Title), "{4431E5C6-A881-48F8-9008-E758799BA94C}")
                    ' Rethrow or roll back the row under the same rule as for chapters.
                    If entryWritten Then Throw
                    If dr IsNot Nothing AndAlso dr.RowState <> DataRowState.Detached Then dr.Table.Rows.Remove(dr)
                    'Skip the image if an error occurs before its data is written. Because this is not a fetal issue.
                Finally
                    If reader IsNot Nothing Then
                        reader.Dispose()
                    End If
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends each existing resource under tag "r" with a name numbered from 1. The length is the
    ''' raw file length, read without the encrypted or plain reader used for chapters and images.
    ''' </summary>
    Private Sub BuildResourceData(ByVal writerInfo As ClkWriterInfo)
        Dim i As Integer = 1

        For Each res As ClkPackage.Resource In package.Resources
            If Not String.IsNullOrEmpty(res.Path) AndAlso File.Exists(res.Path) Then
                Dim dr As ElvaRiaVideo.ResourcesRow = Nothing
                Dim resFile As FileStream = Nothing
                Try
                    dr = writerInfo.MetaData.Resources.NewResourcesRow
                    dr.ResourceTitle = res.Title
                    dr.Filename = (i.ToString & res.Extension)
                    ' A missing checksum is computed here and stored back on the package resource;
                    ' if MD5 fails, the row keeps whatever value was already there.
                    If String.IsNullOrEmpty(res.Checksum) Then
                        Try
                            res.Checksum = cal.MD5CalcFile(res.Path)
                        Catch ex As Exception
                            'Do nothing. Because this is not a fetal error.
                        End Try
                    End If
                    dr.Checksum = res.Checksum
                    writerInfo.MetaData.Resources.Rows.Add(dr)
                    ' Counter advances as soon as the row is added, before any bytes are copied.
                    i += 1

                    resFile = New FileStream(res.Path, FileMode.Open, FileAccess.Read)
                    writerInfo.Footer += String.Format("{0}|{1}|{2}|{3}|", "r", writerInfo.StreamStartPosition, dr.Filename, resFile.Length)
                    writerInfo.StreamStartPosition += resFile.Length
                    copier.CopyFile(resFile, writerInfo.ClkFileWriter)
                Catch ex As ThreadAbortException
                    Throw
                Catch ex As Exception
                    Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while packing resource. Resource Title: " & res.Title, "{5C56D2BD-DDB3-4c1d-A6EF-9CF90D26DF36}")
                    ' The same position test used for subtitles decides between failing the
                    ' package and skipping this resource.
                    If writerInfo.ClkFileStream.Position <> writerInfo.StreamStartPosition Then Throw
                    'Skip the resource if an error occurs before its data is written. Because this is not a fetal issue.
                Finally
                    If resFile IsNot Nothing Then resFile.Close()
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends the cover image as raw bytes under tag "i", named by its original file name so it
    ''' matches the CoverImage value written into the metadata row.
    ''' </summary>
    Private Sub BuildCoverImageData(ByVal writerInfo As ClkWriterInfo)
        If package.CoverImage IsNot Nothing AndAlso Not String.IsNullOrEmpty(package.CoverImage.Path) _
            AndAlso File.Exists(package.CoverImage.Path) Then
            Dim coverFile As FileStream = Nothing

            Try
                coverFile = New FileStream(package.CoverImage.Path, FileMode.Open, FileAccess.Read)
                writerInfo.Footer += String.Format("{0}|{1}|{2}|{3}|", "i", writerInfo.StreamStartPosition, _
                                                             Path.GetFileName(package.CoverImage.Path), coverFile.Length)

                writerInfo.StreamStartPosition += coverFile.Length
                copier.CopyFile(coverFile, writerInfo.ClkFileWriter)
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while packing cover image. Cover Image Path: {0}", package.CoverImage.Path), "{B59DA18A-2E61-430d-B1B1-4EB4409C655C}")
                ' Rethrow only if the footer offset no longer equals the stream position;
                ' otherwise the package is built without cover data.
                If writerInfo.ClkFileStream.Position <> writerInfo.StreamStartPosition Then Throw
                'Skip the cover image if an error occurs before its data is written. Because this is not a fetal issue.
            Finally
                If coverFile IsNot Nothing Then coverFile.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Delegates the cached-data section to ClkCacheWriter with the designated temp controller. It
    ''' gets the same writerInfo, so its output shares this stream, footer and offset. The cache
    ''' writer is disposed when done.
    ''' </summary>
    Private Sub BuildCachedData(writerInfo As ClkWriterInfo)
        Using cacheWriter As New ClkCacheWriter
            cacheWriter.DesignatedTempFileController = designatedCtrlTmpFile
            cacheWriter.BuildCachedData(writerInfo, package)
        End Using
    End Sub

    ''' <summary>
    ''' Writes metadata through a temporary file instead of memory and adds the same "x" footer
    ''' entry and bytes as BuildMetaXmlData.
    ''' </summary>
    Private Sub BuildMetaXmlData_File(ByVal writerInfo As ClkWriterInfo)
        ' GetTempFileName creates an empty file, which WriteXml then overwrites.
        Dim xmlFilePath As String = Path.GetTempFileName()

        writerInfo.MetaData.WriteXml(xmlFilePath)

        Using metaXmlFile As FileStream = New FileStream(xmlFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Using xmlReader As BinaryReader = New BinaryReader(metaXmlFile)
                writerInfo.Footer += String.Format("{0}|{1}|metadata.xml|{2}|", "x", writerInfo.StreamStartPosition, _
                                                         metaXmlFile.Length)
                writerInfo.StreamStartPosition += metaXmlFile.Length
                Dim metaBuffer = xmlReader.ReadBytes(metaXmlFile.Length)
                writerInfo.ClkFileWriter.Write(metaBuffer)
            End Using
        End Using

        ' Failure to delete the temporary XML file is ignored; its contents are already in the
        ' package.
        Try
            File.SetAttributes(xmlFilePath, FileAttributes.Normal)
            File.Delete(xmlFilePath)
        Catch ex As Exception
            'Reason: any error while file deletion is not a fatal error.
            'Therefore it's ignored in this app.
        End Try
    End Sub

    ''' <summary>
    ''' Serialises the metadata dataset to memory and appends it under tag "x" with the fixed name
    ''' metadata.xml.
    ''' </summary>
    Private Sub BuildMetaXmlData(writerInfo As ClkWriterInfo)
        Using ms As New MemoryStream
            writerInfo.MetaData.WriteXml(ms)
            ' WriteXml leaves the position at the end; without rewinding, ReadBytes would return
            ' nothing.
            ms.Position = 0
            Using xmlReader As BinaryReader = New BinaryReader(ms)
                writerInfo.Footer += String.Format("{0}|{1}|metadata.xml|{2}|", "x", writerInfo.StreamStartPosition, _
                                                                                         ms.Length)
                writerInfo.StreamStartPosition += ms.Length
                Dim metaBuffer = xmlReader.ReadBytes(ms.Length)
                writerInfo.ClkFileWriter.Write(metaBuffer)
            End Using
        End Using
    End Sub
#End Region

#Region "Package Extractor"
    ''' <summary>
    ''' Preconditions, in order: a package, an existing container file and a temp controller; the
    ''' controller's TempPath is created if missing. Chapter, image and resource failures propagate
    ''' to the caller, while cover and cached-data failures are only logged.
    ''' </summary>
    Public Sub ExtractClkFile()
        If package Is Nothing Then
            Throw New ArgumentException("No clk package is specified.")
        End If
        If package.ClkFileInfo Is Nothing Then
            Throw New FileNotFoundException("No clk file specified.")
        End If
        If Not package.ClkFileInfo.Exists Then
            Throw New FileNotFoundException(String.Format("Cannot find the specified clk file. File: {0}", package.ClkFileInfo.FullName))
        End If
        ' TempPath is joined to subfolder names by plain concatenation below, so it must end with
        ' a directory separator for them to land inside it.
        If designatedCtrlTmpFile IsNot Nothing Then
            CreateDirectoryIfNotExists(designatedCtrlTmpFile.TempPath)
        Else
            Throw New ArgumentException("No destination folder is provided.")
        End If

        ' Each step sets the items' Path in place, so after this call the package points at the
        ' extracted copies.
        ExtractCoverImage()
        ExtractChapterFiles()
        ExtractImageFiles()
        ExtractResourceFiles()

        Try
            Using cacheWriter As New ClkCacheWriter
                cacheWriter.DesignatedTempFileController = designatedCtrlTmpFile
                cacheWriter.ExtractCachedData(package)
            End Using
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while extracting cache data", "{EDB8C0E3-5732-4c7f-99E2-858054E996D8}")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the cover into CoverImages, named from its title and extension; every error except a
    ''' thread abort is logged and swallowed.
    ''' </summary>
    Private Sub ExtractCoverImage()
        Try
            ' A missing cover or a negative Location means there is nothing to extract.
            If package.CoverImage Is Nothing OrElse package.CoverImage.Location < 0 Then Exit Sub

            CreateDirectoryIfNotExists(designatedCtrlTmpFile.TempPath & "CoverImages\")
            package.CoverImage.Path = _
                    GetPathInFolder(designatedCtrlTmpFile.TempPath & "CoverImages\", _
                                    String.Format("{0}{1}", package.CoverImage.Title, package.CoverImage.Extension))
            ' Registered for deletion before copying, so a partly written file is cleaned up too.
            designatedCtrlTmpFile.AddToAutoDeleteList(package.CoverImage.Path)
            TryToDo(Sub() package.CoverImage.CopyTo(package.CoverImage.Path))
        Catch ex As ThreadAbortException
            Throw
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while extracting cover image.", "{40AB6D57-4CFB-41b1-8891-AE87F80E06AC}")
            'Do nothing here. Because this isn't a fatal issue.
        End Try
    End Sub

    ''' <summary>
    ''' Extracts every chapter into Files, named by chapter ID, and its subtitle into Subtitles,
    ''' then fills a missing checksum and duration. Copy failures abort extraction; checksum and
    ''' duration failures are only logged.
    ''' </summary>
    Private Sub ExtractChapterFiles()
        CreateDirectoryIfNotExists(designatedCtrlTmpFile.TempPath & "Files\")
        CreateDirectoryIfNotExists(designatedCtrlTmpFile.TempPath & "Subtitles\")

        ' Progress restarts at 0 and rises by one per finished chapter; with 4 chapters, the event
        ' after the second reports 0.5.
        m_intCurrentExtractingChapter = 0
        For i As Integer = 0 To package.Chapters.Count - 1
            Dim c As ClkPackage.Chapter = package.Chapters(i)

            Try
                ' GetPathInFolder throws if ID plus extension resolves outside Files, e.g. an
                ' extension that climbs out with "..\" segments.
                c.Path = GetPathInFolder(designatedCtrlTmpFile.TempPath & "Files\", CStr(c.ID) & c.Extension)
                designatedCtrlTmpFile.AddToAutoDeleteList(c.Path)
                TryToDo(Sub() c.CopyTo(c.Path))

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while extracting Chapter: " & c.Title & " (" & Convert.ToString(c.ID) & ")", "{D8675DE9-E0E8-44fd-AE10-F7D43826BDE7}")
                Throw
            End Try

            Try
                ' Filled only when empty; an MD5 failure leaves it empty and extraction continues.
                If String.IsNullOrEmpty(c.Checksum) Then c.Checksum = cal.MD5CalcFile(c.Path)
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while calculating the checksum. Record: {0}; Chapter: {1}", package.Title, c.Title), "{E465BC6C-4204-473d-A882-9F4AFA705866}")
            End Try

            Try
                ' Duration is measured only when none is stored and AllowDurationCalculation is
                ' on.
                If c.Time <= 0 And blAllowDurationCalculation Then
                    Dim time As Double = cal.CalculateVideoDuration(c.Path)
                    ' CInt rounds to the nearest integer with ties to even, so 12.5 becomes 12 and
                    ' 13.5 becomes 14.
                    c.Time = CInt(time)
                End If
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while calculating the duration. File: {0}; Chapter: {1}", package.Title, c.Title), "{27E4A14F-C5EA-4e24-ABE8-0198A414B0FC}")
            End Try

            ' Subtitle is named by chapter ID with ".srt"; unlike building, a subtitle failure
            ' here aborts extraction.
            If c.SubtitleFile IsNot Nothing Then
                Try
                    c.SubtitleFile.Path = GetPathInFolder(designatedCtrlTmpFile.TempPath & "Subtitles\", CStr(c.ID) & ".srt")
                    designatedCtrlTmpFile.AddToAutoDeleteList(c.SubtitleFile.Path)
                    TryToDo(Sub() c.SubtitleFile.CopyTo(c.SubtitleFile.Path))
                Catch ex As ThreadAbortException
                    Throw
                Catch ex As Exception
                    Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while extracting chapter subtitle. Chapter: {0}({1})", c.Title, c.ID), "{88C215B3-91AF-4ee4-AF4C-A1DCB23F3968}")
                    Throw
                End Try
            End If

            ' Progress is raised only after a chapter and its subtitle have both been extracted.
            m_intCurrentExtractingChapter += 1
            FireSaveToLibraryProgressEvent()
        Next
    End Sub

    ''' <summary>
    ''' Returns early for a null or empty image list, so the Images folder is created only when
    ''' there is something to put in it.
    ''' </summary>
    Private Sub ExtractImageFiles()
        If package.Images Is Nothing OrElse package.Images.Count <= 0 Then Exit Sub

        CreateDirectoryIfNotExists(designatedCtrlTmpFile.TempPath & "Images\")
        For i As Integer = 0 To package.Images.Count - 1
            Dim img As ClkPackage.Image = package.Images(i)

            Try
                img.Path = GetPathInFolder(designatedCtrlTmpFile.TempPath & "Images\", String.Format("{0}{1}", img.ID, img.Extension))
                designatedCtrlTmpFile.AddToAutoDeleteList(img.Path)
                TryToDo(Sub() img.CopyTo(img.Path))
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while extracting image file {0}: {1}", img.ID, img.Title), "{ECE5E412-0823-4604-BC31-9B30EA8B97F1}")
                Throw
            End Try

            ' Checksum is filled only for a copied file that has none stored; an MD5 failure here
            ' propagates and ends extraction.
            If String.IsNullOrEmpty(img.Checksum) AndAlso File.Exists(img.Path) Then
                img.Checksum = cal.MD5CalcFile(img.Path)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Extracts resources into Resources, named by resource ID and extension; copy errors abort,
    ''' checksum errors are only logged.
    ''' </summary>
    Private Sub ExtractResourceFiles()
        CreateDirectoryIfNotExists(designatedCtrlTmpFile.TempPath & "Resources\")

        For i As Integer = 0 To package.Resources.Count - 1
            Dim res As ClkPackage.Resource = package.Resources(i)

            Try
                res.Path = GetPathInFolder(designatedCtrlTmpFile.TempPath & "Resources\", CStr(res.ID) & res.Extension)
                designatedCtrlTmpFile.AddToAutoDeleteList(res.Path)
                TryToDo(Sub() res.CopyTo(res.Path))
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while extracting resource. Source: {0}; Resource: {1}", package.ClkFileInfo.FullName, res.Title), "{4693065E-58DF-43a0-BECB-4991AA1C13C2}")
                Throw
            End Try

            Try
                If String.IsNullOrEmpty(res.Checksum) Then res.Checksum = cal.MD5CalcFile(res.Path)
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while calculating resource checksum. Source: {0}; Resource: {1}", package.ClkFileInfo.FullName, res.Title), "{991BCE2B-D4B7-4c78-8954-D45AA9400FE9}")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Controls duration measurement during extraction only; building never reads it.
    ''' </summary>
    Public Property AllowDurationCalculation() As Boolean
        Get
            Return blAllowDurationCalculation
        End Get
        Set(ByVal value As Boolean)
            blAllowDurationCalculation = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Checks that fileName stays inside folder and returns their plain concatenation. Both are
    ''' resolved to absolute paths, with an empty folder meaning the current directory, and compared
    ''' case-insensitively with a trailing separator so "Files2" cannot pass for "Files". Folder
    ''' "C:\T\Files\" with name "..\a.srt" resolves to "C:\T\a.srt", fails the prefix test and
    ''' throws IOException.
    ''' </summary>
    Private Shared Function GetPathInFolder(folder As String, fileName As String) As String
        Dim fullFolder As String = Path.GetFullPath(If(String.IsNullOrEmpty(folder), ".", folder))
        If Not fullFolder.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            fullFolder &= Path.DirectorySeparatorChar
        End If
        Dim fullPath As String = Path.GetFullPath(Path.Combine(fullFolder, fileName))
        ' A rooted fileName also fails here, since Path.Combine then ignores the folder.
        If Not fullPath.StartsWith(fullFolder, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException(String.Format("The file name points outside of the destination folder. File: {0}", fileName))
        End If
        ' The unresolved concatenation is returned, so folder needs its own trailing separator for
        ' the result to match the path that was checked.
        Return folder & fileName
    End Function

    ''' <summary>
    ''' Creates dirPath when absent and returns True only in that case; a null or empty path throws
    ''' ArgumentException.
    ''' </summary>
    Private Function CreateDirectoryIfNotExists(dirPath As String) As Boolean
        If String.IsNullOrEmpty(dirPath) Then
            Throw New ArgumentException("No directory path is provided for creation.")
        End If

        If Not Directory.Exists(dirPath) Then
            Directory.CreateDirectory(dirPath)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Fraction of chapters extracted so far, from 0 to 1; zero chapters returns 0 instead of the
    ''' NaN that 0/0 would give.
    ''' </summary>
    Public Function GetChapterProgress() As Double
        If package.Chapters.Count = 0 Then Return 0

        Return m_intCurrentExtractingChapter / package.Chapters.Count
    End Function

    ''' <summary>
    ''' Builds progress arguments from GetChapterProgress and raises ProgressChanged.
    ''' </summary>
    Private Sub FireSaveToLibraryProgressEvent()
        Dim e As New ElvaRiaPackageImportProgressChangedEventArgs
        e.Progress = GetChapterProgress()
        OnProgressChanged(e)
    End Sub
#Region "Save To Library Progress Event"
    ''' <summary>
    ''' Raised synchronously on the extracting thread, once per extracted chapter.
    ''' </summary>
    Public Event ProgressChanged As ElvaRiaPackageImportProgressChangedHandler
    Protected Sub OnProgressChanged(ByVal e As ElvaRiaPackageImportProgressChangedEventArgs)
        RaiseEvent ProgressChanged(Me, e)
    End Sub
#End Region
End Class

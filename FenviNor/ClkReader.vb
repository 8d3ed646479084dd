' Loads a package's contents table and descriptive metadata into the ClkPackage passed to the
' constructor. ReadClkFileDetails runs two stages in a fixed order. First, ReadPackageFooter scans
' backward from the end of the package file for the pipe-delimited footer and turns each
' four-field entry into chapter, resource, image, cover-image, XML and subtitle records. Then
' LoadVideoDetails reads the XML entry that footer located and copies its fields onto the same
' package. The package held in hdlSrcClkPkg is the only shared state, and each stage reopens the
' file as a decrypting stream or a plain read-only stream depending on PackageDataEncrypted.
' Errors on single footer entries or metadata rows are logged and skipped, while failures to find
' the footer or load the XML are logged and rethrown.
Imports System.IO

Public Class ClkReader
    Implements IDisposable

    Public Const MIN_DATA_BUFFER_READ As Long = 1
    Public Const DEFAULT_FOOTER_LENGTH As Long = 1024
    Public Const DEFAULT_NUM_EOF_BYTE As Long = 2


    ''' <summary>
    ''' Upper bound, 5 * 1024 * 1024 = 5,242,880 bytes, on how far the backward footer scan may walk
    ''' from the end of the file before it gives up with an exception.
    ''' </summary>
    Private MAX_META_XML_SIZE As Long = 5 * 1024 * 1024 '5M

    ''' <summary>
    ''' Package that every stage reads its file path and encryption flag from and writes its results
    ''' into; set once in the constructor and only cleared by Dispose.
    ''' </summary>
    Private hdlSrcClkPkg As ClkPackage

    ''' <summary>
    ''' Decodes the single bytes tested for the '&gt;' marker and the footer text itself.
    ''' </summary>
    Private stdEncoding As Text.Encoding

    ''' <summary>
    ''' A missing package is rejected at once, so every later method can dereference hdlSrcClkPkg
    ''' without checking it.
    ''' </summary>
    Public Sub New(ByVal lpParentPkg As ClkPackage)

        If lpParentPkg Is Nothing Then
            Throw New NullReferenceException("Parent CLK file cannot be empty.")
        Else
            hdlSrcClkPkg = lpParentPkg
        End If

        stdEncoding = Text.Encoding.UTF8

    End Sub

    ''' <summary>
    ''' Only drops the reference to the package; the package itself is not disposed here and stays
    ''' usable by its owner.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        hdlSrcClkPkg = Nothing
    End Sub

    Public Sub ReadClkFileDetails()
        ' The footer must be read first: it fills XmlMetaInfo, which GetXmlMetaData requires, and
        ' creates the Chapters and Images entries that LoadVideoDetails later fills by position.
        Me.ReadPackageFooter()
        Me.LoadVideoDetails()
    End Sub

    ''' <summary>
    ''' Parses the footer into package records. Entries are groups of four fields (type, location,
    ''' file name, size), and a file name such as "3.mp4" gives ID 3, Title "3" and Extension
    ''' ".mp4".
    ''' </summary>
    Private Sub ReadPackageFooter()
        Dim iCount As Integer = 1
        Dim iEventImg As Integer = 1
        Dim iResource As Integer = 1
        Dim lngFooterLength As Long = 0
        Dim strFooter As String = ""
        Dim chrPkgEnd() As Char = {"."c, "|"c}
        Dim strItem As String = ""
        Dim strValue() As String = Nothing
        Dim strPart As String = String.Empty
        Dim xCache As CvCache.ClkCacheReader = Nothing

        Try

            ' GetFooterStringEx rethrows its own errors, so this check only covers a marker that
            ' was found with no text after it.
            strFooter = GetFooterStringEx()
            If String.IsNullOrEmpty(strFooter) Then
                Throw New Exception("Unable to get file footer.")
            End If

            ' Dots and pipes are stripped from both ends, so a leading or trailing separator does
            ' not create an empty first or last field.
            strItem = strFooter.Trim(chrPkgEnd)

            If String.IsNullOrEmpty(strItem) Then
                Throw New Exception("Unable to get file footer.")
            End If

            ' For example, "v|1024|3.mp4|5000|x|6024|meta.xml|800" splits into 8 fields, giving a
            ' chapter at 1024 of 5000 bytes and the XML entry at 6024 of 800 bytes.
            strValue = strItem.Split("|"c)
            lngFooterLength = strValue.Length

            ' Steps one entry (four fields) at a time. If the field count is not a multiple of
            ' four, the last partial entry fails with an index error inside the Try and is only
            ' logged.
            For i As Integer = 0 To lngFooterLength - 1 Step 4
                Dim strItemType As String = Nothing
                Try
                    strItemType = strValue(i).Trim
                    Dim strFileTitle As String
                    Dim intId As Integer
                    Dim strFileExt As String
                    Dim lngFileLocation As Long
                    Dim intFileSize As Long

                    strFileTitle = strValue(i + 2)
                    intId = 0

                    ' The title is the file name without its extension. Only an all-numeric name
                    ' yields a non-zero ID, so "meta.xml" keeps ID 0.
                    strFileTitle = Path.GetFileNameWithoutExtension(strFileTitle)

                    If IsNumeric(strFileTitle) Then
                        Integer.TryParse(strFileTitle, intId)
                    End If

                    strFileExt = Path.GetExtension(strValue(i + 2))
                    ' Location and size must be valid Long text; a bad value aborts just this
                    ' entry through the catch below.
                    lngFileLocation = Long.Parse(strValue(i + 1))
                    intFileSize = Long.Parse(strValue(i + 3))

                    ' Type letters are compared case-insensitively, and entries of any other type
                    ' (including "vs") are ignored in this pass.
                    If String.Compare(strItemType, "v", True) = 0 Then
                        Dim objChap As New ClkPackage.Chapter With {.Record = Me.hdlSrcClkPkg,
                                                                .ID = intId,
                                                                .Location = lngFileLocation,
                                                                .Title = strFileTitle,
                                                                .Extension = strFileExt,
                                                                .Size = intFileSize,
                                                                .Number = iCount}

                        ' Chapter, resource and image numbers each count from 1 in footer order,
                        ' independently of each other.
                        iCount += 1
                        hdlSrcClkPkg.Chapters.Add(objChap)

                    ElseIf String.Compare(strItemType, "r", True) = 0 Then

                        Dim objRes As New ClkPackage.Resource With {.Record = Me.hdlSrcClkPkg,
                                                                .ID = intId,
                                                                .Location = lngFileLocation,
                                                                .Title = strFileTitle,
                                                                .Extension = strFileExt,
                                                                .Size = intFileSize,
                                                                .Number = iResource}

                        iResource += 1
                        hdlSrcClkPkg.Resources.Add(objRes)

                    ElseIf String.Compare(strItemType, "i", True) = 0 Then

                        ' Only one cover image and one XML entry are kept; if the footer lists
                        ' several, the last one wins.
                        hdlSrcClkPkg.CoverImage = New ClkPackage.AttachedFile With {.Record = Me.hdlSrcClkPkg,
                                                                .Location = lngFileLocation,
                                                                .Title = strFileTitle,
                                                                .Extension = strFileExt,
                                                                .Size = intFileSize}

                    ElseIf String.Compare(strItemType, "x", True) = 0 Then

                        hdlSrcClkPkg.XmlMetaInfo = New ClkPackage.Xml With {.Record = Me.hdlSrcClkPkg,
                                                            .Location = lngFileLocation,
                                                            .Title = strFileTitle,
                                                            .Extension = strFileExt,
                                                            .Size = intFileSize}

                    ElseIf String.Compare(strItemType, "ic", True) = 0 Then
                        Dim img As New ClkPackage.Image With {.Record = Me.hdlSrcClkPkg,
                                                                .ID = intId,
                                                                .Location = lngFileLocation,
                                                                .Title = strFileTitle,
                                                                .Extension = strFileExt,
                                                                .Size = intFileSize,
                                                                .Number = iEventImg}

                        iEventImg += 1
                        hdlSrcClkPkg.Images.Add(img)

                    End If

                Catch threadEx As Threading.ThreadAbortException
                    ' Thread aborts are rethrown before the general catch so they are not logged
                    ' as bad footer entries.
                    Throw
                Catch ex As Exception
                    ' A faulty entry is logged with its field index and skipped, so one bad entry
                    ' does not stop the rest of the footer loading.
                    Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while reading footer array. Item Index: " & i, "{A99870BB-294A-43f6-892D-64FE7A9B3FB4}")
                End Try
            Next

            'Load subtitle file
            For i As Integer = 0 To lngFooterLength - 1 Step 4
                Try
                    ' Subtitles are matched in a second pass because they attach to chapters by
                    ' ID, and all chapters must exist first, whatever order the footer lists them
                    ' in.
                    If String.Compare(strValue(i).Trim, "vs", True) = 0 Then
                        Dim strFileTitle As String
                        Dim intId As Integer
                        Dim strFileExt As String
                        Dim lngFileLocation As Long
                        Dim intFileSize As Long

                        strFileTitle = strValue(i + 2)
                        intId = 0

                        strFileTitle = Path.GetFileNameWithoutExtension(strFileTitle)

                        If IsNumeric(strFileTitle) Then
                            Integer.TryParse(strFileTitle, intId)
                        End If

                        strFileExt = Path.GetExtension(strValue(i + 2))
                        lngFileLocation = Long.Parse(strValue(i + 1))
                        intFileSize = Long.Parse(strValue(i + 3))

                        Dim objSubtitle As New ClkPackage.ChapterSubtitle With {.Record = Me.hdlSrcClkPkg,
                                                                .ID = intId,
                                                                .Location = lngFileLocation,
                                                                .Title = strFileTitle,
                                                                .Extension = strFileExt,
                                                                .Size = intFileSize}

                        ' Only the first chapter with the same ID receives the subtitle; a
                        ' subtitle with no matching chapter is dropped silently.
                        Dim ch = hdlSrcClkPkg.Chapters.FirstOrDefault(Function(c) c.ID = objSubtitle.ID)
                        If ch IsNot Nothing Then
                            ch.SubtitleFile = objSubtitle
                        End If

                    End If

                Catch threadEx As Threading.ThreadAbortException
                    Throw
                Catch ex As Exception

                    Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while reading footer array for subtitle. Item Index: " & i, "{70511113-161B-43cc-A141-549231EEB105}")
                End Try
            Next


            ' The cache reader receives the whole split field array, not just the entries handled
            ' above, and is disposed in Finally whether or not filling succeeds.
            xCache = New CvCache.ClkCacheReader
            xCache.FillCachedData(Me.hdlSrcClkPkg, strValue)

        Catch threadEx As Threading.ThreadAbortException
            Throw
        Catch ex As Exception

            ' Unlike per-entry errors, a failure here (missing footer, missing file, cache load
            ' error) is logged and rethrown to the caller of ReadClkFileDetails.
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while reading package footer.", "{0EA5110C-FB1B-4f81-A4CC-B507904F007E}")
            Throw

        Finally
            If xCache IsNot Nothing Then xCache.Dispose()
        End Try
    End Sub

    Private Function GetFooterStringEx_File() As String
        Dim EOF_found As Boolean = False
        Dim tag_found As Boolean = True
        Dim Len As Long = 0
        Dim strFooter As String = ""
        Dim strPart As String = String.Empty
        Dim bytTmp() As Byte = Nothing

        Dim intBinReader_File As CvReader.ICvReader = Nothing

        Try


            If hdlSrcClkPkg.ClkFileInfo Is Nothing Then
                Throw New System.IO.FileNotFoundException("Cannot find the clk file.")
            End If

            If hdlSrcClkPkg.ClkFileInfo.Exists = False Then
                Throw New System.IO.FileNotFoundException("Cannot find the clk file. File: " & hdlSrcClkPkg.ClkFileInfo.FullName)
            End If

            If hdlSrcClkPkg.PackageDataEncrypted Then
                intBinReader_File = New CvReader.CvEncryptedPackageReader(hdlSrcClkPkg.ClkFileInfo.FullName)
            Else
                intBinReader_File = New CvReader.CvNormalFileReader(hdlSrcClkPkg.ClkFileInfo.FullName)
            End If

            If intBinReader_File.DataSize = 0 Then
                Return strPart
            End If

            While Len <= intBinReader_File.DataSize
                If Not EOF_found Then
                    'relative to filestream length
                    intBinReader_File.Seek(-1, SeekOrigin.End)
                    EOF_found = True
                Else
                    'relative to the last byte read operation
                    intBinReader_File.Seek(-2, SeekOrigin.Current)
                End If

                bytTmp = intBinReader_File.ReadBytes(1)
                Len += 1

                If stdEncoding.GetString(bytTmp) = ">" Then
                    tag_found = True
                    For i As Long = 0 To 1
                        Try
                            intBinReader_File.Seek(-2, SeekOrigin.Current)
                            bytTmp = intBinReader_File.ReadBytes(1)
                            If stdEncoding.GetString(bytTmp) = ">" Then
                                tag_found = False
                                Exit For
                            End If
                        Catch ex As Exception
                            tag_found = False
                            Exit For
                        End Try
                    Next

                    intBinReader_File.Seek(((Len - 1) * -1), System.IO.SeekOrigin.End)
                    If tag_found Then
                        intBinReader_File.Seek(2, System.IO.SeekOrigin.Current) 'skip over <

                        bytTmp = intBinReader_File.ReadBytes(Len - 1 - 2)
                        strFooter = stdEncoding.GetString(bytTmp)
                        Exit While
                    End If
                End If

                If Len > MAX_META_XML_SIZE Then
                    Throw New Exception(String.Format("Reach meta xml file limit. File: {0}", hdlSrcClkPkg.ClkFileInfo.FullName))
                End If

            End While

            Return strFooter


        Catch threadEx As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            If hdlSrcClkPkg.ClkFileInfo IsNot Nothing Then
                Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while reading file footer, improved. File: " & hdlSrcClkPkg.ClkFileInfo.FullName, "{B6115506-9232-4575-B770-DA3527059BD1}")
            Else
                Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while reading file footer, improved. Package file is not found.", "{8B8D1186-9FD3-4a24-B7D3-AD461366A8B0}")
            End If

            Return String.Empty

        Finally
            If intBinReader_File IsNot Nothing Then intBinReader_File.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Returns the text after the last accepted '&gt;' marker at the end of the file. The scan
    ''' reads one byte at a time backward from the end, and metaLength counts how many bytes from
    ''' the end the current byte sits.
    ''' </summary>
    Private Function GetFooterStringEx() As String
        Dim intFileStrm As System.IO.Stream = Nothing
        Dim intBinReader As System.IO.BinaryReader = Nothing

        Try


            If hdlSrcClkPkg.ClkFileInfo Is Nothing Then
                Throw New System.IO.FileNotFoundException("Cannot find the clk file.")
            End If

            If hdlSrcClkPkg.ClkFileInfo.Exists = False Then
                Throw New System.IO.FileNotFoundException("Cannot find the clk file. File: " & hdlSrcClkPkg.ClkFileInfo.FullName)
            End If

            Dim strFilePath = hdlSrcClkPkg.ClkFileInfo.FullName



            ' Encrypted packages are read through a decrypting stream, so all seeks and lengths
            ' below refer to decrypted content.
            If hdlSrcClkPkg.PackageDataEncrypted Then
                intFileStrm = New CvReader.CvDecryptedPackageStream(strFilePath)
            Else
                intFileStrm = CvReader.CvReaderUtil.GetReadOnlyFileStream(strFilePath)
            End If

            intBinReader = New System.IO.BinaryReader(intFileStrm)

            ' An empty stream is treated as an error rather than returning empty text, so
            ' ReadPackageFooter never sees a silent empty footer from here.
            If intFileStrm.Length <= 0 Then
                Throw New Exception("CLK file is empty.")
            End If

            Dim tag_EOF_found As Boolean = False
            Dim tag_found As Boolean = True
            Dim metaLength As Integer = 0
            Dim strReturn As String = String.Empty
            Dim bytTmp As Byte()

            While metaLength <= intFileStrm.Length
                Dim strMsg As String

                If tag_EOF_found = False Then
                    'relative to read stream length
                    intFileStrm.Seek(-1, SeekOrigin.End)
                    tag_EOF_found = True
                Else
                    'relative to the last byte read operation
                    intFileStrm.Seek(-2, SeekOrigin.Current)
                End If

                ' The first pass seeks to the last byte. Each later pass seeks back 2 because
                ' reading one byte advanced the position by 1, which lands on the byte just before
                ' the previous one.
                bytTmp = intBinReader.ReadBytes(1)
                metaLength += 1

                If stdEncoding.GetString(bytTmp) = ">" Then
                    ' A '>' is accepted only if neither of the two bytes before it is also '>'. A
                    ' seek that fails near the start of the stream also rejects it.
                    tag_found = True
                    'Seek back two positions to check if the > has been found.
                    For i As Long = 0 To 1
                        strMsg = String.Empty
                        Try
                            intFileStrm.Seek(-2, SeekOrigin.Current)

                            bytTmp = intBinReader.ReadBytes(1)
                            If stdEncoding.GetString(bytTmp) = ">" Then
                                tag_found = False
                                Exit For
                            End If
                        Catch ex As Exception
                            tag_found = False
                            Exit For
                        End Try
                    Next

                    ' Repositions to just after the '>' found (End minus metaLength-1). This both
                    ' prepares the read and restores the scan position when the marker is
                    ' rejected, so the next -2 seek continues backward from there.
                    intFileStrm.Seek((metaLength - 1) * -1, System.IO.SeekOrigin.End)
                    If tag_found = True Then
                        intFileStrm.Seek(2, System.IO.SeekOrigin.Current) 'skip over <

                        ' Example: in a 100-byte stream with the marker at offset 90, metaLength
                        ' is 10. The seek lands at 91 and skipping 2 lands at 93, so 10-1-2 = 7
                        ' bytes (93..99) are decoded.
                        bytTmp = intBinReader.ReadBytes(metaLength - 1 - 2)
                        strReturn = Me.stdEncoding.GetString(bytTmp)
                        Exit While
                    End If
                End If

                ' Without an accepted marker in the last MAX_META_XML_SIZE bytes, the scan stops
                ' with an exception instead of walking the whole file.
                If metaLength > MAX_META_XML_SIZE Then
                    Throw New Exception(String.Format("Reach meta XML file limit. File: {0}", hdlSrcClkPkg.ClkFileInfo.FullName))
                End If
            End While

            Return strReturn

        Catch threadEx As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            If hdlSrcClkPkg.ClkFileInfo IsNot Nothing Then
                Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while reading file footer, improved. File: " & hdlSrcClkPkg.ClkFileInfo.FullName, "{B6115506-9232-4575-B770-DA3527059BD1}")
            Else
                Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while reading file footer, improved. Package file is not found.", "{8B8D1186-9FD3-4a24-B7D3-AD461366A8B0}")
            End If
            ' Errors are logged with the file path when one is known and then rethrown, so
            ' ReadPackageFooter sees the failure.
            Throw

        Finally
            ' Each Close/Dispose has its own Try so a failure closing the reader still lets the
            ' stream be disposed, and neither hides the original exception.
            Try
                If intBinReader IsNot Nothing Then intBinReader.Close()
            Catch ex As Exception
            End Try

            Try
                If intFileStrm IsNot Nothing Then intFileStrm.Dispose()
            Catch ex As Exception

            End Try

        End Try

    End Function

    Private Function GetFooterString(ByVal lpClkFilePath As String) As String
        Dim strPart As String = String.Empty
        Dim bytBuffer() As Byte = Nothing
        Dim ndClkFileInfo As System.IO.FileInfo = Nothing
        Dim intFileStrm As System.IO.FileStream = Nothing
        Dim intBinReader As System.IO.BinaryReader = Nothing

        Try
            ndClkFileInfo = New System.IO.FileInfo(lpClkFilePath)

            intFileStrm = New System.IO.FileStream(ndClkFileInfo.FullName, FileMode.Open, FileAccess.Read)
            intBinReader = New System.IO.BinaryReader(intFileStrm)


            intBinReader.BaseStream.Seek(intBinReader.BaseStream.Length - DEFAULT_FOOTER_LENGTH, System.IO.SeekOrigin.Begin)

            bytBuffer = intBinReader.ReadBytes(DEFAULT_FOOTER_LENGTH)
            Return stdEncoding.GetString(bytBuffer).TrimEnd("."c).TrimEnd("|"c)

        Catch threadEx As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while reading file footer. File: " & lpClkFilePath, "{3ECA9373-9557-47bc-B7DB-A7C396D161C6}")
            Return String.Empty
        Finally
            If intBinReader IsNot Nothing Then intBinReader.Close()
            If intFileStrm IsNot Nothing Then intFileStrm.Close()
        End Try
    End Function


    ''' <summary>
    ''' Copies XML metadata onto the package, then fills the footer-created chapters, resources and
    ''' images from matching metadata rows.
    ''' </summary>
    Private Sub LoadVideoDetails()
        Dim dsClk As ElvaRiaVideo = Nothing
        Dim videoInfo As ElvaRiaVideo.VideoDetailsRow = Nothing

        Try


            dsClk = GetXmlMetaData()

            ' GetXmlMetaData throws when VideoDetails is empty, so row 0 always exists here.
            videoInfo = dsClk.VideoDetails.Rows(0)

            ' Each text field is copied only when the package value is still empty, so values
            ' already set on the package take precedence over the XML.
            If hdlSrcClkPkg.Title.Length = 0 Then
                hdlSrcClkPkg.Title = videoInfo.VideoTitle
            End If

            If hdlSrcClkPkg.Duration.Length = 0 Then
                hdlSrcClkPkg.Duration = videoInfo.Duration
            End If

            If hdlSrcClkPkg.Year.Length = 0 Then
                hdlSrcClkPkg.Year = videoInfo.ProdYear
            End If

            If hdlSrcClkPkg.Producer.Length = 0 Then
                hdlSrcClkPkg.Producer = videoInfo.Producer
            End If

            ' Country is the exception to that rule: it is replaced whenever the XML gives a
            ' non-empty country, even if the package already has one.
            If hdlSrcClkPkg.Country.Length = 0 OrElse Not String.IsNullOrEmpty(videoInfo.Country) Then
                hdlSrcClkPkg.Country = videoInfo.Country
            End If

            If hdlSrcClkPkg.Identifier.Length = 0 Then
                hdlSrcClkPkg.Identifier = videoInfo.ItemCode
            End If

            If hdlSrcClkPkg.Distributor.Length = 0 Then
                hdlSrcClkPkg.Distributor = videoInfo.Distributor
            End If

            If hdlSrcClkPkg.GradeLevel.Length = 0 Then
                hdlSrcClkPkg.GradeLevel = videoInfo.Level
            End If

            If hdlSrcClkPkg.Description.Length = 0 Then
                hdlSrcClkPkg.Description = videoInfo.Description
            End If

            ' Numeric fields are filled only when still 0. Empty or unparsable XML text leaves
            ' them at 0 instead of failing the whole load.
            If hdlSrcClkPkg.Attributes = 0 Then
                Try
                    If videoInfo.Attributes.Length = 0 Then
                        hdlSrcClkPkg.Attributes = 0
                    Else
                        hdlSrcClkPkg.Attributes = Integer.Parse(videoInfo.Attributes)
                    End If

                Catch threadEx As Threading.ThreadAbortException
                    Throw
                Catch ex As Exception
                    hdlSrcClkPkg.Attributes = 0
                End Try

            End If

            If hdlSrcClkPkg.Publisher.Length = 0 Then
                hdlSrcClkPkg.Publisher = videoInfo.Publisher
            End If

            If hdlSrcClkPkg.Source.Length = 0 Then
                hdlSrcClkPkg.Source = videoInfo.Source
            End If

            If hdlSrcClkPkg.IntendedAudienceValue = 0 Then
                Try
                    If videoInfo.IntendedAudienceValue.Length = 0 Then
                        hdlSrcClkPkg.IntendedAudienceValue = 0
                    Else
                        hdlSrcClkPkg.IntendedAudienceValue = Integer.Parse(videoInfo.IntendedAudienceValue)
                    End If

                Catch ex As Exception
                    hdlSrcClkPkg.IntendedAudienceValue = 0
                End Try

            End If

            If hdlSrcClkPkg.AudienceRatingID = 0 Then

                Try
                    If videoInfo.AudienceRatingID.Length = 0 Then
                        hdlSrcClkPkg.AudienceRatingID = 0
                    Else
                        hdlSrcClkPkg.AudienceRatingID = Integer.Parse(videoInfo.AudienceRatingID)
                    End If

                Catch ex As Exception
                    hdlSrcClkPkg.AudienceRatingID = 0
                End Try

            End If

            If hdlSrcClkPkg.CopyrightNotice.Length = 0 Then
                hdlSrcClkPkg.CopyrightNotice = videoInfo.CopyrightNotice
            End If

            ' The type defaults to Video. A positive ObjectTypeId is parsed by its numeric text,
            ' so any failure in that parse keeps Video.
            If hdlSrcClkPkg.Package_Type = ClkPackage.ObjectType.Unknown Then

                Dim ot As ClkPackage.ObjectType = ClkPackage.ObjectType.Video

                Try
                    If videoInfo.ObjectTypeId > 0 Then
                        ot = CInt([Enum].Parse(GetType(ClkPackage.ObjectType), CStr(videoInfo.ObjectTypeId)))
                    End If

                Catch ex As Exception

                End Try

                hdlSrcClkPkg.Package_Type = ot
            End If

            ' CBool of the length is True for any non-zero length. Metadata naming a cover image
            ' overwrites its title and extension, creating the cover record if the footer had no
            ' "i" entry; such a record has no location or size.
            If CBool(videoInfo.CoverImage.Length) Then
                If hdlSrcClkPkg.CoverImage Is Nothing Then hdlSrcClkPkg.CoverImage = New ClkPackage.AttachedFile
                Try
                    hdlSrcClkPkg.CoverImage.Title = Path.GetFileNameWithoutExtension(videoInfo.CoverImage.Trim)
                    hdlSrcClkPkg.CoverImage.Extension = Path.GetExtension(videoInfo.CoverImage.Trim)
                Catch ex As Exception

                    Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while looking for the cover image in the package. File: " & hdlSrcClkPkg.ClkFileInfo.FullName, "{3D1FADF3-4207-4583-AA6B-96BD5603BCFA}")
                End Try

            End If

            ' The trimmed series name is written back into the row, and a series object is created
            ' only when the trimmed name is non-empty.
            If Not IsDBNull(videoInfo.Series) Then
                videoInfo.Series = videoInfo.Series.Trim

                If videoInfo.Series.Length > 0 Then
                    hdlSrcClkPkg.Series = New CvSeries
                    hdlSrcClkPkg.Series.Name = videoInfo.Series

                End If
            End If

            ' Blank tag titles are skipped, and duplicates are detected by exact, case-sensitive
            ' comparison against names already added in this call.
            If dsClk.Tags.Rows.Count > 0 Then
                Dim lstInsertedTags As New List(Of String)

                For Each tagRow As ElvaRiaVideo.TagsRow In dsClk.Tags.Rows
                    Dim strTagName As String
                    Dim objTag As CvTag

                    strTagName = String.Empty
                    objTag = Nothing

                    Try
                        strTagName = tagRow.Title.Trim
                        If String.IsNullOrEmpty(strTagName) = True Then
                            Continue For
                        End If

                        If lstInsertedTags.IndexOf(strTagName) >= 0 Then
                            'do nothing for duplicated tag
                        Else
                            objTag = New CvTag
                            objTag.Name = strTagName
                            hdlSrcClkPkg.Tags.Add(objTag)

                            lstInsertedTags.Add(strTagName)
                        End If

                    Catch threadEx As Threading.ThreadAbortException
                        Throw
                    Catch ex As Exception
                        Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while getting tag info from clk file. File: " & hdlSrcClkPkg.ClkFileInfo.FullName & ", Tag: " & tagRow.Title, "{E558272B-E509-491c-8FB1-0354736AA3BD}")
                    End Try

                Next

            End If

            ' Only the first LocalCache row is used.
            If dsClk.LocalCache.Rows.Count > 0 Then
                Dim objRow As ElvaRiaVideo.LocalCacheRow = dsClk.LocalCache.Rows(0)
                hdlSrcClkPkg.LocalCacheResolution = objRow.Resolution
            End If

            ' Chapters are matched to VideoChapters rows by position: row n updates the nth "v"
            ' entry in footer order. An extra row that has no chapter throws, and that error is
            ' logged and skipped.
            For intIndex As Integer = 0 To dsClk.VideoChapters.Rows.Count - 1
                Dim objRow As ElvaRiaVideo.VideoChaptersRow = Nothing
                Try
                    With hdlSrcClkPkg.Chapters(intIndex)
                        objRow = dsClk.VideoChapters.Rows(intIndex)
                        .Title = objRow.ChapterTitle.Trim
                        .Checksum = objRow.Checksum
                        .Time = objRow.Duration
                    End With

                Catch ex As Exception
                    If objRow IsNot Nothing Then
                        Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while reading chapter info. Chapter Title: " & objRow.ChapterTitle, "{AC5D57F5-52A9-49c9-B2E9-C8F61448BFD1}")
                    Else
                        Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while reading chapter info. Chapter Index: " & intIndex, "{77DFBA30-250A-4f55-AB6B-B46220C5BE4E}")
                    End If
                End Try

            Next intIndex


            For Each res As ClkPackage.Resource In Me.hdlSrcClkPkg.Resources
                Try
                    If res IsNot Nothing Then
                        Dim fileName As Integer = res.ID
                        ' Resources are matched by ID against the numeric part of each row's
                        ' Filename. A row whose file name is not numeric makes Convert.ToInt32
                        ' throw, which is logged, and the resource keeps the title from the
                        ' footer.
                        Dim r = dsClk.Resources.Where(Function(X) Convert.ToInt32(System.IO.Path.GetFileNameWithoutExtension(X.Filename)) = fileName).Select(Function(q) q).FirstOrDefault

                        If r IsNot Nothing Then res.Title = r.ResourceTitle.Trim : res.Checksum = r.Checksum

                    End If
                Catch ex As Exception
                    Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while reading resource info from CLK. File: {0}", hdlSrcClkPkg.ClkFileInfo.FullName), "{F95B2C0F-C047-46e6-B1F4-F144EE729500}")
                End Try
            Next

            ' Images are matched to ImageFiles rows by position in the same way as chapters,
            ' including Rotate.
            For intIndex As Integer = 0 To dsClk.ImageFiles.Rows.Count - 1
                Dim objRow As ElvaRiaVideo.ImageFilesRow = Nothing
                Try
                    With hdlSrcClkPkg.Images(intIndex)
                        objRow = dsClk.ImageFiles(intIndex)
                        .Title = objRow.Title
                        .Checksum = objRow.Checksum
                        .Rotate = objRow.Rotate
                    End With

                Catch ex As Exception
                    If objRow IsNot Nothing Then
                        Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while reading image file info. image title: {0}", objRow.Title), "{24A0DBD8-B394-4612-B2F8-B223AA35FA86}")
                    Else
                        Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while reading image file info. image index: {0}", intIndex), "{8C4C5835-B051-4184-908E-E2BC44336477}")
                    End If
                End Try

            Next intIndex

            ' Runs last, because it reads CachedData on chapters that FillCachedData populated
            ' during ReadPackageFooter.
            LoadCacheDataInfo(dsClk, hdlSrcClkPkg)


        Catch threadEx As Threading.ThreadAbortException
            Throw
        Catch ae As ArgumentException
            Throw
        Catch ex As Exception
            Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while loading video details from file. File: {0}", hdlSrcClkPkg.ClkFileInfo.FullName), "{DB5ED529-8C4D-4fd9-87CE-BECD4AB38465}")
            Throw
        Finally
            ' The metadata DataSet is needed only while copying, so it is disposed whether or not
            ' loading succeeded.
            If dsClk IsNot Nothing Then
                dsClk.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the XML entry into a typed DataSet. The method has no catch, so its validation and
    ''' parse errors propagate to LoadVideoDetails.
    ''' </summary>
    Private Function GetXmlMetaData() As ElvaRiaVideo
        Dim clkDS As ElvaRiaVideo = Nothing
        Dim intFileStrm As System.IO.Stream = Nothing

        Try
            ' XmlMetaInfo comes from the footer's "x" entry, so this requires ReadPackageFooter to
            ' have run first.
            If hdlSrcClkPkg.XmlMetaInfo Is Nothing Then
                Throw New System.IO.FileNotFoundException("Cannot find the XML file in the clk file; or the clk file hasn't been loaded.")
            ElseIf hdlSrcClkPkg.ClkFileInfo Is Nothing Then
                Throw New System.IO.FileNotFoundException("No clk file is specified.")
            ElseIf hdlSrcClkPkg.ClkFileInfo.Exists = False Then
                Throw New System.IO.FileNotFoundException("Cannot find the specified clk file. Clk Path: " & hdlSrcClkPkg.ClkFileInfo.FullName)
            End If

            Dim strFilePath = hdlSrcClkPkg.ClkFileInfo.FullName

            If hdlSrcClkPkg.PackageDataEncrypted Then
                intFileStrm = New CvReader.CvDecryptedPackageStream(strFilePath)
            Else
                intFileStrm = CvReader.CvReaderUtil.GetReadOnlyFileStream(strFilePath)
            End If

            Dim lngLoc As Long = hdlSrcClkPkg.XmlMetaInfo.Location
            Dim lngSize As Long = hdlSrcClkPkg.XmlMetaInfo.Size

            If lngLoc < 0 Then
                Throw New ArgumentException(String.Format("The clk contains invalid video meta data.", strFilePath))
            End If

            If lngSize <= 0 Then
                Throw New Exception(String.Format("Package XML data is empty. ", strFilePath))
            End If


            ' The stream is wrapped using the XML entry's location and size from the footer, and
            ' both XML reads below take their input from this wrapper.
            Using isLimited As New ContentMappedStream(intFileStrm, lngLoc, lngSize)

                clkDS = New ElvaRiaVideo()
                ' Constraints are off so rows that break the typed schema's keys or relations
                ' still load.
                clkDS.EnforceConstraints = False

                Using xReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(New System.IO.StreamReader(isLimited))
                    clkDS.ReadXml(xReader)

                End Using

                ' If the typed read produced no VideoDetails rows, the same bytes are reread into
                ' an untyped DataSet and merged into the typed one, which matches tables by name.
                If clkDS.VideoDetails.Rows.Count = 0 Then

                    Using clkDs_rest As New DataSet
                        clkDS.Clear()
                        ' Resetting to position 0 rereads the XML from the start of the wrapped
                        ' view after the first reader consumed it.
                        isLimited.Position = 0

                        Using xReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(New System.IO.StreamReader(isLimited))
                            clkDs_rest.ReadXml(xReader)

                        End Using

                        clkDS.Merge(clkDs_rest)
                    End Using
                End If
            End Using


            ' At least one VideoDetails row is guaranteed to callers; otherwise loading fails
            ' here.
            If (clkDS IsNot Nothing) AndAlso clkDS.VideoDetails.Rows.Count <= 0 Then
                Throw New IO.FileLoadException("Cannot load file meta data. file: " & strFilePath)
            End If


            Return clkDS

        Finally
            Try
                ' Only the underlying file stream is disposed here; the wrapper was already closed
                ' by its Using block.
                If intFileStrm IsNot Nothing Then intFileStrm.Dispose()
            Catch ex As Exception

            End Try

        End Try

    End Function

    ''' <summary>
    ''' Gives content-cached chapters the cache file name recorded in the metadata's HomeCache
    ''' table.
    ''' </summary>
    Private Sub LoadCacheDataInfo(ByVal dsClk As ElvaRiaVideo, clkPkg As ClkPackage)

        For Each c In clkPkg.Chapters
            If TypeOf c.CachedData Is ClkPackage.ContentCache Then
                Dim cCache As ClkPackage.ContentCache = c.CachedData
                ' The lookup key is the chapter ID plus its extension. For example, ID 3 with
                ' ".mp4" gives "3.mp4", which must match a HomeCache row whose FileType is
                ' "OriginalCache".
                Dim strFileName = String.Format("{0}{1}", c.ID, c.Extension)

                Dim objHomeCache = dsClk.HomeCache.FirstOrDefault(Function(d) d.FileType = "OriginalCache" AndAlso d.FileName = strFileName)
                If objHomeCache IsNot Nothing Then
                    cCache.Title = objHomeCache.CacheFileName
                End If
            End If
        Next
    End Sub

End Class

' Answers a small HTTP-style GET protocol over a raw socket. The request line is parsed for its
' path, and the path is split into a file name and a query. The file name picks a builder that
' returns the response body as bytes. Category and video detail requests query an OLE DB database,
' assemble XML under the root made by CreateXmlDocument, and serialise it with
' CopyXmlDocumentToByteArray; cache requests read an encrypted media file from a fixed cache
' directory. When a builder returns Nothing, SendFileData writes nothing to the socket.
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.IO
Imports ElvaRia.Upload.Components
Imports ElvaRia.Data.Local
Imports System.Xml
Imports System.Data.OleDb
Imports System.Text

Friend Class CvFileRequestHandler
    Private Const XML_NAMESPACE As String = "http://www.medialibrary.example/RenvoVelServer.xsd"

    ''' <summary>
    ''' Computed once when the class is first used. The trailing backslash matters because
    ''' GetCachedData appends the file name straight onto this string, and IsInsideDirectory checks
    ''' results against it.
    ''' </summary>
    Private Shared cachedDataDirPath As String = ElvaRia.Data.Local.LibraryInfo.BinaryDirPath & "Cache\Home\Media\"
    ''' <summary>
    ''' Shared by all requests: the license supplies the top-level category title, and homeUser
    ''' supplies the cache server address used in chapter file URLs.
    ''' </summary>
    Private Shared license As New FenviNor.CvLicense
    Private Shared homeUser As New ElvaRia.Upload.Components.CvHomeUser

    ''' <summary>
    ''' Returns the path token that follows GET at the very start of the text, so "GET
    ''' /category.xml?id=5 HTTP/1.1" gives "/category.xml?id=5". Other methods, empty input, or a
    ''' path with no whitespace after it all yield Nothing.
    ''' </summary>
    Public Shared Function GetFileRequestDetails(ByVal requestDetails As String) As String
        If String.IsNullOrEmpty(requestDetails) Then
            Return Nothing
        End If

        Dim getFileRequest As String = Nothing

        Dim getRequestRegex As New Regex("^(GET)\s(?<getRequest>[^\s]*)\s", RegexOptions.IgnoreCase)
        Dim getRequestMatch As Match = getRequestRegex.Match(requestDetails)

        If getRequestMatch.Success Then
            Dim getRequests As Group = getRequestMatch.Groups("getRequest")
            Dim i As Integer
            ' The named group is not repeated in the pattern, so there is a single capture and the
            ' loop simply keeps it.
            For i = 0 To getRequests.Captures.Count - 1
                getFileRequest = getRequests.Captures(i).Value
            Next
        End If

        Return getFileRequest
    End Function

    ''' <summary>
    ''' Slashes are trimmed from both ends and the rest is split on '?', so "/videodetails.xml?id=7"
    ''' becomes "videodetails.xml" and "id=7". A request without a '?' has one segment and gets no
    ''' reply, and anything after a second '?' is dropped.
    ''' </summary>
    Public Shared Sub SendFileData(ByVal handler As Socket, ByVal fileRequestDetails As String)
        If Not String.IsNullOrEmpty(fileRequestDetails) Then
            fileRequestDetails = fileRequestDetails.Trim(New Char() {"/"c})
            Dim allSegments As String() = fileRequestDetails.Split(New Char() {"?"c})

            If allSegments.Length >= 2 Then
                Dim fileName As String = allSegments(0)

                ' file name it can be anything like bar.json or bar.xml etc.
                Dim requestContent As String = allSegments(1)

                Dim mimeType As String = "text/xml"

                Dim fileData As Byte() = Nothing

                ' Names are matched case-sensitively. token.xml and cover.dat have empty cases, so
                ' they, like unknown names, leave fileData as Nothing and nothing is written to
                ' the socket.
                Select Case fileName
                    Case "token.xml"
                    Case "category.xml"
                        fileData = GetCategoryData(requestContent)
                    Case "cover.dat"
                    Case "videodetails.xml"
                        fileData = GetVideoDetailsData(requestContent)
                    Case "cache.dat"
                        ' Cached media is labelled with a video MIME type; the XML builders keep
                        ' the text/xml default set above.
                        mimeType = "video/x-ms-wmv"
                        fileData = GetCachedData(requestContent)
                End Select

                If fileData IsNot Nothing Then
                    ' Content-Length is taken from the byte array itself, so it matches the body
                    ' exactly, and the empty line ends the header block.
                    Dim responseHeader As String = "HTTP/1.0 200 OK" & vbCrLf & _
                        "Accept-Ranges: bytes" & vbCrLf & _
                        "Content-Length: " & fileData.Length & vbCrLf & _
                        "Content-Type: " & mimeType & vbCrLf & _
                        "Connection: close" & vbCrLf & vbCrLf

                    ' The header holds only ASCII characters, so UTF-8 encodes one byte per
                    ' character.
                    Dim tcpBuffer As Byte() = Encoding.UTF8.GetBytes(responseHeader.ToString())

                    ' Send GET RESPONSE message
                    handler.Send(tcpBuffer)

                    ' The header and body go out in two Send calls. This method never closes the
                    ' socket, so closing it is left to the caller despite the Connection: close
                    ' header.
                    handler.Send(fileData)
                End If
            End If
        End If
    End Sub

    Private Shared Function GetTokenData(ByVal requestContent As String) As Byte()
        Return Nothing
    End Function

    ''' <summary>
    ''' Only the first name=value pair in the query is examined, and only when its name is exactly
    ''' "id". For example, "id=5&amp;x=1" gives 5, while "x=1&amp;id=5", a missing query value or a
    ''' non-numeric id leave categoryID at 0 and so return the top-level category.
    ''' </summary>
    Private Shared Function GetCategoryData(ByVal requestContent As String) As Byte()
        ' GET /category.xml?id=5 HTTP/1.1

        Dim categoryID As Integer = 0

        Dim paraRegex As New Regex("(?<paraName>(\w+))=(?<paraValue>[^&]*)", RegexOptions.IgnoreCase)
        Dim paraMatch As Match = paraRegex.Match(requestContent)

        If paraMatch.Success Then
            Dim paraNames As Group = paraMatch.Groups("paraName")
            Dim paraValues As Group = paraMatch.Groups("paraValue")
            If paraNames.Captures(0).Value = "id" Then
                Integer.TryParse(paraValues.Captures(0).Value, categoryID)
            End If
        End If

        Dim sqlCategory As String = Nothing

        ' One connection serves all three queries: each query opens it and closes it again, and
        ' the Finally block disposes it on every path out of the Try.
        Dim library As New Database
        Dim oleConn As OleDbConnection = library.GetConnection()

        Dim xmlDoc As XmlDocument = Nothing
        Dim nsMgr As XmlNamespaceManager = Nothing
        Dim prefix As String = Nothing
        Dim rootNode As XmlElement = Nothing

        'Create xml stream to be send to client
        CreateXmlDocument(xmlDoc, nsMgr, prefix)
        rootNode = xmlDoc.DocumentElement

        Try

            Dim categoryNode As XmlElement = Nothing
            Dim childCategoryList As XmlElement
            Dim numOfChildCategories As Integer
            Dim childVideoList As XmlElement
            Dim numOfChildVideos As Integer

            ' Category 0 has no database row. Its ID is written directly, and its title comes from
            ' the license name.
            If categoryID = 0 Then
                'top level category
                categoryNode = xmlDoc.CreateElement("CvCategory", xmlDoc.DocumentElement.NamespaceURI)
                rootNode.AppendChild(categoryNode)
                Dim idNode As XmlElement = xmlDoc.CreateElement("ID", xmlDoc.DocumentElement.NamespaceURI)
                idNode.InnerText = 0
                categoryNode.AppendChild(idNode)
                Dim nameNode As XmlElement = xmlDoc.CreateElement("Title", xmlDoc.DocumentElement.NamespaceURI)
                nameNode.InnerText = license.Name
                categoryNode.AppendChild(nameNode)

            Else
                'category except the top level
                categoryNode = xmlDoc.CreateElement("CvCategory", xmlDoc.DocumentElement.NamespaceURI)
                rootNode.AppendChild(categoryNode)

                ' If no row has this ID, the CvCategory element is still appended but carries no
                ' ID or Title.
                sqlCategory = String.Format("SELECT * FROM CV_Categories WHERE ID={0}", categoryID)

                Using oleCmd As New OleDbCommand(sqlCategory, oleConn)
                    oleConn.Open()
                    Using oleDataReader As OleDbDataReader = oleCmd.ExecuteReader()
                        If oleDataReader.Read() Then
                            If TypeOf oleDataReader("ID") IsNot DBNull Then
                                Dim idNode As XmlElement = xmlDoc.CreateElement("ID", xmlDoc.DocumentElement.NamespaceURI)
                                idNode.InnerText = oleDataReader("ID")
                                categoryNode.AppendChild(idNode)
                            End If
                            If TypeOf oleDataReader("CategoryTitle") IsNot DBNull Then
                                Dim nameNode As XmlElement = xmlDoc.CreateElement("Title", xmlDoc.DocumentElement.NamespaceURI)
                                nameNode.InnerText = oleDataReader("CategoryTitle")
                                categoryNode.AppendChild(nameNode)
                            End If
                        End If
                    End Using
                    oleConn.Close()
                End Using
            End If

            'Add child category list
            childCategoryList = xmlDoc.CreateElement("ChildCategoryList", xmlDoc.DocumentElement.NamespaceURI)
            numOfChildCategories = 0
            ' Rows whose ParentID equals categoryID are the direct children, so the top level
            ' lists rows with ParentID 0.
            sqlCategory = String.Format("SELECT * FROM CV_Categories WHERE ParentID={0} ORDER BY CategoryTitle ASC", categoryID)

            Using oleCmd As New OleDbCommand(sqlCategory, oleConn)
                oleConn.Open()
                Using oleDataReader As OleDbDataReader = oleCmd.ExecuteReader()
                    While oleDataReader.Read()
                        Dim currentCategory As XmlElement = xmlDoc.CreateElement("CvCategory", xmlDoc.DocumentElement.NamespaceURI)
                        If TypeOf oleDataReader("ID") IsNot DBNull Then
                            Dim idNode As XmlElement = xmlDoc.CreateElement("ID", xmlDoc.DocumentElement.NamespaceURI)
                            idNode.InnerText = oleDataReader("ID")
                            currentCategory.AppendChild(idNode)
                        End If
                        If TypeOf oleDataReader("CategoryTitle") IsNot DBNull Then
                            Dim nameNode As XmlElement = xmlDoc.CreateElement("Title", xmlDoc.DocumentElement.NamespaceURI)
                            nameNode.InnerText = oleDataReader("CategoryTitle")
                            currentCategory.AppendChild(nameNode)
                        End If
                        childCategoryList.AppendChild(currentCategory)

                        numOfChildCategories += 1
                    End While
                End Using
                oleConn.Close()
            End Using

            ' An empty list is left out entirely instead of being sent with a zero count; the same
            ' rule applies to videos and chapters below.
            If numOfChildCategories > 0 Then
                childCategoryList.SetAttribute("NumberOfCategories", numOfChildCategories.ToString())
                categoryNode.AppendChild(childCategoryList)
            End If

            'Add child video list
            childVideoList = xmlDoc.CreateElement("ChildVideoList", xmlDoc.DocumentElement.NamespaceURI)
            numOfChildVideos = 0
            ' Keeps rows where HomeStatus divided (integer division) by the Cached value gives an
            ' odd result, which tests the bit at that position when the value is a power of two.
            ' For example, if Cached were 4, status 5 gives 1 and is kept, while status 3 gives 0
            ' and is dropped.
            sqlCategory = String.Format("SELECT * FROM CV_Videos WHERE CategoryID={0} AND (HomeStatus\{1}) MOD 2 = 1 ORDER BY VideoTitle ASC", categoryID, CInt(FenviNor.CvDbConstants.HomeStatus.Cached))

            Using oleCmd As New OleDbCommand(sqlCategory, oleConn)
                oleConn.Open()
                Using oleDataReader As OleDbDataReader = oleCmd.ExecuteReader()
                    While oleDataReader.Read()
                        Dim currentVideo As XmlElement = xmlDoc.CreateElement("CvVideo", xmlDoc.DocumentElement.NamespaceURI)
                        If TypeOf oleDataReader("ID") IsNot DBNull Then
                            Dim idNode As XmlElement = xmlDoc.CreateElement("ID", xmlDoc.DocumentElement.NamespaceURI)
                            idNode.InnerText = oleDataReader("ID")
                            currentVideo.AppendChild(idNode)
                        End If
                        If TypeOf oleDataReader("VideoTitle") IsNot DBNull Then
                            Dim nameNode As XmlElement = xmlDoc.CreateElement("Title", xmlDoc.DocumentElement.NamespaceURI)
                            nameNode.InnerText = oleDataReader("VideoTitle")
                            currentVideo.AppendChild(nameNode)
                        End If

                        childVideoList.AppendChild(currentVideo)
                        numOfChildVideos += 1
                    End While
                End Using
                oleConn.Close()
            End Using

            If numOfChildVideos > 0 Then
                childVideoList.SetAttribute("NumberOfVideos", numOfChildVideos.ToString())
                categoryNode.AppendChild(childVideoList)
            End If

            Return CopyXmlDocumentToByteArray(xmlDoc)

        Catch ex As Exception
            Return Nothing
        Finally
            If oleConn IsNot Nothing Then
                oleConn.Dispose()
            End If
        End Try
    End Function

    Private Shared Function GetCoverImageData(ByVal requestContent As String) As Byte()
        Return Nothing
    End Function

    ''' <summary>
    ''' Parses the query the same way as GetCategoryData, so a missing, misnamed or non-numeric id
    ''' queries video ID 0.
    ''' </summary>
    Private Shared Function GetVideoDetailsData(ByVal requestContent As String) As Byte()
        ' GET /videodetails.xml?id=5 HTTP/1.1

        Dim videoID As Integer = 0

        Dim paraRegex As New Regex("(?<paraName>(\w+))=(?<paraValue>[^&]*)", RegexOptions.IgnoreCase)
        Dim paraMatch As Match = paraRegex.Match(requestContent)

        If paraMatch.Success Then
            Dim paraNames As Group = paraMatch.Groups("paraName")
            Dim paraValues As Group = paraMatch.Groups("paraValue")
            If paraNames.Captures(0).Value = "id" Then
                Integer.TryParse(paraValues.Captures(0).Value, videoID)
            End If
        End If

        Dim sqlVideo As String = Nothing

        Dim library As New Database
        Dim oleConn As OleDbConnection = library.GetConnection()

        Dim xmlDoc As XmlDocument = Nothing
        Dim nsMgr As XmlNamespaceManager = Nothing
        Dim prefix As String = Nothing
        Dim rootNode As XmlElement = Nothing

        'Create xml stream to be send to client
        CreateXmlDocument(xmlDoc, nsMgr, prefix)
        rootNode = xmlDoc.DocumentElement

        Try

            Dim currentVideo As XmlElement = Nothing

            sqlVideo = String.Format("SELECT * FROM CV_Videos WHERE ID={0}", videoID)

            Using oleCmd As New OleDbCommand(sqlVideo, oleConn)
                oleConn.Open()
                Using oleDataReader As OleDbDataReader = oleCmd.ExecuteReader()
                    ' Only the first matching row is read, and currentVideo stays Nothing when no
                    ' row matches.
                    If oleDataReader.Read() Then
                        currentVideo = xmlDoc.CreateElement("CvVideo", xmlDoc.DocumentElement.NamespaceURI)
                        rootNode.AppendChild(currentVideo)

                        If TypeOf oleDataReader("ID") IsNot DBNull Then
                            Dim idNode As XmlElement = xmlDoc.CreateElement("ID", xmlDoc.DocumentElement.NamespaceURI)
                            idNode.InnerText = oleDataReader("ID")
                            currentVideo.AppendChild(idNode)
                        End If
                        If TypeOf oleDataReader("VideoTitle") IsNot DBNull Then
                            Dim nameNode As XmlElement = xmlDoc.CreateElement("Title", xmlDoc.DocumentElement.NamespaceURI)
                            nameNode.InnerText = oleDataReader("VideoTitle")
                            currentVideo.AppendChild(nameNode)
                        End If
                        ' Each detail element (duration, year, creator, description) is written
                        ' only when its column is not DBNull, so clients must treat all of them as
                        ' optional.
                        If TypeOf oleDataReader("Duration") IsNot DBNull Then
                            Dim durationNode As XmlElement = xmlDoc.CreateElement("Duration", xmlDoc.DocumentElement.NamespaceURI)
                            durationNode.InnerText = oleDataReader("Duration")
                            currentVideo.AppendChild(durationNode)
                        End If
                        If TypeOf oleDataReader("ProdYear") IsNot DBNull Then
                            Dim yearNode As XmlElement = xmlDoc.CreateElement("Year", xmlDoc.DocumentElement.NamespaceURI)
                            yearNode.InnerText = oleDataReader("ProdYear")
                            currentVideo.AppendChild(yearNode)
                        End If
                        If TypeOf oleDataReader("Producer") IsNot DBNull Then
                            Dim creatorNode As XmlElement = xmlDoc.CreateElement("Creator", xmlDoc.DocumentElement.NamespaceURI)
                            creatorNode.InnerText = oleDataReader("Producer")
                            currentVideo.AppendChild(creatorNode)
                        End If
                        If TypeOf oleDataReader("Description") IsNot DBNull Then
                            Dim descriptionNode As XmlElement = xmlDoc.CreateElement("Description", xmlDoc.DocumentElement.NamespaceURI)
                            descriptionNode.InnerText = oleDataReader("Description")
                            currentVideo.AppendChild(descriptionNode)
                        End If
                    End If
                End Using
                oleConn.Close()
            End Using


            'Add video chapter list
            Dim videoChapterList As XmlElement = xmlDoc.CreateElement("VideoChapterList", xmlDoc.DocumentElement.NamespaceURI)
            Dim numOfChapters As Integer = 0
            ' Chapters are sorted by number first; the title only breaks ties.
            sqlVideo = String.Format("SELECT * FROM CV_VideoChapters WHERE VideoID={0} ORDER BY ChapterNumber, ChapterTitle ASC", videoID)

            Using oleCmd As New OleDbCommand(sqlVideo, oleConn)
                oleConn.Open()
                Using oleDataReader As OleDbDataReader = oleCmd.ExecuteReader()
                    While oleDataReader.Read()
                        Dim currentChapter As XmlElement = xmlDoc.CreateElement("CvVideoChapter", xmlDoc.DocumentElement.NamespaceURI)
                        If TypeOf oleDataReader("ID") IsNot DBNull Then
                            Dim idNode As XmlElement = xmlDoc.CreateElement("ID", xmlDoc.DocumentElement.NamespaceURI)
                            idNode.InnerText = oleDataReader("ID")
                            currentChapter.AppendChild(idNode)
                        End If
                        If TypeOf oleDataReader("ChapterTitle") IsNot DBNull Then
                            Dim nameNode As XmlElement = xmlDoc.CreateElement("Title", xmlDoc.DocumentElement.NamespaceURI)
                            nameNode.InnerText = oleDataReader("ChapterTitle")
                            currentChapter.AppendChild(nameNode)
                        End If
                        If TypeOf oleDataReader("ChapterNumber") IsNot DBNull Then
                            Dim numberNode As XmlElement = xmlDoc.CreateElement("Number", xmlDoc.DocumentElement.NamespaceURI)
                            numberNode.InnerText = oleDataReader("ChapterNumber")
                            currentChapter.AppendChild(numberNode)
                        End If
                        If TypeOf oleDataReader("Checksum") IsNot DBNull Then
                            Dim urlNode As XmlElement = xmlDoc.CreateElement("FileURL", xmlDoc.DocumentElement.NamespaceURI)
                            ' The URL combines the home user's cache server address with the
                            ' chapter checksum. The file name follows the same CV_<checksum>.cache
                            ' pattern that GetCachedData looks up in the cache directory.
                            urlNode.InnerText = String.Format("http://{0}:9053/Media/CV_{1}.cache", homeUser.CacheServerAddress, CStr(oleDataReader("Checksum")))
                            currentChapter.AppendChild(urlNode)
                        End If

                        videoChapterList.AppendChild(currentChapter)
                        numOfChapters += 1
                    End While
                End Using
                oleConn.Close()
            End Using

            ' Chapters are attached to currentVideo, which is Nothing when the video row was
            ' missing. In that case, if chapters exist, AppendChild throws and the Catch below
            ' returns Nothing.
            If numOfChapters > 0 Then
                videoChapterList.SetAttribute("NumberOfChapters", numOfChapters.ToString())
                currentVideo.AppendChild(videoChapterList)
            End If

            Return CopyXmlDocumentToByteArray(xmlDoc)

        Catch ex As Exception
            Return Nothing
        Finally
            If oleConn IsNot Nothing Then
                oleConn.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' The first query parameter must be named exactly "checksum". Its value becomes part of the
    ''' file name, so checksum=ab12 maps to the cache directory plus "CV_ab12.cache".
    ''' </summary>
    Private Shared Function GetCachedData(ByVal requestContent As String) As Byte()
        Dim checkSum As String = Nothing

        Dim paraRegex As New Regex("(?<paraName>(\w+))=(?<paraValue>[^&]*)", RegexOptions.IgnoreCase)
        Dim paraMatch As Match = paraRegex.Match(requestContent)

        If paraMatch.Success Then
            Dim paraNames As Group = paraMatch.Groups("paraName")
            Dim paraValues As Group = paraMatch.Groups("paraValue")
            If paraNames.Captures(0).Value = "checksum" Then
                checkSum = paraValues.Captures(0).Value
            End If
        End If

        If String.IsNullOrEmpty(checkSum) Then
            Return Nothing
        End If

        Dim fileName As String = Nothing


        Try
            fileName = String.Format("{0}{1}{2}{3}", cachedDataDirPath, "CV_", checkSum, ".cache")

            ' GetFullPath resolves any ..\ segments in the checksum. A name that climbs out of the
            ' cache directory is refused here, before the file is touched.
            If Not IsInsideDirectory(fileName, cachedDataDirPath) Then
                Return Nothing
            End If

            If Not System.IO.File.Exists(fileName) Then
                Return Nothing
            End If

            ' Reads DataSize bytes through the encrypted reader; any exception while opening or
            ' reading returns Nothing, as do the earlier checks.
            Using fileReader As New FenviNor.CvReader.CvEncryptedFileReader(fileName)
                ' read the data from the file 
                Return fileReader.ReadBytes(fileReader.DataSize)

            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appending the separator stops a sibling folder such as "MediaX" from passing as inside
    ''' "Media". The prefix comparison ignores case.
    ''' </summary>
    Private Shared Function IsInsideDirectory(ByVal filePath As String, ByVal dirPath As String) As Boolean
        Dim fullDir As String = Path.GetFullPath(dirPath)
        If Not fullDir.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            fullDir &= Path.DirectorySeparatorChar
        End If
        Return Path.GetFullPath(filePath).StartsWith(fullDir, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Builds an empty document with a UTF-8 declaration and the RenvoVelService root.
    ''' The other XML methods append their elements under this root.
    ''' </summary>
    Private Shared Function CreateXmlDocument(ByRef xmlDoc As XmlDocument, ByRef nsMgr As XmlNamespaceManager, ByRef prefix As String) As Boolean
        xmlDoc = New XmlDocument()

        Dim xmlDec As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", "utf-8", "yes")
        xmlDoc.AppendChild(xmlDec)

        Dim root As XmlElement = xmlDoc.CreateElement("RenvoVelService", XML_NAMESPACE)
        ' Because the root is created in this namespace, and every other element is created with
        ' DocumentElement.NamespaceURI, all elements share one default namespace and serialise
        ' without prefixes.
        root.SetAttribute("xmlns", XML_NAMESPACE)
        xmlDoc.AppendChild(root)

        prefix = "cv"

        ' The manager maps the "cv" prefix to the root namespace so XPath lookups can address
        ' these elements.
        nsMgr = New XmlNamespaceManager(xmlDoc.NameTable)
        nsMgr.AddNamespace(prefix, xmlDoc.DocumentElement.NamespaceURI)

    End Function

    Private Shared Function CopyXmlDocumentToByteArray(ByVal xmlDoc As XmlDocument) As Byte()
        Using memoryStream As New MemoryStream()
            ' Save writes the whole document, including the UTF-8 declaration, and leaves the
            ' stream position at the end.
            xmlDoc.Save(memoryStream)

            ' Reset the 'CurrentPosition' in the memory stream to 0.
            memoryStream.Position = 0

            ' Without the rewind above, Read would start at the end and copy nothing. The bound is
            ' Length minus 1 because Visual Basic array bounds are inclusive, which gives exactly
            ' Length bytes.
            Dim byteArray As Byte() = New Byte(CInt(memoryStream.Length - 1)) {}
            'Now read from the memory stream 
            memoryStream.Read(byteArray, 0, byteArray.Length)
            Return byteArray
        End Using
    End Function

End Class

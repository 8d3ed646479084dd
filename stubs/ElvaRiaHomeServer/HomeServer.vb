' Stands in for the maker's servers the online upload service (ElvaRiaUploadService) talks to: the "Home" SOAP web
' service (HomeService.asmx), the blob storage it hands upload addresses for, and the subtitle REST
' API (api/). A small working replacement on loopback: it keeps what is uploaded under its store
' folder and answers the service's questions and lists from what it holds. Only the accounts the
' run adds (AddAccount / --account user:password) are customers; a call with another user name or
' password is refused: the answer is empty (no customer info; False).
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml.Linq

Namespace ElvaRia.HomeServer

    Public Class HomeServer
        Implements IDisposable

        Private Const SOAP_ENV As String = "http://schemas.xmlsoap.org/soap/envelope/"
        ' Container names of the data locations (DataLocations values the client sends as integers).
        Private Shared ReadOnly LocationNames As New Dictionary(Of Integer, String) From {
            {0, "original"}, {1, "local"}, {2, "local_240p"}, {3, "localcache"}, {7, "azure"}, {8, "azurechineseserver"}, {9, "australia"},
            {20, "q240"}, {21, "q360"}, {22, "q480"}, {23, "q576"}, {24, "q720"}, {25, "q1080"},
            {30, "cv_240p"}, {31, "cv_360p"}, {32, "cv_480p"}, {33, "cv_720p"}, {34, "cv_1080p"}}

        Private ReadOnly listener As New HttpListener()
        Private ReadOnly _prefix As String
        Private ReadOnly blocks As New Dictionary(Of String, Dictionary(Of String, Byte()))
        Private ReadOnly accounts As New Dictionary(Of String, String)
        ' The calls that carry no password.
        Private Shared ReadOnly OpenMethods As String() = {"GetVideoLinkForLibrary", "GetEmbeddedVideoLinkForLibrary", "FullReSync_GetServerCurrentTime"}

        ''' <summary>Address the server answers at, ending with "/".</summary>
        Public ReadOnly Property Prefix As String
            Get
                Return _prefix
            End Get
        End Property

        ''' <summary>Folder that holds blobs\, subtitles\ and records\.</summary>
        Public ReadOnly Property StoreDirPath As String

        ''' <summary>prefix e.g. "http://127.0.0.1:8626/ElvaRiaHome/".</summary>
        Public Sub New(ByVal prefix As String, ByVal storeDirPath As String)
            _prefix = If(prefix.EndsWith("/"), prefix, prefix & "/")
            Me.StoreDirPath = storeDirPath
            listener.Prefixes.Add(_prefix)
        End Sub

        Public Sub AddAccount(ByVal userName As String, ByVal password As String)
            SyncLock accounts
                accounts(userName) = password
            End SyncLock
        End Sub

        Public Sub Start()
            Directory.CreateDirectory(StoreDirPath)
            listener.Start()
            listener.BeginGetContext(AddressOf OnRequest, Nothing)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If listener.IsListening Then listener.Stop()
            listener.Close()
        End Sub

        Private Sub OnRequest(ByVal result As IAsyncResult)
            Dim context As HttpListenerContext
            Try
                context = listener.EndGetContext(result)
                listener.BeginGetContext(AddressOf OnRequest, Nothing)
            Catch ex As Exception
                Return
            End Try
            Try
                Dim path = context.Request.Url.AbsolutePath.Substring(New Uri(prefix.Replace("+", "localhost").Replace("*", "localhost")).AbsolutePath.Length)
                Console.WriteLine("{0:HH:mm:ss} {1} {2}", Date.Now, context.Request.HttpMethod, context.Request.Url.PathAndQuery)
                If path.StartsWith("HomeService.asmx", StringComparison.OrdinalIgnoreCase) Then
                    HandleSoap(context)
                ElseIf path.StartsWith("blob/") Then
                    HandleBlob(context, path.Substring(5))
                ElseIf path.StartsWith("api/") Then
                    HandleApi(context, path.Substring(4))
                Else
                    Reply(context, 404, "text/plain", "Not found")
                End If
            Catch ex As Exception
                Console.WriteLine(ex)
                Try
                    Reply(context, 500, "text/plain", ex.Message)
                Catch
                End Try
            End Try
        End Sub

        Private Shared Sub Reply(ByVal context As HttpListenerContext, ByVal status As Integer, ByVal contentType As String, ByVal body As String)
            Dim data = Encoding.UTF8.GetBytes(body)
            context.Response.StatusCode = status
            context.Response.ContentType = contentType
            context.Response.ContentLength64 = data.Length
            context.Response.OutputStream.Write(data, 0, data.Length)
            context.Response.Close()
        End Sub

        Private Shared Function ReadBody(ByVal context As HttpListenerContext) As Byte()
            Using memory As New MemoryStream()
                context.Request.InputStream.CopyTo(memory)
                Return memory.ToArray()
            End Using
        End Function

#Region "Blob storage"

        Private Function BlobFilePath(ByVal container As String, ByVal blobName As String) As String
            Return Path.Combine(StoreDirPath, "blobs", container, blobName)
        End Function

        ''' <summary>
        ''' PUT blob/{container}/{name}?comp=block&amp;blockid=X keeps a block, ?comp=blocklist writes
        ''' the listed blocks as the blob; a plain PUT writes the body; GET returns the blob;
        ''' GET blob/{container}?comp=list lists what the container holds.
        ''' </summary>
        Private Sub HandleBlob(ByVal context As HttpListenerContext, ByVal path As String)
            Dim parts = path.Split(New Char() {"/"c}, 2)
            Dim container = Uri.UnescapeDataString(parts(0)).ToLowerInvariant()
            Dim comp = context.Request.QueryString("comp")
            If parts.Length = 1 OrElse parts(1) = String.Empty Then
                Dim dir = IO.Path.Combine(StoreDirPath, "blobs", container)
                Dim names = If(Directory.Exists(dir), Directory.GetFiles(dir).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(n) n).ToArray(), New String() {})
                Dim list = New XElement("EnumerationResults", New XAttribute("ContainerName", container),
                                        New XElement("Blobs", names.Select(Function(n) New XElement("Blob", New XElement("Name", n), New XElement("Properties", New XElement("Content-Length", New FileInfo(IO.Path.Combine(dir, n)).Length))))))
                Reply(context, 200, "application/xml", list.ToString())
                Return
            End If
            Dim blobName = Uri.UnescapeDataString(parts(1))
            Dim key = container & "/" & blobName
            Dim filePath = BlobFilePath(container, blobName)
            Select Case context.Request.HttpMethod
                Case "PUT"
                    Dim body = ReadBody(context)
                    If comp = "block" Then
                        SyncLock blocks
                            If Not blocks.ContainsKey(key) Then blocks(key) = New Dictionary(Of String, Byte())
                            blocks(key)(context.Request.QueryString("blockid")) = body
                        End SyncLock
                    ElseIf comp = "blocklist" Then
                        Dim ids = XElement.Parse(Encoding.UTF8.GetString(body)).Elements().Select(Function(e) e.Value).ToList()
                        Dim pending As Dictionary(Of String, Byte())
                        SyncLock blocks
                            pending = If(blocks.ContainsKey(key), blocks(key), New Dictionary(Of String, Byte()))
                            blocks.Remove(key)
                        End SyncLock
                        If ids.Any(Function(id) Not pending.ContainsKey(id)) Then
                            Reply(context, 400, "text/plain", "InvalidBlockList")
                            Return
                        End If
                        Directory.CreateDirectory(IO.Path.GetDirectoryName(filePath))
                        Using output = File.Create(filePath)
                            For Each id In ids
                                output.Write(pending(id), 0, pending(id).Length)
                            Next
                        End Using
                        Console.WriteLine("stored {0}", filePath)
                    Else
                        Directory.CreateDirectory(IO.Path.GetDirectoryName(filePath))
                        File.WriteAllBytes(filePath, body)
                        Console.WriteLine("stored {0}", filePath)
                    End If
                    Reply(context, 201, "text/plain", String.Empty)
                Case "GET"
                    If Not File.Exists(filePath) Then
                        Reply(context, 404, "text/plain", "BlobNotFound")
                        Return
                    End If
                    Dim data = File.ReadAllBytes(filePath)
                    context.Response.ContentType = "application/octet-stream"
                    context.Response.ContentLength64 = data.Length
                    context.Response.OutputStream.Write(data, 0, data.Length)
                    context.Response.Close()
                Case Else
                    Reply(context, 405, "text/plain", "Method not allowed")
            End Select
        End Sub

        ''' <summary>The blob of this checksum in the location's container (any extension), or Nothing.</summary>
        Private Function FindBlob(ByVal location As Integer, ByVal checksum As String) As String
            Dim container As String = Nothing
            If Not LocationNames.TryGetValue(location, container) Then container = location.ToString()
            Dim dir = Path.Combine(StoreDirPath, "blobs", container)
            If Not Directory.Exists(dir) OrElse String.IsNullOrEmpty(checksum) Then Return Nothing
            Return Directory.GetFiles(dir).FirstOrDefault(Function(f) String.Equals(Path.GetFileNameWithoutExtension(f), checksum, StringComparison.OrdinalIgnoreCase))
        End Function

        Private Function BlobUrl(ByVal filePath As String) As String
            Dim container = Path.GetFileName(Path.GetDirectoryName(filePath))
            Return prefix & "blob/" & container & "/" & Uri.EscapeDataString(Path.GetFileName(filePath))
        End Function

#End Region

#Region "Subtitle API"

        ''' <summary>
        ''' PUT customers/{id}/videos/{guid}/chapters/{n}/subtitle stores the SRT text;
        ''' GET customers/{id}/videos/{guid}/subtitles lists the chapters held.
        ''' </summary>
        Private Sub HandleApi(ByVal context As HttpListenerContext, ByVal path As String)
            Dim parts = path.Split("/"c).Select(Function(p) Uri.UnescapeDataString(p)).ToArray()
            If parts.Length >= 4 AndAlso parts(0) = "customers" AndAlso parts(2) = "videos" Then
                Dim videoDir = IO.Path.Combine(StoreDirPath, "subtitles", parts(1), parts(3).Trim("{"c, "}"c).ToUpperInvariant())
                If context.Request.HttpMethod = "PUT" AndAlso parts.Length = 7 AndAlso parts(4) = "chapters" AndAlso parts(6) = "subtitle" Then
                    Directory.CreateDirectory(videoDir)
                    Dim filePath = IO.Path.Combine(videoDir, CInt(parts(5)) & ".srt")
                    File.WriteAllBytes(filePath, ReadBody(context))
                    Console.WriteLine("stored {0}", filePath)
                    Reply(context, 200, "application/json", "true")
                    Return
                ElseIf context.Request.HttpMethod = "GET" AndAlso parts.Length = 5 AndAlso parts(4) = "subtitles" Then
                    Dim chapters = If(Directory.Exists(videoDir), Directory.GetFiles(videoDir, "*.srt").Select(Function(f) IO.Path.GetFileNameWithoutExtension(f)).OrderBy(Function(n) CInt(n)), Enumerable.Empty(Of String)())
                    Reply(context, 200, "application/json", "[" & String.Join(",", chapters) & "]")
                    Return
                End If
            End If
            Reply(context, 404, "text/plain", "Not found")
        End Sub

#End Region

#Region "Home SOAP service"

        ''' <summary>
        ''' Document/literal calls: the body's first element names the method, its children are
        ''' the parameters; the answer is {method}Response/{method}Result in the caller's namespace.
        ''' </summary>
        Private Sub HandleSoap(ByVal context As HttpListenerContext)
            Dim envelope = XDocument.Parse(Encoding.UTF8.GetString(ReadBody(context)))
            Dim request = envelope.Root.Elements().First(Function(e) e.Name.LocalName = "Body").Elements().First()
            Dim ns = request.Name.Namespace
            Dim args = request.Elements().ToDictionary(Function(e) e.Name.LocalName, Function(e) e)
            Dim arg = Function(name As String) If(args.ContainsKey(name), args(name).Value, String.Empty)
            Dim result As Object
            Dim password As String = Nothing, refused As Boolean
            SyncLock accounts
                refused = Not OpenMethods.Contains(request.Name.LocalName) AndAlso Not (accounts.TryGetValue(arg("userName"), password) AndAlso password = arg("password"))
            End SyncLock
            Select Case If(refused, "Refused", request.Name.LocalName)
                Case "Refused"
                    result = Nothing
                Case "GetCustomerInfo"
                    result = GetCustomerInfo(arg("userName"), ns)
                Case "IsDataAvailableInAzure"
                    result = FindBlob(CInt(arg("location")), arg("checksum")) IsNot Nothing
                Case "GetAzureUploadUrl"
                    result = prefix & "blob/" & Uri.EscapeDataString(arg("container").ToLowerInvariant()) & "/" & Uri.EscapeDataString(arg("blobName")) & "?sv=loopback"
                Case "SyncLybraryServerVideoUploadLocationV2"
                    Dim container As String = Nothing
                    If Not LocationNames.TryGetValue(CInt(arg("location")), container) Then container = arg("location")
                    result = New XElement(ns + "Url", prefix & "blob/" & container & "/" & Uri.EscapeDataString(arg("checksum").ToUpperInvariant()))
                Case "SyncLybraryServerVideoUploadConfirm"
                    result = FindBlob(CInt(arg("location")), arg("checksum")) IsNot Nothing
                Case "GetVideoLinkForLibrary", "GetEmbeddedVideoLinkForLibrary"
                    result = GetVideoLink(arg("recordChecksum"), CInt(arg("location")), request.Name.LocalName.Contains("Embedded"))
                Case "SyncRecord"
                    SaveRecord(arg("videoGuid"), New XElement("Record", New XElement("Title", arg("title")), New XElement("CategoryPath", arg("categoryPath")), New XElement("MetaValue", arg("metaValue"))))
                    result = True
                Case "SetVideoCategory"
                    result = UpdateRecordCategory(arg("videoGuid"), arg("categoryPath"))
                Case "SyncCategory"
                    Dim categories = LoadXml("categories.xml", "Categories")
                    categories.Elements("Category").Where(Function(c) c.@ID = arg("categoryId")).Remove()
                    categories.Add(New XElement("Category", New XAttribute("ID", arg("categoryId")), arg("categoryPath")))
                    categories.Save(Path.Combine(StoreDirPath, "categories.xml"))
                    result = True
                Case "SaveLocalCacheServerAddress"
                    Dim accounts = LoadXml("accounts.xml", "Accounts")
                    accounts.Elements("Account").Where(Function(a) a.@Name = arg("userName")).Remove()
                    accounts.Add(New XElement("Account", New XAttribute("Name", arg("userName")), New XElement("CacheServerAddress", arg("address"))))
                    accounts.Save(Path.Combine(StoreDirPath, "accounts.xml"))
                    result = True
                Case "GetLocalCacheServerAddress"
                    result = LoadXml("accounts.xml", "Accounts").Elements("Account").Where(Function(a) a.@Name = arg("userName")).Select(Function(a) a.Element("CacheServerAddress").Value).FirstOrDefault()
                    If result Is Nothing Then result = String.Empty
                Case "FullReSync_GetServerCurrentTime"
                    result = Date.UtcNow
                Case "FullReSync_SendCategoryStructureUpdate"
                    For Each video In If(args.ContainsKey("videos"), args("videos").Elements(), Enumerable.Empty(Of XElement)())
                        UpdateRecordCategory(video.Elements().First(Function(e) e.Name.LocalName = "VideoChecksum").Value,
                                             video.Elements().First(Function(e) e.Name.LocalName = "CategoryDescription").Value)
                    Next
                    result = True
                Case "FullReSync_DeleteVideosPriorToDate"
                    Dim beginTime = Xml.XmlConvert.ToDateTime(arg("beginTime"), Xml.XmlDateTimeSerializationMode.Utc)
                    For Each file In Directory.GetFiles(RecordsDirPath(), "*.xml")
                        If IO.File.GetLastWriteTimeUtc(file) < beginTime Then IO.File.Delete(file)
                    Next
                    result = True
                Case Else
                    Reply(context, 500, "text/xml", SoapFault("Server did not recognize the value of HTTP Header SOAPAction: " & request.Name.LocalName))
                    Return
            End Select
            Dim resultElement As New XElement(ns + (request.Name.LocalName & "Result"))
            If TypeOf result Is XElement Then
                resultElement.Add(result)
            ElseIf TypeOf result Is IEnumerable(Of XElement) Then
                resultElement.Add(CType(result, IEnumerable(Of XElement)))
            ElseIf result Is Nothing Then
                resultElement = Nothing
            ElseIf TypeOf result Is Boolean Then
                resultElement.Value = If(CBool(result), "true", "false")
            ElseIf TypeOf result Is Date Then
                resultElement.Value = Xml.XmlConvert.ToString(CDate(result), Xml.XmlDateTimeSerializationMode.Utc)
            Else
                resultElement.Value = result.ToString()
            End If
            Dim soap As XNamespace = SOAP_ENV
            Dim answer As New XDocument(New XElement(soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", SOAP_ENV),
                                                     New XElement(soap + "Body", New XElement(ns + (request.Name.LocalName & "Response"), resultElement))))
            Reply(context, 200, "text/xml; charset=utf-8", answer.Declaration?.ToString() & answer.ToString(SaveOptions.DisableFormatting))
        End Sub

        Private Shared Function SoapFault(ByVal message As String) As String
            Dim soap As XNamespace = SOAP_ENV
            Return New XElement(soap + "Envelope", New XElement(soap + "Body", New XElement(soap + "Fault", New XElement("faultcode", "soap:Client"), New XElement("faultstring", message)))).ToString()
        End Function

        ''' <summary>
        ''' A signed-in account is a customer; its GUID and CRM ID follow from the name, so
        ''' they stay the same across runs. The CRM ID is the number in an admin account's name
        ''' ("adm1042" is customer 1042), as the service reads it too.
        ''' </summary>
        Private Shared Function GetCustomerInfo(ByVal userName As String, ByVal ns As XNamespace) As IEnumerable(Of XElement)
            Dim hash As Byte()
            Using md5 = System.Security.Cryptography.MD5.Create()
                hash = md5.ComputeHash(Encoding.UTF8.GetBytes(userName.ToUpperInvariant()))
            End Using
            Return {New XElement(ns + "CustomerGuid", New Guid(hash).ToString()),
                    New XElement(ns + "CustomerName", userName),
                    New XElement(ns + "CountryCode", "AU"),
                    New XElement(ns + "CustomerCrmId", If(Text.RegularExpressions.Regex.IsMatch(userName, "\d+"), CInt(Text.RegularExpressions.Regex.Match(userName, "\d+").Value), (BitConverter.ToInt32(hash, 0) And &H7FFFFFF) + 1))}
        End Function

        Private Function RecordsDirPath() As String
            Dim dir = Path.Combine(StoreDirPath, "records")
            Directory.CreateDirectory(dir)
            Return dir
        End Function

        Private Function RecordFilePath(ByVal videoGuid As String) As String
            Return Path.Combine(RecordsDirPath(), videoGuid.Trim("{"c, "}"c).ToUpperInvariant() & ".xml")
        End Function

        Private Sub SaveRecord(ByVal videoGuid As String, ByVal record As XElement)
            record.Save(RecordFilePath(videoGuid))
        End Sub

        Private Function UpdateRecordCategory(ByVal videoGuid As String, ByVal categoryPath As String) As Boolean
            Dim filePath = RecordFilePath(videoGuid)
            If Not File.Exists(filePath) Then Return False
            Dim record = XElement.Load(filePath)
            record.SetElementValue("CategoryPath", categoryPath)
            record.Save(filePath)
            Return True
        End Function

        Private Function LoadXml(ByVal fileName As String, ByVal rootName As String) As XElement
            Dim filePath = Path.Combine(StoreDirPath, fileName)
            Return If(File.Exists(filePath), XElement.Load(filePath), New XElement(rootName))
        End Function

        ''' <summary>
        ''' The player (or embed) address of a record the service has synced; empty when the record
        ''' is not held.
        ''' </summary>
        Private Function GetVideoLink(ByVal recordChecksum As String, ByVal location As Integer, ByVal embedded As Boolean) As String
            If Not File.Exists(RecordFilePath(recordChecksum)) Then Return String.Empty
            Dim link = String.Format("{0}player/{1}?location={2}", prefix, recordChecksum.Trim("{"c, "}"c).ToUpperInvariant(), location)
            Return If(embedded, String.Format("<iframe src=""{0}&embed=1"" allowfullscreen></iframe>", link), link)
        End Function

#End Region

    End Class

    Public Module Program
        ''' <summary>ElvaRiaHomeServer.exe [prefix] [store folder] [--account user:password ...]; stops on Enter or end of input.</summary>
        Public Sub Main(ByVal args As String())
            Dim prefix = If(args.Length > 0, args(0), "http://127.0.0.1:8626/ElvaRiaHome/")
            Dim store = If(args.Length > 1, args(1), Path.Combine(Environment.CurrentDirectory, "HomeServerStore"))
            Using server As New HomeServer(prefix, store)
                For i = 2 To args.Length - 2 Step 2
                    If args(i) = "--account" Then server.AddAccount(args(i + 1).Split(":"c)(0), args(i + 1).Substring(args(i + 1).IndexOf(":"c) + 1))
                Next
                server.Start()
                Console.WriteLine("Home server replacement listening on {0}, store {1}", prefix, server.StoreDirPath)
                If Console.In.ReadLine() Is Nothing Then Threading.Thread.Sleep(Threading.Timeout.Infinite)
            End Using
        End Sub
    End Module

End Namespace

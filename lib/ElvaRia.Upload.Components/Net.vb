Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports ElvaRia.Upload.Components.Controller.Database

Namespace ElvaRia.Upload.Components.au.com.elvaria.home

    ''' <summary>
    ''' Customer record of the Home web service.
    ''' </summary>
    <Serializable()>
    Public Class CustomerInfo
        Public Property CustomerGuid As Guid
        Public Property CustomerName As String
        Public Property CountryCode As String
        Public Property CustomerCrmId As Integer
    End Class

    ''' <summary>
    ''' Client of the Home web service (SOAP). Its address is the appSettings value
    ''' "HomeServiceUrl" of the program's configuration file.
    ''' </summary>
    <WebServiceBinding(Name:="HomeServiceSoap", [Namespace]:="http://home.elvaria.com.au/")>
    Public Class HomeService
        Inherits SoapHttpClientProtocol

        Public Sub New()
            Url = If(System.Configuration.ConfigurationManager.AppSettings("HomeServiceUrl"), "http://localhost/ElvaRiaHome/HomeService.asmx")
        End Sub

        <SoapDocumentMethod("http://home.elvaria.com.au/GetCustomerInfo")>
        Public Function GetCustomerInfo(ByVal userName As String, ByVal password As String) As CustomerInfo
            Return CType(Invoke("GetCustomerInfo", New Object() {userName, password})(0), CustomerInfo)
        End Function

        <SoapDocumentMethod("http://home.elvaria.com.au/IsDataAvailableInAzure")>
        Public Function IsDataAvailableInAzure(ByVal userName As String, ByVal password As String, ByVal location As Integer, ByVal checksum As String) As Boolean
            Return CBool(Invoke("IsDataAvailableInAzure", New Object() {userName, password, location, checksum})(0))
        End Function

        <SoapDocumentMethod("http://home.elvaria.com.au/GetAzureUploadUrl")>
        Public Function GetAzureUploadUrl(ByVal userName As String, ByVal password As String, ByVal container As String, ByVal blobName As String) As String
            Return CStr(Invoke("GetAzureUploadUrl", New Object() {userName, password, container, blobName})(0))
        End Function

        <SoapDocumentMethod("http://home.elvaria.com.au/GetVideoLinkForLibrary")>
        Public Function GetVideoLinkForLibrary(ByVal recordChecksum As String, ByVal userName As String, ByVal location As Integer) As String
            Return CStr(Invoke("GetVideoLinkForLibrary", New Object() {recordChecksum, userName, location})(0))
        End Function

        <SoapDocumentMethod("http://home.elvaria.com.au/GetEmbeddedVideoLinkForLibrary")>
        Public Function GetEmbeddedVideoLinkForLibrary(ByVal recordChecksum As String, ByVal userName As String, ByVal location As Integer) As String
            Return CStr(Invoke("GetEmbeddedVideoLinkForLibrary", New Object() {recordChecksum, userName, location})(0))
        End Function

        <SoapDocumentMethod("http://home.elvaria.com.au/SyncRecord")>
        Public Function SyncRecord(ByVal userName As String, ByVal password As String, ByVal videoGuid As String, ByVal title As String, ByVal categoryPath As String, ByVal metaValue As String) As Boolean
            Return CBool(Invoke("SyncRecord", New Object() {userName, password, videoGuid, title, categoryPath, metaValue})(0))
        End Function

        <SoapDocumentMethod("http://home.elvaria.com.au/SyncCategory")>
        Public Function SyncCategory(ByVal userName As String, ByVal password As String, ByVal categoryId As Integer, ByVal categoryPath As String) As Boolean
            Return CBool(Invoke("SyncCategory", New Object() {userName, password, categoryId, categoryPath})(0))
        End Function

        <SoapDocumentMethod("http://home.elvaria.com.au/SetVideoCategory")>
        Public Function SetVideoCategory(ByVal userName As String, ByVal password As String, ByVal videoGuid As String, ByVal categoryPath As String) As Boolean
            Return CBool(Invoke("SetVideoCategory", New Object() {userName, password, videoGuid, categoryPath})(0))
        End Function

        <SoapDocumentMethod("http://home.elvaria.com.au/FullReSync_GetServerCurrentTime")>
        Public Function FullReSync_GetServerCurrentTime() As Date
            Return CDate(Invoke("FullReSync_GetServerCurrentTime", New Object() {})(0))
        End Function

        <SoapDocumentMethod("http://home.elvaria.com.au/FullReSync_SendCategoryStructureUpdate")>
        Public Function FullReSync_SendCategoryStructureUpdate(ByVal userName As String, ByVal password As String, ByVal videos As Net.VideoProxyForFullUpdate()) As Boolean
            Return CBool(Invoke("FullReSync_SendCategoryStructureUpdate", New Object() {userName, password, videos})(0))
        End Function

        <SoapDocumentMethod("http://home.elvaria.com.au/FullReSync_DeleteVideosPriorToDate")>
        Public Function FullReSync_DeleteVideosPriorToDate(ByVal userName As String, ByVal password As String, ByVal beginTime As Date) As Boolean
            Return CBool(Invoke("FullReSync_DeleteVideosPriorToDate", New Object() {userName, password, beginTime})(0))
        End Function
    End Class
End Namespace

Namespace ElvaRia.Upload.Components.Net

    ''' <summary>
    ''' A video and the category it now sits in, for a full structure resync.
    ''' </summary>
    <Serializable()>
    Public Class VideoProxyForFullUpdate
        Public Property VideoChecksum As Guid
        Public Property LocalCategoryId As Integer
        Public Property CategoryDescription As String
    End Class

    ''' <summary>
    ''' The Home web service as the upload components use it. The *InThread calls run on a
    ''' worker thread, so a caller that is aborted does not leave a request behind on its own
    ''' thread.
    ''' </summary>
    Public Class CvHomeAdmin
        Inherits au.com.elvaria.home.HomeService

        Private Function InThread(Of T)(ByVal [call] As Func(Of T)) As T
            Dim result As T
            Dim failure As Exception = Nothing
            Dim worker As New Thread(Sub()
                                         Try
                                             result = [call]()
                                         Catch ex As Exception
                                             failure = ex
                                         End Try
                                     End Sub) With {.IsBackground = True}
            worker.Start()
            Try
                worker.Join()
            Catch ex As ThreadAbortException
                Abort()
                Throw
            End Try
            If failure IsNot Nothing Then Throw failure
            Return result
        End Function

        Public Function IsDataAvailableInAzureInThread(ByVal userName As String, ByVal password As String, ByVal location As DataLocations, ByVal checksum As String) As Boolean
            Return InThread(Function() IsDataAvailableInAzure(userName, password, location, checksum))
        End Function

        Public Function GetVideoLinkForLibraryInThread(ByVal recordChecksum As String, ByVal userName As String, ByVal location As DataLocations) As String
            Return InThread(Function() GetVideoLinkForLibrary(recordChecksum, userName, location))
        End Function

        Public Function GetEmbeddedVideoLinkForLibraryInThread(ByVal recordChecksum As String, ByVal userName As String, ByVal location As DataLocations) As String
            Return InThread(Function() GetEmbeddedVideoLinkForLibrary(recordChecksum, userName, location))
        End Function

        Public Function FullReSync_GetSendCategoryStructureUpdateInThread(ByVal userName As String, ByVal password As String, ByVal videos As VideoProxyForFullUpdate()) As Boolean
            Return InThread(Function() FullReSync_SendCategoryStructureUpdate(userName, password, videos))
        End Function
    End Class

    ''' <summary>
    ''' Puts one file into Azure blob storage through the upload address the Home service hands
    ''' out, reporting progress to the IProgressDisplayer service.
    ''' </summary>
    Public MustInherit Class AzureUploaderBase
        Implements IDisposable

        Private Const BLOCK_SIZE As Integer = 4 * 1024 * 1024
        Protected ReadOnly services As IServiceProvider

        Public Event ProcedureStarted As EventHandler
        Public Event ProcedureAborted As EventHandler
        Public Event ProcedureFinished As EventHandler

        Protected Sub New(ByVal provider As IServiceProvider)
            services = provider
        End Sub

        Protected Sub Upload(ByVal blobName As String, ByVal sourceFilePath As String, ByVal container As String)
            RaiseEvent ProcedureStarted(Me, EventArgs.Empty)
            Try
                Dim user = If(services.GetService(Of CvHomeUser)(), New CvHomeUser())
                Dim admin = If(services.GetService(Of CvHomeAdmin)(), New CvHomeAdmin() With {.Proxy = user.Proxy})
                Dim uploadUrl = admin.GetAzureUploadUrl(user.UserName, user.Password, container, blobName)
                Dim displayer = services.GetService(Of IProgressDisplayer)()
                Dim blockIds As New List(Of String)
                Using source = FileUtil.GetReadOnlyFileStream(sourceFilePath)
                    Dim buffer(BLOCK_SIZE - 1) As Byte
                    Dim sent As Long = 0
                    Do
                        Dim read = source.Read(buffer, 0, buffer.Length)
                        If read <= 0 Then Exit Do
                        Dim blockId = Convert.ToBase64String(BitConverter.GetBytes(blockIds.Count))
                        Send(uploadUrl & "&comp=block&blockid=" & Uri.EscapeDataString(blockId), buffer, read, admin.Proxy)
                        blockIds.Add(blockId)
                        sent += read
                        If displayer IsNot Nothing Then displayer.Progress = If(source.Length = 0, 100, sent * 100.0 / source.Length)
                    Loop
                End Using
                Dim list = System.Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><BlockList>" & String.Concat(blockIds.Select(Function(b) "<Latest>" & b & "</Latest>")) & "</BlockList>")
                Send(uploadUrl & "&comp=blocklist", list, list.Length, admin.Proxy)
                RaiseEvent ProcedureFinished(Me, EventArgs.Empty)
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                RaiseEvent ProcedureAborted(Me, New FenviNor.CvEventArgs(Nothing, ex))
            End Try
        End Sub

        Private Shared Sub Send(ByVal url As String, ByVal data As Byte(), ByVal count As Integer, ByVal proxy As IWebProxy)
            Dim request = CType(WebRequest.Create(url), HttpWebRequest)
            request.Method = "PUT"
            request.Proxy = proxy
            request.Headers.Add("x-ms-version", "2019-12-12")
            request.ContentLength = count
            Using body = request.GetRequestStream()
                body.Write(data, 0, count)
            End Using
            request.GetResponse().Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' Uploads a converted video or audio file, named by its checksum, to the location's
    ''' container.
    ''' </summary>
    Public Class AzureDataUploader
        Inherits AzureUploaderBase

        Public Sub New(ByVal provider As IServiceProvider)
            MyBase.New(provider)
        End Sub

        Public Sub Run(ByVal checksum As String, ByVal sourceFilePath As String, ByVal location As DataLocations)
            Upload(checksum.ToUpperInvariant() & Path.GetExtension(sourceFilePath), sourceFilePath, location.ToString().ToLowerInvariant())
        End Sub
    End Class

    ''' <summary>
    ''' Uploads any other file (database backups, resources) under the given name and container.
    ''' </summary>
    Public Class AzureNonVideoDataUploader
        Inherits AzureUploaderBase

        Public Sub New(ByVal provider As IServiceProvider)
            MyBase.New(provider)
        End Sub

        Public Sub Run(ByVal fileIdentifier As String, ByVal sourceFilePath As String, ByVal container As String)
            Upload(fileIdentifier, sourceFilePath, container)
        End Sub
    End Class

End Namespace

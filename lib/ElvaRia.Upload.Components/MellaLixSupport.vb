Imports System.ComponentModel.Design
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

Namespace ElvaRia.Upload.Components.Controller

    ''' <summary>
    ''' Runs one task (BeginProcessTask) on a pool thread: ProcessStarted, then ProcessCompleted, or
    ''' ProcessAborted with the exception that ended it; EndProcessTask runs last either way.
    ''' Services of the task come from the provider given to the constructor.
    ''' </summary>
    Public MustInherit Class ProcessControllerInThreadPool
        Implements IServiceProvider, IDisposable

        Public Event ProcessStarted As EventHandler
        Public Event ProcessAborted As EventHandler(Of ProcessAbortedEventArgs)
        Public Event ProcessCompleted As EventHandler

        Private ReadOnly services As ServiceContainer
        Private ReadOnly finished As New ManualResetEvent(True)
        Private _running As Integer

        Protected Sub New(ByVal parentProvider As IServiceProvider)
            services = New ServiceContainer(parentProvider)
        End Sub

        Public ReadOnly Property Running As Boolean
            Get
                Return Thread.VolatileRead(_running) = 1
            End Get
        End Property

        ''' <summary>Set by Stop; a long task checks it and ends early.</summary>
        Protected ReadOnly Property Stopping As Boolean

        ''' <summary>Starts the task unless it is running; waitUntilFinished blocks until it has ended.</summary>
        Public Sub Start(ByVal waitUntilFinished As Boolean)
            If Interlocked.CompareExchange(_running, 1, 0) <> 0 Then Return
            _Stopping = False
            finished.Reset()
            ThreadPool.QueueUserWorkItem(AddressOf Run)
            If waitUntilFinished Then finished.WaitOne()
        End Sub

        Public Sub [Stop]()
            _Stopping = True
        End Sub

        ''' <summary>True when the task ended within the timeout (milliseconds).</summary>
        Public Function WaitForFinish(ByVal timeout As Integer) As Boolean
            Return finished.WaitOne(timeout)
        End Function

        Private Sub Run(ByVal state As Object)
            Try
                RaiseEvent ProcessStarted(Me, EventArgs.Empty)
                BeginProcessTask()
                OnProcessCompleted(EventArgs.Empty)
            Catch ex As Exception
                OnProcessAborted(New ProcessAbortedEventArgs(ex))
            Finally
                Try
                    EndProcessTask()
                Finally
                    Thread.VolatileWrite(_running, 0)
                    finished.Set()
                End Try
            End Try
        End Sub

        Protected MustOverride Sub BeginProcessTask()

        Protected Overridable Sub EndProcessTask()
        End Sub

        Protected Overridable Sub OnProcessAborted(ByVal e As ProcessAbortedEventArgs)
            RaiseEvent ProcessAborted(Me, e)
        End Sub

        Protected Overridable Sub OnProcessCompleted(ByVal e As EventArgs)
            RaiseEvent ProcessCompleted(Me, e)
        End Sub

        Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
            Return services.GetService(serviceType)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
            services.Dispose()
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Controller.WindowsService

    ''' <summary>The account a Windows service logs on as.</summary>
    <Serializable()>
    Public Class ServiceStartCredential
        Public Property UserName As String
        Public Property Password As String

        ''' <summary>The built-in LocalSystem account (no password).</summary>
        Public Shared ReadOnly Property LocalSystem As New ServiceStartCredential With {.UserName = "LocalSystem", .Password = String.Empty}
    End Class

    Public Class WindowsServiceException
        Inherits Exception

        Public Sub New(ByVal errorCode As Integer, ByVal errorMessage As String)
            MyBase.New(errorMessage)
            Me.ErrorCode = errorCode
            Me.ErrorMessage = errorMessage
        End Sub

        ''' <summary>The Win32 result of the service call (2 = access denied / not found on the service control manager).</summary>
        Public ReadOnly Property ErrorCode As Integer
        Public ReadOnly Property ErrorMessage As String
    End Class

    ''' <summary>
    ''' Reads and changes the logon account of one installed Windows service: the account is the
    ''' service key's ObjectName in the registry, a change goes through the service control manager
    ''' (sc.exe config). Without admin rights the change is handed to an elevated run of the program
    ''' (-servicename:&lt;name&gt; -servicecredential:&lt;file&gt; switches) with the credential in a protected file.
    ''' </summary>
    Public Class WindowsServiceManager

        Private ReadOnly serviceName As String

        Public Sub New(ByVal serviceName As String)
            Me.serviceName = serviceName
        End Sub

        Public Function GetCredential() As ServiceStartCredential
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & serviceName)
                If key Is Nothing Then Return Nothing
                Return New ServiceStartCredential With {.UserName = CStr(key.GetValue("ObjectName", ServiceStartCredential.LocalSystem.UserName))}
            End Using
        End Function

        Public Sub SetCredential(ByVal credential As ServiceStartCredential)
            Dim info As New ProcessStartInfo("sc.exe", String.Format("config ""{0}"" obj= ""{1}"" password= ""{2}""", serviceName, credential.UserName, credential.Password)) With {
                .UseShellExecute = False, .CreateNoWindow = True, .RedirectStandardOutput = True}
            Using process As Process = Process.Start(info)
                Dim output As String = process.StandardOutput.ReadToEnd()
                process.WaitForExit()
                If process.ExitCode <> 0 Then Throw New WindowsServiceException(process.ExitCode, output.Trim())
            End Using
        End Sub

        ''' <summary>Runs the program elevated to apply the credential; True when it reported success.</summary>
        Public Function SetCredentialInUAC(ByVal credential As ServiceStartCredential, ByVal executablePath As String) As Boolean
            Dim credentialFile As String = Path.GetTempFileName()
            Try
                SerializeCredential(credential, credentialFile)
                Dim info As New ProcessStartInfo(executablePath, String.Format("""-servicename:{0}"" ""-servicecredential:{1}""", serviceName, credentialFile)) With {.Verb = "runas", .UseShellExecute = True}
                Using process As Process = Process.Start(info)
                    process.WaitForExit()
                    Return process.ExitCode = 0
                End Using
            Finally
                If File.Exists(credentialFile) Then File.Delete(credentialFile)
            End Try
        End Function

        ''' <summary>Writes the credential protected for the current user (DPAPI).</summary>
        Public Sub SerializeCredential(ByVal credential As ServiceStartCredential, ByVal filePath As String)
            Dim plain As Byte() = Encoding.UTF8.GetBytes(String.Concat(credential.UserName, vbNullChar, credential.Password))
            File.WriteAllBytes(filePath, ProtectedData.Protect(plain, Nothing, DataProtectionScope.CurrentUser))
        End Sub

        Public Function DeserializeCredential(ByVal filePath As String) As ServiceStartCredential
            Dim parts As String() = Encoding.UTF8.GetString(ProtectedData.Unprotect(File.ReadAllBytes(filePath), Nothing, DataProtectionScope.CurrentUser)).Split(vbNullChar(0))
            Return New ServiceStartCredential With {.UserName = parts(0), .Password = If(parts.Length > 1, parts(1), String.Empty)}
        End Function
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Data

    ''' <summary>The kinds of online link of a record (bit values; ShowIfSync* mark the links shown for synced mobile/tablet copies).</summary>
    <Flags()>
    Public Enum LinkType
        Wireless = 1
        Home = 2
        HdPlus = 4
        WmvEncode = 8
        ElvariaStructureBlog = 16
        ShowIfSyncMobile = 32
        ShowIfSyncTablet = 64
    End Enum

End Namespace

Namespace ElvaRia.Upload.Components

    ''' <summary>
    ''' A named list of values that expire: an item not read or written for SlidingExpiryTime is
    ''' dropped. Lists with the same ID share their items.
    ''' </summary>
    Public Class TemporaryList(Of T)

        Private Shared ReadOnly lists As New Dictionary(Of String, Dictionary(Of String, KeyValuePair(Of T, DateTime)))
        Private ReadOnly items As Dictionary(Of String, KeyValuePair(Of T, DateTime))

        Public Sub New(ByVal listId As String)
            SyncLock lists
                If Not lists.TryGetValue(listId, items) Then
                    items = New Dictionary(Of String, KeyValuePair(Of T, DateTime))
                    lists.Add(listId, items)
                End If
            End SyncLock
        End Sub

        Public Property SlidingExpiryTime As TimeSpan = TimeSpan.FromMinutes(20)

        ''' <summary>The item, or the type's default when it is absent or has expired.</summary>
        Public Function GetItem(ByVal key As String) As T
            SyncLock items
                Dim entry As KeyValuePair(Of T, DateTime)
                If Not items.TryGetValue(key, entry) Then Return Nothing
                If DateTime.UtcNow - entry.Value > SlidingExpiryTime Then
                    items.Remove(key)
                    Return Nothing
                End If
                items(key) = New KeyValuePair(Of T, DateTime)(entry.Key, DateTime.UtcNow)
                Return entry.Key
            End SyncLock
        End Function

        Public Sub SetItem(ByVal key As String, ByVal value As T)
            SyncLock items
                items(key) = New KeyValuePair(Of T, DateTime)(value, DateTime.UtcNow)
            End SyncLock
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Extensions

    Public Module StringExtension

        ''' <summary>Turns the line breaks of stored text (\n, \r or \r\n) into the \r\n a text box shows.</summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function FormatLineBreak(ByVal text As String) As String
            If String.IsNullOrEmpty(text) Then Return text
            Return text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Replace(vbLf, vbCrLf)
        End Function

    End Module

End Namespace

Namespace ElvaRia.Upload.Components

    Partial Public Class VideoUtility

        ''' <summary>
        ''' The play length of an audio file in seconds (milliseconds when inMilliseconds is set):
        ''' MP4/M4A from the movie header, MP3 from its first frame's bit rate over the file's audio
        ''' bytes; 0 when it can't be read.
        ''' </summary>
        Public Shared Function GetAudioDuration(ByVal filePath As String, Optional ByVal inMilliseconds As Boolean = False) As Double
            Dim seconds As Double = 0
            Select Case System.IO.Path.GetExtension(filePath).ToLowerInvariant()
                Case ".mp4", ".m4a"
                    seconds = GetVideoDuration(filePath, False)
                Case ".mp3"
                    seconds = GetMp3Duration(filePath)
            End Select
            Return If(inMilliseconds, seconds * 1000, seconds)
        End Function

        Private Shared ReadOnly Mp3Mpeg1Layer3Bitrates As Integer() = {0, 32, 40, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320, 0}
        Private Shared ReadOnly Mp3Mpeg2Layer3Bitrates As Integer() = {0, 8, 16, 24, 32, 40, 48, 56, 64, 80, 96, 112, 128, 144, 160, 0}

        ''' <summary>Constant bit rate estimate: audio bytes (after an ID3v2 tag) * 8 / bit rate of the first frame.</summary>
        Private Shared Function GetMp3Duration(ByVal filePath As String) As Double
            Dim data As Byte() = File.ReadAllBytes(filePath)
            Dim start As Integer = 0
            If data.Length > 10 AndAlso data(0) = AscW("I"c) AndAlso data(1) = AscW("D"c) AndAlso data(2) = AscW("3"c) Then
                start = 10 + ((data(6) And &H7F) << 21 Or (data(7) And &H7F) << 14 Or (data(8) And &H7F) << 7 Or (data(9) And &H7F))
            End If
            For index As Integer = start To data.Length - 4
                If data(index) = &HFF AndAlso (data(index + 1) And &HE6) = &HE2 Then
                    Dim mpeg1 As Boolean = (data(index + 1) And &H8) <> 0
                    Dim bitrateIndex As Integer = data(index + 2) >> 4
                    Dim kbps As Integer = If(mpeg1, Mp3Mpeg1Layer3Bitrates(bitrateIndex), Mp3Mpeg2Layer3Bitrates(bitrateIndex))
                    If kbps = 0 Then Continue For
                    Return (data.Length - index) * 8.0 / (kbps * 1000.0)
                End If
            Next
            Return 0
        End Function

        ''' <summary>The link without its query (signature, expiry), e.g. for the file name it names.</summary>
        Public Shared Function GetUriWithoutQuery(ByVal link As String) As Uri
            Dim uri As New Uri(link)
            Return New Uri(uri.GetLeftPart(UriPartial.Path))
        End Function

        ''' <summary>What a signed video download link names: quality folder, file name and expiry.</summary>
        Public Class VideoDownloadFileInfo
            Public Property FileName As String
            ''' <summary>The frame height of the folder the file is in ("720" in .../720/x.mp4); 0 when none.</summary>
            Public Property Quality As Integer
            ''' <summary>The link's Expires value (Unix seconds); 0 when absent.</summary>
            Public Property Expires As Long
        End Class

        Public Shared Function ParseVideoDownloadLink(ByVal link As String) As VideoDownloadFileInfo
            Dim uri As New Uri(link)
            Dim result As New VideoDownloadFileInfo With {.FileName = System.IO.Path.GetFileName(uri.AbsolutePath)}
            Dim segments As String() = uri.AbsolutePath.Trim("/"c).Split("/"c)
            If segments.Length >= 2 Then
                Dim quality As Integer
                If Integer.TryParse(segments(segments.Length - 2), quality) Then result.Quality = quality
            End If
            For Each pair As String In uri.Query.TrimStart("?"c).Split("&"c)
                Dim parts As String() = pair.Split("="c)
                Dim expires As Long
                If parts.Length = 2 AndAlso String.Equals(parts(0), "Expires", StringComparison.OrdinalIgnoreCase) AndAlso Long.TryParse(parts(1), expires) Then result.Expires = expires
            Next
            Return result
        End Function

    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Controller.Configuration

    Partial Public Class CacheServerInfoManager

        ''' <summary>This computer's full DNS name (host.domain), or its host name when it is in no domain.</summary>
        Public Shared Function GetDefaultHostName() As String
            Dim domain As String = GetComputerDomain()
            Dim host As String = System.Net.Dns.GetHostName()
            Return If(domain Is Nothing, host, String.Format("{0}.{1}", host, domain))
        End Function

        ''' <summary>The DNS domain this computer is in; Nothing when it is in none.</summary>
        Public Shared Function GetComputerDomain() As String
            Dim domain As String = System.Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().DomainName
            Return If(String.IsNullOrEmpty(domain), Nothing, domain)
        End Function

        ''' <summary>Stores the address players use for the local cache server (HKLM ...\ElvaRia Home CacheServerAddress).</summary>
        Public Sub SetDefaultCacheServerAddress(ByVal address As String)
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(FenviNor.CvRegConstants.HOME_KEY_NAME)
                key.SetValue(FenviNor.CvRegConstants.HOME_LOCAL_SERVER_ADDRESS, If(address, String.Empty))
            End Using
        End Sub

    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Net

    ''' <summary>A user name and password in clear (for the proxy configuration file).</summary>
    Public Class PlainCredential
        Public Property Domain As String
        Public Property UserName As String
        Public Property Password As String
    End Class

    Public Class ProxyServerInfo
        Public Property Address As String
        Public Property Port As Integer
        Public Property BypassOnLocal As Boolean
    End Class

    Public Class AutomaticConfigurationScriptInfo
        Public Property ScriptPath As String
        Public Property BypassOnLocal As Boolean
    End Class

    ''' <summary>The library server's proxy settings, which its services read from ProxyManager.ConfigurationFilePath.</summary>
    Public Class ProxyConfiguration
        Public Property UseProxy As Boolean
        Public Property ManualProxy As ProxyServerInfo
        Public Property UseAutoConfiguredScript As Boolean
        Public Property AutomaticConfigurationScriptInfo As AutomaticConfigurationScriptInfo
        Public Property UseDefaultCredential As Boolean
        Public Property LibraryCredential As PlainCredential
    End Class

    Public NotInheritable Class ProxyManager

        ''' <summary>CommonApplicationData\ElvaRia\ProxyConfiguration.xml</summary>
        Public Shared ReadOnly Property ConfigurationFilePath As String
            Get
                Return System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ElvaRia", "ProxyConfiguration.xml")
            End Get
        End Property

        Public Shared Sub SaveProxyConfiguration(ByVal configuration As ProxyConfiguration)
            Directory.CreateDirectory(System.IO.Path.GetDirectoryName(ConfigurationFilePath))
            Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(ProxyConfiguration))
            Using stream As FileStream = File.Create(ConfigurationFilePath)
                serializer.Serialize(stream, configuration)
            End Using
        End Sub

        Public Shared Function LoadProxyConfiguration() As ProxyConfiguration
            If Not File.Exists(ConfigurationFilePath) Then Return Nothing
            Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(ProxyConfiguration))
            Using stream As FileStream = File.OpenRead(ConfigurationFilePath)
                Return CType(serializer.Deserialize(stream), ProxyConfiguration)
            End Using
        End Function
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Conversion

    Partial Public Class RecordResolutionResolver

        ''' <summary>The quality a frame height is offered in (fileType is kept for the caller's log; the bucket depends on height only).</summary>
        Public Function GetHighestQualityLocation(ByVal frameHeight As Integer, ByVal fileType As String) As Controller.Database.DataLocations
            If frameHeight >= 1080 Then Return Controller.Database.DataLocations.Cv_1080p
            If frameHeight >= 720 Then Return Controller.Database.DataLocations.Cv_720p
            If frameHeight >= 480 Then Return Controller.Database.DataLocations.Cv_480p
            If frameHeight >= 360 Then Return Controller.Database.DataLocations.Cv_360p
            Return Controller.Database.DataLocations.Cv_240p
        End Function

        ''' <summary>The frame height of a quality location (1080 for Cv_1080p ...); 0 for other locations.</summary>
        Public Function GetResolutionByDataLocation(ByVal location As Controller.Database.DataLocations) As Integer
            Select Case location
                Case Controller.Database.DataLocations.Cv_1080p : Return 1080
                Case Controller.Database.DataLocations.Cv_720p : Return 720
                Case Controller.Database.DataLocations.Cv_480p : Return 480
                Case Controller.Database.DataLocations.Cv_360p : Return 360
                Case Controller.Database.DataLocations.Cv_240p : Return 240
                Case Else : Return 0
            End Select
        End Function

    End Class

End Namespace

Namespace ElvaRia.Upload.Components

    ''' <summary>
    ''' MellaLix's LocalCacheServerInfoPanel: the account's local cache server address kept on the Home service.
    ''' The web method names follow the panel's texts; without a Home service both calls fail.
    ''' </summary>
    Partial Public Class CvHomeUser

        ''' <summary>Sends CacheServerAddress to the Home service; throws when the service refuses or cannot be reached.</summary>
        Public Sub SaveRemoteHomeSettingInfo()
            Using service As New au.com.elvaria.home.HomeService() With {.Proxy = Proxy}
                If Not service.SaveLocalCacheServerAddress(UserName, Password, If(CacheServerAddress, String.Empty)) Then
                    Throw New InvalidOperationException("The remote server did not accept the local cache server settings.")
                End If
            End Using
        End Sub

        ''' <summary>Reads the account's cache server address from the Home service into CacheServerAddress; False on any failure.</summary>
        Public Function LoadSecuritySettingFromHome() As Boolean
            Try
                Using service As New au.com.elvaria.home.HomeService() With {.Proxy = Proxy}
                    CacheServerAddress = service.GetLocalCacheServerAddress(UserName, Password)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.au.com.elvaria.home

    Partial Public Class HomeService
        <System.Web.Services.Protocols.SoapDocumentMethod("http://home.elvaria.com.au/SaveLocalCacheServerAddress")>
        Public Function SaveLocalCacheServerAddress(ByVal userName As String, ByVal password As String, ByVal address As String) As Boolean
            Return CBool(Invoke("SaveLocalCacheServerAddress", New Object() {userName, password, address})(0))
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethod("http://home.elvaria.com.au/GetLocalCacheServerAddress")>
        Public Function GetLocalCacheServerAddress(ByVal userName As String, ByVal password As String) As String
            Return CStr(Invoke("GetLocalCacheServerAddress", New Object() {userName, password})(0))
        End Function
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Net.Download

    ''' <summary>MellaLix's AsyncVideoDownloader: the error of the last Execute (Nothing when it finished or was cancelled).</summary>
    Partial Public Class VideoDownloader
        Private _error As Exception

        Public ReadOnly Property [Error] As Exception
            Get
                Return _error
            End Get
        End Property

        Private Sub RecordDownloadError(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles Me.DownloadExceptionThrown
            _error = e.Error
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Data

    Partial Public Class CacheFileUtility
        ''' <summary>For MellaLix: True when the local cache under rootDirPath holds a video file of this chapter checksum (any line).</summary>
        Public Shared Function IsVideoLocalCacheFileExisted(ByVal rootDirPath As String, ByVal checksum As String) As Boolean
            Return EnumerateLocalCacheVideoFiles(rootDirPath, checksum).Any()
        End Function
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Controller.Database

    Partial Public Class RecordSyncManager
        ''' <summary>
        ''' MellaLix's UiController (tablet sync menu): a record's files at a location can be synced when it has chapter
        ''' checksums and the location is a real one (not Invalid/Original).
        ''' </summary>
        Public Function IsRecordFileEligibleForSync(ByVal recordId As Integer, ByVal checksums As IEnumerable(Of String), ByVal location As DataLocations) As Boolean
            If checksums Is Nothing OrElse location = DataLocations.Invalid OrElse location = DataLocations.Original Then Return False
            Return checksums.Any(Function(c) Not String.IsNullOrEmpty(c))
        End Function
    End Class

End Namespace

' helper 17 pending: classes of product libraries whose owners (lib/...) were still working, written from
' 023's calls. Each block names the lib it belongs to; move it there (same names) and delete it here.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Threading

' ---- lib/ElvaRia.Data.Local (helper 4) ----
Namespace Global.ElvaRia.Data.Local


    Public Class DataChangedEventArgs
        Inherits EventArgs
        Public Sub New(ByVal source As String)
            Me.Source = source
        End Sub
        Public ReadOnly Property Source As String
    End Class

    Public Interface IDataChangeMonitor
        Event DataChanged As EventHandler(Of DataChangedEventArgs)
        Sub StartMonitoring()
        Sub StopMonitoring()
    End Interface

    Public Module LibraryDataProviderExtensions
        ''' <summary>
        ''' Ticks of the last write of the library database file the provider loads.
        ''' </summary>
        <Extension()>
        Public Function LastWriteTime(Of T As {Class, New})(ByVal provider As LibraryDataProvider(Of T)) As Long
            Dim filePath As String = LibraryInfo.DatabaseFilePath
            Return If(File.Exists(filePath), File.GetLastWriteTime(filePath).Ticks, 0L)
        End Function
    End Module

End Namespace

Namespace Global.ElvaRia.Data.Local.Controllers

    Public Class DataChangeMonitorFactory
        ''' <summary>
        ''' Watches one file by its last write time, every intervalMs; with waitForStableWrite a change
        ''' is reported once the time has stayed the same for one interval (the writer is done).
        ''' </summary>
        Public Shared Function CreateFileChangeMonitor(ByVal services As IServiceProvider, ByVal filePath As String, ByVal intervalMs As Integer, ByVal waitForStableWrite As Boolean) As IDataChangeMonitor
            Return New FileChangeMonitor(filePath, intervalMs, waitForStableWrite)
        End Function

        Private Class FileChangeMonitor
            Implements IDataChangeMonitor

            Private ReadOnly filePath As String
            Private ReadOnly intervalMs As Integer
            Private ReadOnly waitForStableWrite As Boolean
            Private timer As Timer
            Private reportedTime As Date
            Private lastSeenTime As Date

            Public Event DataChanged As EventHandler(Of DataChangedEventArgs) Implements IDataChangeMonitor.DataChanged

            Public Sub New(ByVal filePath As String, ByVal intervalMs As Integer, ByVal waitForStableWrite As Boolean)
                Me.filePath = filePath
                Me.intervalMs = intervalMs
                Me.waitForStableWrite = waitForStableWrite
            End Sub

            Public Sub StartMonitoring() Implements IDataChangeMonitor.StartMonitoring
                reportedTime = GetWriteTime()
                lastSeenTime = reportedTime
                timer = New Timer(AddressOf Check, Nothing, intervalMs, intervalMs)
            End Sub

            Public Sub StopMonitoring() Implements IDataChangeMonitor.StopMonitoring
                If timer IsNot Nothing Then
                    timer.Dispose()
                    timer = Nothing
                End If
            End Sub

            Private Function GetWriteTime() As Date
                Return If(File.Exists(filePath), File.GetLastWriteTime(filePath), Date.MinValue)
            End Function

            Private Sub Check(ByVal state As Object)
                Dim current As Date = GetWriteTime()
                Dim stable As Boolean = (current = lastSeenTime)
                lastSeenTime = current
                If current <> reportedTime AndAlso (stable OrElse Not waitForStableWrite) Then
                    reportedTime = current
                    RaiseEvent DataChanged(Me, New DataChangedEventArgs(filePath))
                End If
            End Sub
        End Class
    End Class

End Namespace

' ---- lib/ElvaRia.Upload.Components (helper 4) ----
Namespace Global.ElvaRia.Upload.Components.Models
    <Flags()>
    Public Enum LibraryServiceHealthStatus As Integer
        None = 0
        BadFolderPermissionsBinaryDataPath = 1
        BadFolderPermissionsLocalCachePath = 2
        BadFolderPermissionsDatabaseFilePath = 4
        BadHomeServiceData = 8
        InternetConnectivityError = 16
        OnlineServiceEndPointError = 32
    End Enum
End Namespace

' ---- lib/ElvaRia.Library (helper 4): the hosts of the library components ----
Namespace Global.ElvaRia.Library.DownloadService.Host
    ''' <summary>Stand-in for the local host of the online download service: it hosts nothing and reports the online end point as failing.</summary>
    Public Class DownloadServiceLocalHostManager
        Implements IDisposable
        Public Sub New(ByVal services As IServiceProvider)
        End Sub
        Public Sub StartHosting()
        End Sub
        Public Function IsOnlineCommonServiceError() As Boolean
            Return True
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
Namespace Global.ElvaRia.Heartbeat
    ''' <summary>Stand-in for the heartbeat to the maker's online service: it sends nothing.</summary>
    Public Class HeartbeatManager
        Public Sub New(ByVal services As IServiceProvider, ByVal customerCrmId As Integer, ByVal version As String, ByVal binaryDirPath As String,
                       ByVal scheduleManager As ElvaRia.Upload.Components.Data.Schedule.ScheduleManager, ByVal syncData As ElvaRia.Upload.Components.Data.Sync.SyncData,
                       ByVal serverAddress As String, ByVal dataSource As ElvaRia.Data.Local.DirectLibraryDataSource)
        End Sub
        Public Shared Function CreateBasicServices(ByVal parentProvider As IServiceProvider) As IServiceProvider
            Return New System.ComponentModel.Design.ServiceContainer(parentProvider)
        End Function
        Public Sub Start()
        End Sub
    End Class
End Namespace

' ---- 044 UsageReport (helper 7): ranking types, compile-only; nothing in 023 starts the usage manager ----
Namespace Global.UsageReport
    Public Class CvRankingInfoSet
        Public Property AffinityGroups As IEnumerable(Of CvAffinityGroup)
        Public Property OverallRankingList As List(Of CvRecordAccessCountInfo)
    End Class
    Public Class CvAffinityGroup
        Public Property Members As IEnumerable(Of CvAffinityGroupMember)
    End Class
    Public Class CvAffinityGroupMember
        Public Property Elements As IEnumerable(Of CvRecordAccessCountInfo)
        Public Property Rank As Double
    End Class
End Namespace

' ---- lib/ElvaRia.Library (helper 4): ElvaRia.Library.Components, the services the library server hosts ----
Namespace Global.ElvaRia.Library.Components

    Public Interface ILibraryScheduler
        ''' <summary>Runs callback after dueTime ms, then every period ms.</summary>
        Sub Add(ByVal callback As TimerCallback, ByVal state As Object, ByVal dueTime As Integer, ByVal period As Integer)
    End Interface

    Public Class SsoUrl
        Public Property Url As String
    End Class

    Public Class OnlineUrl
        Public Property Url As String
    End Class

    ''' <summary>Links of the maker's online service (SSO, online player).</summary>
    Public Interface IOnlineInfoManager
        Function GetSsoUrl() As SsoUrl
        Function GetOnlineUrl(ByVal baseUrl As String) As OnlineUrl
    End Interface

    ''' <summary>A request on the sync port another component answers (state of the accepted socket).</summary>
    Public Class RequestSocketState
        Public Property Socket As System.Net.Sockets.Socket
        Public Property Header As String
    End Class

    Public Interface IRequestSocketHandler
        Function CanHandle(ByVal state As RequestSocketState) As Boolean
        Sub Handle(ByVal state As RequestSocketState)
    End Interface

    Public Class HttpWebRequestUtil
        Public Shared Function GetState(ByVal socket As System.Net.Sockets.Socket, ByVal header As String) As RequestSocketState
            Return New RequestSocketState With {.Socket = socket, .Header = header}
        End Function
    End Class

    ''' <summary>Announces a listening end point to the online service while it runs.</summary>
    Public Interface IEchoService
        Function Register(ByVal endPoint As System.Net.EndPoint, ByVal interval As TimeSpan) As Guid
        Sub Unregister(ByVal registration As Guid)
    End Interface

End Namespace

Namespace Global.ElvaRia.Library.Components.Controllers
    Public Class XmlFormatter
        Public Shared Sub Save(ByVal value As Object, ByVal stream As Stream)
            Dim serializer As New System.Xml.Serialization.XmlSerializer(value.GetType())
            serializer.Serialize(stream, value)
        End Sub
    End Class
End Namespace

Namespace Global.ElvaRia.Library.Components.Host

    ''' <summary>
    ''' The services every library component host has: a displayer (console and trace) and a
    ''' scheduler. Online services (SSO, echo, content deleter) come from the online host, absent here.
    ''' </summary>
    Public Class HostServiceProvider
        Public Shared Function CreateBasicServices(ByVal parentProvider As IServiceProvider) As IServiceProvider
            Dim container As New System.ComponentModel.Design.ServiceContainer(parentProvider)
            container.AddService(GetType(ElvaRia.Upload.Components.IDisplayer), New ConsoleDisplayer())
            container.AddService(GetType(ILibraryScheduler), New TimerScheduler())
            Return container
        End Function

        Private Class ConsoleDisplayer
            Implements ElvaRia.Upload.Components.IDisplayer
            Private text As String
            Public Property Message As String Implements ElvaRia.Upload.Components.IDisplayer.Message
                Get
                    Return text
                End Get
                Set(ByVal value As String)
                    text = value
                    Console.WriteLine(value)
                    Trace.WriteLine(value)
                End Set
            End Property
        End Class

        Private Class TimerScheduler
            Implements ILibraryScheduler
            Private ReadOnly timers As New List(Of Timer)
            Public Sub Add(ByVal callback As TimerCallback, ByVal state As Object, ByVal dueTime As Integer, ByVal period As Integer) Implements ILibraryScheduler.Add
                SyncLock timers
                    timers.Add(New Timer(callback, state, dueTime, period))
                End SyncLock
            End Sub
        End Class
    End Class

End Namespace

' ---- stand-ins for the maker's online services (download service host, heartbeat): not reachable here ----
Namespace Global.ElvaRia.Library.DownloadService.Host
    Public Class ProxyUtil
        ''' <summary>The proxy the library is set to use (CvNetEx.GetCurrentProxy).</summary>
        Public Shared Function GetCurrentProxySettings() As System.Net.IWebProxy
            Using net As New FenviNor.CvNetEx
                Return net.GetCurrentProxy()
            End Using
        End Function
    End Class
    Public Class HostServiceProvider
        Public Shared Property CountryCode As String
        Public Shared Property CustomerGuid As Guid
        Public Shared Function CreateBasicServices(ByVal parentProvider As IServiceProvider) As IServiceProvider
            Return New System.ComponentModel.Design.ServiceContainer(parentProvider)
        End Function
    End Class
End Namespace

' ---- interim forms of members asked of their owners (helper 4: Upload.Components/Data.Local; lead: FenviNor.CvNetEx) ----
Namespace Global.ElvaRia.Upload.Components.Controller.Configuration
    Public Class HomeCredential
        Public Property UserName As String
        Public Property Password As String
    End Class

    ''' <summary>The home service settings file (HomeSettings.xml under CommonApplicationData\ElvaRia).</summary>
    Public Class HomeConfigureManager
        Implements IDisposable
        Public Shared ReadOnly Property SettingsFilePath As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ElvaRia", "HomeSettings.xml")
            End Get
        End Property
        Public Sub SaveCredential(ByVal credential As HomeCredential)
            Directory.CreateDirectory(Path.GetDirectoryName(SettingsFilePath))
            Using stream As New FileStream(SettingsFilePath, FileMode.Create)
                Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(HomeCredential))
                serializer.Serialize(stream, credential)
            End Using
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace Global.ElvaRia.Upload.Components

    Public Module InterimMemberExtensions
        <Extension()>
        Public Sub SetDefaultCacheServerAddress(ByVal manager As Controller.Configuration.CacheServerInfoManager, ByVal address As String)
            Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(FenviNor.CvRegConstants.HOME_KEY_NAME)
                key.SetValue(FenviNor.CvRegConstants.HOME_LOCAL_SERVER_ADDRESS, address)
            End Using
        End Sub
        <Extension()>
        Public Function GetServiceController(ByVal net As FenviNor.CvNetEx, ByVal serviceName As String) As System.ServiceProcess.ServiceController
            Try
                Return System.ServiceProcess.ServiceController.GetServices().FirstOrDefault(Function(s) s.ServiceName = serviceName)
            Catch
                Return Nothing
            End Try
        End Function
        <Extension()>
        Public Function GetState(ByVal deleter As ElvaRia.Data.Local.ILibraryContentDeleter) As ElvaRia.Data.Local.LibraryContentDeletionState
            Return Nothing
        End Function
        <Extension()>
        Public Sub Delete(ByVal deleter As ElvaRia.Data.Local.ILibraryContentDeleter, ByVal state As ElvaRia.Data.Local.LibraryContentDeletionState)
            deleter.BeginDeletion(state)
        End Sub
        <Extension()>
        Public Sub EndDeletion(ByVal deleter As ElvaRia.Data.Local.ILibraryContentDeleter)
        End Sub
    End Module
End Namespace

Namespace Global.ElvaRia.Upload.Components.Data
    Public Class LinkController
        ''' <summary>The tracking code of an online link ("...?code=X" or the bare code).</summary>
        Public Shared Function GetTrackingCode(ByVal link As String) As String
            If String.IsNullOrEmpty(link) Then Return Nothing
            Dim index As Integer = link.IndexOf("code=", StringComparison.OrdinalIgnoreCase)
            Return If(index < 0, link, link.Substring(index + 5).Split("&"c)(0))
        End Function
    End Class
End Namespace

Namespace Global.ElvaRia.Components.ProfileManager
    Public Module ProfilesExtension
        ''' <summary>The profile's file in the install folder's Profiles directory.</summary>
        <Extension()>
        Public Function GetFileName(ByVal profile As Profiles) As String
            Return String.Format("{0}.xml", profile)
        End Function
    End Module
End Namespace

' ---- 044 (helper 7): grouping of users' record rankings, interim ----
Namespace Global.Utility
    Public Module EnumerableStatistics
        <Extension()>
        Public Function Median(ByVal values As IEnumerable(Of Double)) As Double
            Dim sorted = values.OrderBy(Function(v) v).ToList()
            If sorted.Count = 0 Then Return 0
            Dim middle As Integer = sorted.Count \ 2
            Return If(sorted.Count Mod 2 = 1, sorted(middle), (sorted(middle - 1) + sorted(middle)) / 2)
        End Function
    End Module
End Namespace

Namespace Global.Utility.Grouping
    ''' <summary>
    ''' Groups sources (e.g. users' rankings) that share element keys (e.g. record IDs) into affinity
    ''' groups; each group has one member per key, holding that key's elements from the group's
    ''' sources. An element's key is its first public property of type TKey; a source's elements
    ''' are its Elements, a member's Elements and a group's Members are set.
    ''' </summary>
    Public Class AffinityGroupMaker
        Public Shared Function Group(Of TKey, TElement, TSource, TMember As New, TGroup As New)(ByVal sources As IEnumerable(Of TSource)) As IEnumerable(Of TGroup)
            Dim keyProperty = GetType(TElement).GetProperties().First(Function(p) p.PropertyType Is GetType(TKey))
            Dim sourceList = sources.ToList()
            Dim elementsOf = sourceList.Select(Function(src) CType(CObj(src).Elements, IEnumerable(Of TElement)).ToList()).ToList()
            Dim groupOf(sourceList.Count - 1) As Integer
            For i As Integer = 0 To groupOf.Length - 1
                groupOf(i) = i
            Next
            Dim find As Func(Of Integer, Integer) = Function(i)
                                                        While groupOf(i) <> i
                                                            i = groupOf(i)
                                                        End While
                                                        Return i
                                                    End Function
            Dim firstSourceOfKey As New Dictionary(Of TKey, Integer)
            For i As Integer = 0 To sourceList.Count - 1
                For Each element In elementsOf(i)
                    Dim key = CType(keyProperty.GetValue(element), TKey)
                    If firstSourceOfKey.ContainsKey(key) Then
                        groupOf(find(i)) = find(firstSourceOfKey(key))
                    Else
                        firstSourceOfKey.Add(key, i)
                    End If
                Next
            Next
            Dim result As New List(Of TGroup)
            For Each groupSources In Enumerable.Range(0, sourceList.Count).GroupBy(Function(i) find(i))
                Dim members As New List(Of TMember)
                For Each keyElements In groupSources.SelectMany(Function(i) elementsOf(i)).GroupBy(Function(e) CType(keyProperty.GetValue(e), TKey))
                    Dim member As New TMember
                    CObj(member).Elements = keyElements.ToList()
                    members.Add(member)
                Next
                Dim affinityGroup As New TGroup
                CObj(affinityGroup).Members = members
                result.Add(affinityGroup)
            Next
            Return result
        End Function
    End Class
End Namespace

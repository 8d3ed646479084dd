Imports System.IO
Imports System.Xml.Linq
Imports FenviNor

Namespace ElvaRia.Upload.Components.Controller.Database

    ''' <summary>
    ''' Where a converted or uploaded copy of a file lives.
    ''' </summary>
    Public Enum DataLocations As Integer
        Invalid = -1
        Original = 0
        Local = 1
        Local_240p = 2
        LocalCache = 3
        Cache = 4
        Server = 5
        ElvaRia = 6
        Azure = 7
        AzureChineseServer = 8
        Australia = 9
        Resized = 10
        Q240 = 20
        Q360 = 21
        Q480 = 22
        Q576 = 23
        Q720 = 24
        Q1080 = 25
        Cv_240p = 30
        Cv_360p = 31
        Cv_480p = 32
        Cv_720p = 33
        Cv_1080p = 34
        ' Resolutions of local cache copies, lowest to highest.
        Unknown = 40
        LowRes = 41
        MediumResLow = 42
        MediumRes = 43
        MediumResHigh = 44
        HighRes = 45
        [Default] = 50
        US = 51
        ' Where cached copies and online formats of a record are kept.
        Preview1 = 52
        Preview2 = 53
        Preview3 = 54
        Preview4 = 55
        Mobile = 56
        Tablet = 57
        Online = 58
        Padding01 = 59
    End Enum

    ''' <summary>
    ''' A small XML file of named values under CommonAppData\ElvaRia\ElvaRia Online\Service.
    ''' </summary>
    Friend Class PersistedStore
        Friend Shared ReadOnly Property StorageDirPath As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ElvaRia", "ElvaRia Online", "Service")
            End Get
        End Property

        Private ReadOnly filePath As String
        Private ReadOnly syncRoot As New Object

        Friend Sub New(ByVal fileName As String)
            filePath = Path.Combine(StorageDirPath, fileName)
        End Sub

        Friend Function Load() As XElement
            SyncLock syncRoot
                Try
                    If File.Exists(filePath) Then Return XElement.Load(filePath)
                Catch ex As Exception
                    FenviNor.Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Stored list is unreadable and starts empty: " & filePath, "{E5D8F2E4-0F0B-4D89-9C1C-8F0E5B9A3D21}")
                End Try
                Return New XElement("Items")
            End SyncLock
        End Function

        Friend Sub Save(ByVal root As XElement)
            SyncLock syncRoot
                Directory.CreateDirectory(StorageDirPath)
                root.Save(filePath)
            End SyncLock
        End Sub

        Friend Function GetValue(ByVal key As String) As String
            Dim item = Load().Elements("Item").FirstOrDefault(Function(e) CStr(e.@Key) = key)
            Return If(item Is Nothing, Nothing, item.Value)
        End Function

        Friend Sub SetValue(ByVal key As String, ByVal value As String)
            SyncLock syncRoot
                Dim root = Load()
                Dim item = root.Elements("Item").FirstOrDefault(Function(e) CStr(e.@Key) = key)
                If value Is Nothing Then
                    If item IsNot Nothing Then item.Remove()
                ElseIf item Is Nothing Then
                    root.Add(New XElement("Item", New XAttribute("Key", key), value))
                Else
                    item.Value = value
                End If
                Save(root)
            End SyncLock
        End Sub

        Friend Sub Clear()
            Save(New XElement("Items"))
        End Sub
    End Class

    ''' <summary>
    ''' Base of the persisted lists: a GUID-named file that holds the values and when they
    ''' were written. The list counts as expired once ValidPeriod has passed since then.
    ''' </summary>
    Public MustInherit Class PersistedList
        Private ReadOnly store As PersistedStore

        Protected Sub New(ByVal id As Guid)
            Me.ID = id
            store = New PersistedStore(id.ToString("B").ToUpperInvariant() & ".xml")
        End Sub

        Public ReadOnly Property ID As Guid
        Public Property Name As String
        Public Property ValidPeriod As TimeSpan = TimeSpan.MaxValue

        Public Function IsExpired() As Boolean
            Dim root = store.Load()
            Dim written As Date
            If Not Date.TryParse(CStr(root.@Updated), Nothing, Globalization.DateTimeStyles.RoundtripKind, written) Then Return True
            If ValidPeriod = TimeSpan.MaxValue Then Return False
            Return Date.UtcNow - written > ValidPeriod
        End Function

        Public Sub Reset()
            store.Clear()
        End Sub

        Protected Function LoadItems() As IEnumerable(Of XElement)
            Return store.Load().Elements("Item").ToList()
        End Function

        Protected Sub SaveItems(ByVal items As IEnumerable(Of XElement), ByVal touch As Boolean)
            Dim old = store.Load()
            Dim root As New XElement("Items", New XAttribute("Name", If(Name, String.Empty)), items)
            If touch Then
                root.SetAttributeValue("Updated", Date.UtcNow.ToString("o"))
            ElseIf old.Attribute("Updated") IsNot Nothing Then
                root.SetAttributeValue("Updated", old.@Updated)
            End If
            store.Save(root)
        End Sub
    End Class

    ''' <summary>
    ''' A persisted list of IDs.
    ''' </summary>
    Public Class NumberList
        Inherits PersistedList

        Public Sub New(ByVal id As Guid)
            MyBase.New(id)
        End Sub

        Public Function GetValues() As List(Of Long)
            Return LoadItems().Select(Function(e) CLng(e.Value)).ToList()
        End Function

        Public Function Contains(ByVal value As Long) As Boolean
            Return GetValues().Contains(value)
        End Function

        Public Sub Add(ByVal value As Long)
            Dim values = GetValues()
            If values.Contains(value) Then Return
            values.Add(value)
            SaveItems(values.Select(Function(v) New XElement("Item", v)), False)
        End Sub

        ''' <summary>
        ''' Replaces the list and restarts its valid period.
        ''' </summary>
        Public Sub Initialize(Of T)(ByVal values As IEnumerable(Of T))
            SaveItems(values.Select(Function(v) New XElement("Item", CLng(CObj(v)))), True)
        End Sub
    End Class

    ''' <summary>
    ''' A persisted ID to text map.
    ''' </summary>
    Public Class DictionaryList
        Inherits PersistedList

        Public Sub New(ByVal id As Guid)
            MyBase.New(id)
        End Sub

        Public Function GetValues() As Dictionary(Of Integer, String)
            Dim result As New Dictionary(Of Integer, String)
            For Each e In LoadItems()
                result(CInt(e.@Key)) = e.Value
            Next
            Return result
        End Function

        Public Sub Add(ByVal key As Integer, ByVal value As String)
            Dim values = GetValues()
            values(key) = value
            SaveItems(ToItems(values), False)
        End Sub

        ''' <summary>
        ''' Replaces the map and restarts its valid period.
        ''' </summary>
        Public Sub Initialize(ByVal values As IDictionary(Of Integer, String))
            SaveItems(ToItems(values), True)
        End Sub

        Private Shared Function ToItems(ByVal values As IEnumerable(Of KeyValuePair(Of Integer, String))) As IEnumerable(Of XElement)
            Return values.Select(Function(p) New XElement("Item", New XAttribute("Key", p.Key), If(p.Value, String.Empty))).ToList()
        End Function
    End Class

    ''' <summary>
    ''' Common base of the managers that take their services from a provider.
    ''' </summary>
    Public MustInherit Class ServiceManagerBase
        Implements IDisposable

        Protected ReadOnly services As IServiceProvider

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Protected Sub New(ByVal provider As IServiceProvider)
            services = provider
        End Sub

        Protected ReadOnly Property HomeAdmin As Net.CvHomeAdmin
            Get
                Dim admin = services.GetService(Of Net.CvHomeAdmin)()
                If admin Is Nothing Then admin = New Net.CvHomeAdmin() With {.Proxy = HomeUser.Proxy}
                Return admin
            End Get
        End Property

        Protected ReadOnly Property HomeUser As CvHomeUser
            Get
                Dim user = services.GetService(Of CvHomeUser)()
                Return If(user, New CvHomeUser())
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Which files were uploaded to which location. The local record is kept in FileSync.xml;
    ''' with checkRemote the Home service is asked too.
    ''' </summary>
    Public Class FileSyncManager
        Inherits ServiceManagerBase

        Private Shared ReadOnly store As New PersistedStore("FileSync.xml")

        Public Sub New(ByVal provider As IServiceProvider)
            MyBase.New(provider)
        End Sub

        Private Shared Function Key(ByVal checksum As String, ByVal location As DataLocations) As String
            Return String.Format("{0}|{1}", checksum.ToUpperInvariant(), location)
        End Function

        Public Function IsDataSync(ByVal checksum As String, ByVal checkRemote As Boolean, ByVal location As DataLocations) As Boolean
            If String.IsNullOrEmpty(checksum) Then Return False
            If store.GetValue(Key(checksum, location)) Is Nothing Then Return False
            If Not checkRemote Then Return True
            Return HomeAdmin.IsDataAvailableInAzureInThread(HomeUser.UserName, HomeUser.Password, location, checksum)
        End Function

        Public Sub SaveDataSyncInfoToXml(ByVal checksum As String, ByVal location As DataLocations)
            store.SetValue(Key(checksum, location), Date.UtcNow.ToString("o"))
        End Sub

        Public Sub RemoveDataSyncInfo(ByVal checksum As String)
            For Each location As DataLocations In [Enum].GetValues(GetType(DataLocations))
                store.SetValue(Key(checksum, location), Nothing)
            Next
        End Sub

        ''' <summary>
        ''' True once the resource file is known to be uploaded (remotely checked when asked).
        ''' </summary>
        Public Function ResourceSync(ByVal checksum As Guid, ByVal filePath As String, ByVal checkRemote As Boolean) As Boolean
            Return IsDataSync(checksum.ToString("N"), checkRemote, DataLocations.Original)
        End Function
    End Class

    ''' <summary>
    ''' Files that failed conversion or upload, kept in BrokenData.xml.
    ''' </summary>
    Public Class BrokenDataManager
        Inherits ServiceManagerBase

        Private Shared ReadOnly store As New PersistedStore("BrokenData.xml")

        Public Sub New(ByVal provider As IServiceProvider)
            MyBase.New(provider)
        End Sub

        Public Function IsDataBroken(ByVal checksum As String) As Boolean
            Return Not String.IsNullOrEmpty(checksum) AndAlso store.GetValue(checksum.ToUpperInvariant()) IsNot Nothing
        End Function

        Public Sub SetDataStatus(ByVal checksum As String, ByVal broken As Boolean)
            store.SetValue(checksum.ToUpperInvariant(), If(broken, Date.UtcNow.ToString("o"), Nothing))
        End Sub

        Public Sub RemoveAllBrokenData()
            store.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' Tells whether the local cache copies of a record's files are in place.
    ''' </summary>
    Public Class CacheDataManager
        Inherits ServiceManagerBase

        Public Sub New(ByVal provider As IServiceProvider)
            MyBase.New(provider)
        End Sub

        Public Function IsFileCached(ByVal cacheDirPath As String, ByVal checksum As String, ByVal location As DataLocations) As Boolean
            Return File.Exists(Data.FilePathFinder.GetCachedFilePath(cacheDirPath, checksum, location))
        End Function

        Public Function RecordCachingProcessFinished(ByVal homeStatus As Integer, ByVal chapters As IEnumerable(Of ClkPackage.Chapter), ByVal binaryDataPath As String, ByVal location As DataLocations, ByVal localCacheDataPath As String) As Boolean
            Return FilesCached(chapters.Cast(Of ClkPackage.AttachedFile)(), location, localCacheDataPath)
        End Function

        Public Function AudioRecordCachingProcessFinished(ByVal homeStatus As Integer, ByVal audios As IEnumerable(Of ClkPackage.Audio), ByVal binaryDataPath As String, ByVal location As DataLocations, ByVal localCacheDataPath As String) As Boolean
            Return FilesCached(audios.Cast(Of ClkPackage.AttachedFile)(), location, localCacheDataPath)
        End Function

        Private Function FilesCached(ByVal files As IEnumerable(Of ClkPackage.AttachedFile), ByVal location As DataLocations, ByVal cacheDirPath As String) As Boolean
            If files Is Nothing Then Return False
            Dim broken = services.GetService(Of BrokenDataManager)()
            For Each f In files
                If String.IsNullOrEmpty(f.Checksum) Then Continue For
                If broken IsNot Nothing AndAlso broken.IsDataBroken(f.Checksum) Then Continue For
                If Not IsFileCached(cacheDirPath, f.Checksum, location) Then Return False
            Next
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Keeps the Home service's copy of the records in step. What was last sent is kept
    ''' locally as the record's meta value, so unchanged records are not sent again.
    ''' </summary>
    Public Class RecordSyncManager
        Inherits ServiceManagerBase

        Private Shared ReadOnly records As New PersistedStore("RecordSync.xml")
        Private Shared ReadOnly recordFiles As New PersistedStore("RecordFileSync.xml")

        Public Sub New(ByVal provider As IServiceProvider)
            MyBase.New(provider)
        End Sub

        Public Function GetVideoGuid(ByVal recordId As Integer) As Guid
            Dim calc = services.GetService(Of CvHomeCalculator)()
            If calc Is Nothing Then calc = New CvHomeCalculator(HomeUser)
            Return calc.CalculateRecordChecksum(recordId)
        End Function

        Public Function IsRecordSync(ByVal recordId As Integer, ByVal metaValue As String) As Boolean
            Return records.GetValue(recordId.ToString()) = Security.GetHash(metaValue)
        End Function

        ''' <summary>
        ''' Sends the record to the Home service and returns its GUID there; Guid.Empty when the
        ''' service refuses it, which is then not recorded as synced.
        ''' </summary>
        Public Function SyncRecord(ByVal package As ClkPackage, ByVal force As Boolean) As Guid
            Dim videoGuid = GetVideoGuid(package.ID)
            If Not force AndAlso IsRecordSync(package.ID, package.MetaValue) Then Return videoGuid
            If Not HomeAdmin.SyncRecord(HomeUser.UserName, HomeUser.Password, videoGuid.ToString(), package.Title, CategorySyncManager.GetCategoryPath(package.Category), package.MetaValue) Then Return Guid.Empty
            records.SetValue(package.ID.ToString(), Security.GetHash(package.MetaValue))
            Return videoGuid
        End Function

        Public Function IsRecordFileSync(ByVal recordId As Integer, ByVal checksums As IEnumerable(Of String), ByVal location As DataLocations) As Boolean
            Return recordFiles.GetValue(FileKey(recordId, location)) = Security.GetHash(String.Join("|", checksums))
        End Function

        Public Sub SaveRecordFileSyncInfo(ByVal recordId As Integer, ByVal checksums As IEnumerable(Of String), ByVal location As DataLocations)
            recordFiles.SetValue(FileKey(recordId, location), Security.GetHash(String.Join("|", checksums)))
        End Sub

        Public Function SyncUpdatedCategoryWithVideo(ByVal category As CvCategory, ByVal recordIdList As List(Of Integer)) As Boolean
            Dim path = CategorySyncManager.GetCategoryPath(category)
            For Each id In recordIdList
                HomeAdmin.SetVideoCategory(HomeUser.UserName, HomeUser.Password, GetVideoGuid(id).ToString(), path)
            Next
            Return True
        End Function

        Private Shared Function FileKey(ByVal recordId As Integer, ByVal location As DataLocations) As String
            Return String.Format("{0}|{1}", recordId, location)
        End Function
    End Class

    ''' <summary>
    ''' Keeps the Home service's copy of the library categories in step.
    ''' </summary>
    Public Class CategorySyncManager
        Inherits ServiceManagerBase

        Private Shared ReadOnly categories As New PersistedStore("CategorySync.xml")

        Public Sub New(ByVal provider As IServiceProvider)
            MyBase.New(provider)
        End Sub

        ''' <summary>
        ''' The category titles from the root down, joined with "\".
        ''' </summary>
        Public Shared Function GetCategoryPath(ByVal category As CvCategory) As String
            Dim titles As New List(Of String)
            Dim current As ICvCategory = category
            While current IsNot Nothing
                titles.Insert(0, current.Title)
                current = current.Parent
            End While
            Return String.Join("\", titles)
        End Function

        Public Function IsCategorySync(ByVal categoryId As Integer, ByVal metaValue As String) As Boolean
            Return categories.GetValue(categoryId.ToString()) = Security.GetHash(metaValue)
        End Function

        Public Function SyncUpdatedCategories(ByVal updated As List(Of CvCategory)) As Boolean
            If updated Is Nothing OrElse updated.Count = 0 Then Return False
            For Each category In updated
                HomeAdmin.SyncCategory(HomeUser.UserName, HomeUser.Password, category.ID, GetCategoryPath(category))
                categories.SetValue(category.ID.ToString(), Security.GetHash(GetCategoryPath(category)))
            Next
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Moves stored links from the first link format to the second, once.
    ''' </summary>
    Public Class LinkUpdater
        Implements IDisposable

        Private Shared ReadOnly state As New PersistedStore("LinkVersion.xml")
        Private ReadOnly databasePath As String

        Public Sub New(ByVal databasePath As String)
            Me.databasePath = databasePath
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Public Function UpdateLinksFromVersion1ToVersion2() As Boolean
            If state.GetValue("Version") = "2" Then Return False
            state.SetValue("Version", "2")
            Return True
        End Function
    End Class

    Friend Class Security
        Friend Shared Function GetHash(ByVal text As String) As String
            Using md5 = System.Security.Cryptography.MD5.Create()
                Return BitConverter.ToString(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(If(text, String.Empty)))).Replace("-", "")
            End Using
        End Function
    End Class

End Namespace

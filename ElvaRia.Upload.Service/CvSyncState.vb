' Holds the state of a sync run for the whole process. Library paths, the home user and the
' licence are read once through CvNetEx. The class also keeps queues of converted chapters,
' records to link, update or upload, and a map from chapter IDs to cache data locations. One
' shared instance is built when the class is first used, and GetSyncState and LibraryInfo hand it
' out. Callers fill the exposed collections directly and drain them through the GetNext… and
' RemoveFrom… methods. Dispose only calls SyncClearData. Each location decided for a chapter is
' also written to a DictionaryList with a 28-day valid period.
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Conversion
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Upload.Components.Controller.Database
Imports FenviNor


Friend Class CvSyncState
       Implements IDisposable, ILibraryServerInfo

       ''' <summary>
       ''' These implementations are Private, so code outside the class can reach them only through
       ''' an ILibraryServerInfo reference, such as the one LibraryInfo returns.
       ''' </summary>
       Private Property BinaryDataPath As String Implements ILibraryServerInfo.BinaryDataPath
       Private Property DatabasePath As String Implements ILibraryServerInfo.DatabasePath
       Private Property LocalCacheDataPath As String Implements ILibraryServerInfo.LocalCacheDataPath
       Private Property HomeUser As CvHomeUser Implements ILibraryServerInfo.HomeUser
       Private Property Licence As CvLicense Implements ILibraryServerInfo.Licence
       Private ReadOnly Property RecordHomeBitMaskIsActive As Integer = CvDbConstants.HomeStatus.Synchronized Implements ILibraryServerInfo.RecordHomeBitMaskIsActive
       ''' <summary>
       ''' 512 and 1024 are single bits (2^9 and 2^10), so each can be tested with And against a
       ''' status value without overlapping the other.
       ''' </summary>
       Private ReadOnly Property RecordHomeBitMaskIsResourceChecksumAvailable As Integer = 512 Implements ILibraryServerInfo.RecordHomeBitMaskIsResourceChecksumAvailable
       Private ReadOnly Property RecordHomeBitMaskIsCategoryDeleted As Integer = 1024 Implements ILibraryServerInfo.RecordHomeBitMaskIsCategoryDeleted

       ''' <summary>
       ''' Identifier of the persisted list behind RecordCacheLocations. CreateDictionaryList passes
       ''' it to the Guid constructor, so it must stay a valid GUID string or construction throws.
       ''' </summary>
       Const RECORD_CACHE_LOCATION_LIST_ID As String = "{B09D2D16-2E42-48A2-B4FD-DA80D54AD0E6}"

       ''' <summary>
       ''' Exposes the shared instance typed as the interface, which is how callers read the
       ''' privately implemented paths, user and licence.
       ''' </summary>
       Public Shared ReadOnly Property LibraryInfo() As ILibraryServerInfo
           Get
               Return GetSyncState()
           End Get
       End Property

       ''' <summary>
       ''' Owns whatever ClkPackage is assigned to Package. Disposing the wrapper disposes that
       ''' package, and any exception from the package's Dispose is swallowed.
       ''' </summary>
       Private Class CvLibRecord
           Implements IDisposable

           Private hdlClkPkg As ClkPackage
           Public Property Package() As ClkPackage
               Get
                   Return hdlClkPkg
               End Get
               Set(ByVal value As ClkPackage)
                   hdlClkPkg = value
               End Set
           End Property

           Public Sub New()
               hdlClkPkg = Nothing
           End Sub

           Public Sub Dispose() Implements IDisposable.Dispose
               Dispose(True)
               GC.SuppressFinalize(Me)
           End Sub

           Protected Sub Dispose(ByVal disposing As Boolean)
               Try
                   If hdlClkPkg IsNot Nothing Then
                       hdlClkPkg.Dispose()
                   End If
               Catch
               End Try
           End Sub

       End Class

       Public Sub Dispose() Implements IDisposable.Dispose
           Dispose(True)
           GC.SuppressFinalize(Me)
       End Sub

       ''' <summary>
       ''' The disposing flag is not consulted. Disposal only empties the sync queues, and the
       ''' instance stays usable afterwards.
       ''' </summary>
       Protected Sub Dispose(ByVal disposing As Boolean)
           Call SyncClearData()
       End Sub

       ''' <summary>
       ''' Created by the shared field initializer, so the constructor's CvNetEx calls, registry
       ''' read and list load all run on first use of the class. An exception in any of them
       ''' surfaces as a type-initialization failure.
       ''' </summary>
       Private Shared hdlCntState As New CvSyncState

       ''' <summary>
       ''' Fills the interface properties, and the constructor calls it before anything else. The
       ''' CvNetEx instance is disposed by the Using block once the three paths are read.
       ''' </summary>
       Public Sub InitializeLibraryInfo()
           Dim guyInfo As ILibraryServerInfo = Me

           Using hdlCvNetEx As CvNetEx = New CvNetEx
               guyInfo.DatabasePath = hdlCvNetEx.GetLibraryServerDatabasePath()
               guyInfo.BinaryDataPath = hdlCvNetEx.GetLibraryServerDataPath()
               guyInfo.LocalCacheDataPath = hdlCvNetEx.GetLibraryServerLocalCachePath()
           End Using

           guyInfo.HomeUser = New CvHomeUser()
           guyInfo.Licence = New CvLicense()

           ' Sanity check.
           If String.IsNullOrEmpty(guyInfo.LocalCacheDataPath) Then
               ' A null or empty local cache path falls back to the binary data path. For example,
               ' "" with BinaryDataPath "D:\Data" leaves both as "D:\Data".
               guyInfo.LocalCacheDataPath = guyInfo.BinaryDataPath
           End If
       End Sub

       Public Shared Function GetSyncState() As CvSyncState
           Return hdlCntState
       End Function

       Protected Sub New()
           Call InitializeLibraryInfo()
           lstConvertedChapters = New Dictionary(Of String, ClkPackage.AttachedFile)()
           lstRequestUploadFiles = New List(Of String)
           hdlHashSyncWithRemoteNeedLink = New Dictionary(Of String, Integer)()
           hdlHashSyncWithRemoteNeedLinkPriority = New Dictionary(Of String, Integer)()
           hdlHashSyncWithRemoteNeedUpdate = New Dictionary(Of String, Integer)()
           hdlListSyncResourceNeedUpload = New List(Of Integer)()
           hdlListSyncRecordOrder = New List(Of CvRecordChecksumIDPair)()
           hdlListCacheRecordOrder = New List(Of Integer)()
           hdlListMobileSyncQueue = New List(Of Integer)()

           ' Reloads the locations saved by earlier GetDataLocation calls. Each stored value is
           ' the enum name written by ToString, and Enum.Parse turns it back into a DataLocations
           ' member; it throws on a name that is not a member.
           recordCacheLocationList = CreateDictionaryList(RECORD_CACHE_LOCATION_LIST_ID)
           hdlRecordCacheLocations = recordCacheLocationList.GetValues().ToDictionary(Function(p) p.Key, Function(p) CType([Enum].Parse(GetType(DataLocations), p.Value), DataLocations))

           ' Read once here, so a registry change made after construction is not seen by
           ' KeepConvertedFile.
           blKeepConvertedFiles = ShouldKeepConvertedFile()
       End Sub

       Private blKeepConvertedFiles As Boolean
       Private lstConvertedChapters As Dictionary(Of String, ClkPackage.AttachedFile)
       Private lstRequestUploadFiles As List(Of String)
       Private hdlHashSyncWithRemoteNeedUpdate As Dictionary(Of String, Integer)
       Private hdlHashSyncWithRemoteNeedLink As Dictionary(Of String, Integer)
       Private hdlHashSyncWithRemoteNeedLinkPriority As Dictionary(Of String, Integer)
       Private hdlListSyncResourceNeedUpload As List(Of Integer)
       Private hdlListSyncRecordOrder As List(Of CvRecordChecksumIDPair)
       Private hdlListCacheRecordOrder As List(Of Integer)
       Private hdlListMobileSyncQueue As List(Of Integer)
       Private recordCacheLocationList As DictionaryList
       Private hdlRecordCacheLocations As Dictionary(Of Integer, DataLocations)

       ''' <summary>
       ''' Returns the live dictionary rather than a copy. Callers add to it directly, and
       ''' GetNextConvertedChapter removes entries from it.
       ''' </summary>
       Public ReadOnly Property ConvertedFiles() As Dictionary(Of String, ClkPackage.AttachedFile)
           Get
               Return lstConvertedChapters
           End Get
       End Property

       Public ReadOnly Property RequestedUploadFiles() As List(Of String)
           Get
               Return lstRequestUploadFiles
           End Get
       End Property

       Public ReadOnly Property SyncWithRemoteNeedUpdate() As Dictionary(Of String, Integer)
           Get
               Return hdlHashSyncWithRemoteNeedUpdate
           End Get
       End Property

       Public ReadOnly Property SyncWithRemoteNeedLink() As Dictionary(Of String, Integer)
           Get
               Return hdlHashSyncWithRemoteNeedLink
           End Get
       End Property

       Public ReadOnly Property SyncWithRemoteNeedLinkPriority() As Dictionary(Of String, Integer)
           Get
               Return hdlHashSyncWithRemoteNeedLinkPriority
           End Get
       End Property

       Public ReadOnly Property SyncResourceNeedUpload() As List(Of Integer)
           Get
               Return hdlListSyncResourceNeedUpload
           End Get
       End Property

       ''' <summary>
       ''' The head of this list is what GetNextSyncRecord reports. Entries leave it only through
       ''' the two RemoveFromSyncOrderList… methods or SyncClearData.
       ''' </summary>
       Public ReadOnly Property SyncRecordOrder() As List(Of CvRecordChecksumIDPair)
           Get
               Return hdlListSyncRecordOrder
           End Get
       End Property

       ''' <summary>
       ''' Unlike the sync queues, this list is not emptied by SyncClearData or Dispose.
       ''' </summary>
       Public ReadOnly Property CacheRecordOrder() As List(Of Integer)
           Get
               Return hdlListCacheRecordOrder
           End Get
       End Property

       Public ReadOnly Property KeepConvertedFile() As Boolean
           Get
               Return blKeepConvertedFiles
           End Get
       End Property

       ''' <summary>
       ''' Also survives SyncClearData and Dispose.
       ''' </summary>
       Public ReadOnly Property MobileSyncQueue() As List(Of Integer)
           Get
               Return hdlListMobileSyncQueue
           End Get
       End Property

       Public ReadOnly Property RecordCacheLocations() As Dictionary(Of Integer, DataLocations)
           Get
               Return hdlRecordCacheLocations
           End Get
       End Property

       ''' <summary>
       ''' Empties seven collections: converted chapters, requested uploads, the three remote
       ''' checksum dictionaries, the resource upload list and the sync order. CacheRecordOrder,
       ''' MobileSyncQueue and the location map keep their contents.
       ''' </summary>
       Public Sub SyncClearData()
           Try
               lstConvertedChapters.Clear()

               lstRequestUploadFiles.Clear()

               hdlHashSyncWithRemoteNeedLink.Clear()
               hdlHashSyncWithRemoteNeedLinkPriority.Clear()
               hdlHashSyncWithRemoteNeedUpdate.Clear()

               hdlListSyncResourceNeedUpload.Clear()

               hdlListSyncRecordOrder.Clear()
           Catch ex As Threading.ThreadAbortException
               Throw
           Catch ex As Exception
               ServiceLog.RecordMessage(ex, "Error occurred while finalizing the sync state data.", "{ED838DA0-658D-41d6-A590-4FB23182E2E8}")
           End Try
       End Sub

       ''' <summary>
       ''' Trailing separators collapse to exactly one, so "C:\a\\" and "C:\a" both become "C:\a\"
       ''' before DirectoryInfo resolves the full path. A null path becomes a lone separator.
       ''' </summary>
       Private Function GetFullPathName(ByVal lpStrDirPath As String) As String
           Dim hdlDir As IO.DirectoryInfo = Nothing
           If lpStrDirPath Is Nothing Then lpStrDirPath = String.Empty
           lpStrDirPath = lpStrDirPath.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar

           hdlDir = New IO.DirectoryInfo(lpStrDirPath)

           If hdlDir Is Nothing Then
               Return String.Empty
           Else
               Return hdlDir.FullName
           End If
       End Function

       ''' <summary>
       ''' FileInfo resolves a relative path against the process's current directory, so the result
       ''' depends on it.
       ''' </summary>
       Private Function GetFullFilePath(ByVal lpStrFilePath As String) As String
           Dim hdlFile As IO.FileInfo = Nothing
           If lpStrFilePath Is Nothing Then lpStrFilePath = String.Empty

           hdlFile = New IO.FileInfo(lpStrFilePath)

           If hdlFile Is Nothing Then
               Return String.Empty
           Else
               Return hdlFile.FullName
           End If
       End Function

       ''' <summary>
       ''' The list is named after the runtime type's full name, and its entries are valid for 28
       ''' days. An identifier that is not a GUID string makes the Guid constructor throw
       ''' FormatException.
       ''' </summary>
       Private Function CreateDictionaryList(ByVal listId As String) As DictionaryList
           Dim id = New Guid(listId)
           Dim name = Me.GetType().FullName
           Dim cachedDuration = New TimeSpan(28, 0, 0, 0)
           Return New DictionaryList(id) With _
           {
               .Name = name,
               .ValidPeriod = cachedDuration
           }
       End Function

       ''' <summary>
       ''' Reads the KeepConvertedFiles value from the HKLM key, read-only. The value goes through
       ''' ToString, so both a string and a DWORD parse. Only a positive integer gives True: "2" is
       ''' True, while "0", "-1", text, or a missing key or value are False. Other errors are logged
       ''' and also give False.
       ''' </summary>
       Private Function ShouldKeepConvertedFile() As Boolean
           Try
               Using softwareKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Home", False)
                   If (softwareKey IsNot Nothing) Then
                       Dim indicatedVal As Integer = 0
                       Dim val = softwareKey.GetValue("KeepConvertedFiles")
                       If val IsNot Nothing AndAlso Integer.TryParse(val.ToString(), indicatedVal) Then
                           Return (indicatedVal > 0)
                       End If
                   End If
               End Using

               Return False
           Catch ex As Threading.ThreadAbortException
               Throw
           Catch ex As Exception
               ServiceLog.RecordMessage(ex, "Error occurred while checking whether or not should keep the converted files or not.", "{747621E8-676A-4214-8BF5-0866B886C67F}")
               Return False
           End Try
       End Function

       ''' <summary>
       ''' Get the data location where the cache record is located.
       ''' </summary>
       Public Function GetDataLocation(ByVal package As FenviNor.ClkPackage) As ElvaRia.Upload.Components.Controller.Database.DataLocations
           Dim id As Integer = package.ID

           Dim location As DataLocations = DataLocations.LocalCache
           ' Packages that are not chapters always get LocalCache, and nothing is stored for them.
           If package.Package_Type <> ClkPackage.ObjectType.Chapter Then
               Return location
           End If

           ' Checked, added and read under one lock: a Dictionary read while another thread adds
           ' can fail, and Add throws on a duplicate key.
           SyncLock hdlRecordCacheLocations
               If hdlRecordCacheLocations.ContainsKey(id) = False Then
                   ' The resolver is fetched and asked only on the first lookup of an ID. Its
                   ' answer goes both into memory and, as the enum name, into the persisted list
                   ' that the constructor reloads.
                   Dim resolver = BasicServiceProvider.Services.GetService(Of RecordResolutionResolver)()
                   location = resolver.GetHighestQualityLocation(package)
                   hdlRecordCacheLocations.Add(id, location)
                   recordCacheLocationList.Add(id, location.ToString())
               End If

               location = hdlRecordCacheLocations(id)
           End SyncLock
           Return location
       End Function

       ''' <summary>
       ''' Maps the video's exact frame height to a quality location. A 1280x720 file gives Q720,
       ''' but a 1920x1088 file gives Invalid, since only heights 240, 360, 480, 576, 720 and 1080
       ''' match. A null, empty or missing path also gives Invalid. Any exception while reading the
       ''' frame size is logged, and the result stays Invalid.
       ''' </summary>
       Public Function GetVideoFileDataLocation(ByVal videoFilePath As String) As DataLocations
           Dim location = DataLocations.Invalid

           Try
               If Not String.IsNullOrEmpty(videoFilePath) AndAlso IO.File.Exists(videoFilePath) Then
                   Dim size = VideoUtility.GetVideoFrameSize(videoFilePath)

                   Select Case size.Height
                       Case 240
                           location = DataLocations.Q240
                       Case 360
                           location = DataLocations.Q360
                       Case 480
                           location = DataLocations.Q480
                       Case 576
                           location = DataLocations.Q576
                       Case 720
                           location = DataLocations.Q720
                       Case 1080
                           location = DataLocations.Q1080
                       Case Else
                           location = DataLocations.Invalid
                   End Select
               End If
           Catch ex As Exception
               ServiceLog.RecordMessage(ex, String.Format("Fail to determine the video resolution of file - {0}.", videoFilePath), "{2E4B5D82-1043-46DA-B363-B55CD3EBE4AE}")
           End Try

           Return location
       End Function

       ''' <summary>
       ''' Peeks at the head of the sync order without removing it, so repeated calls return the
       ''' same record until a RemoveFromSyncOrderList… call takes it out. On an empty list the
       ''' ByRef arguments are left untouched and False is returned. The checksum text is
       ''' Guid.ToString(), the same form RemoveFromSyncOrderListByChecksum compares against.
       ''' </summary>
       Public Function GetNextSyncRecord(ByRef lpStrNextRecordChecksum As String, ByRef intNextRecordId As Integer) As Boolean
           Dim blIsSuccess As Boolean = False

           If hdlListSyncRecordOrder.Count > 0 Then
               Dim hdlNextRecordChecksumRecordIDPair As CvRecordChecksumIDPair = hdlListSyncRecordOrder.Item(0)

               lpStrNextRecordChecksum = hdlNextRecordChecksumRecordIDPair.Checksum.ToString()
               intNextRecordId = hdlNextRecordChecksumRecordIDPair.ID

               blIsSuccess = True
           End If

           Return blIsSuccess
       End Function

       ''' <summary>
       ''' Takes whichever entry the dictionary enumerates first, and Dictionary does not guarantee
       ''' that order. The entry is removed only after its values are copied out, and the enumerator
       ''' is not advanced again, so the removal does not disturb it. On an empty dictionary every
       ''' ByRef output is reset and False is returned.
       ''' </summary>
       Public Function GetNextConvertedChapter(ByRef chapterChecksum As String, ByRef chapterId As Integer, ByRef filePath As String, ByRef recordId As Integer) As Boolean
           Dim enu As IEnumerator(Of KeyValuePair(Of String, ClkPackage.AttachedFile)) = Nothing
           Dim blIsSuccess As Boolean

           ' Initiate a enumerator.
           enu = lstConvertedChapters.GetEnumerator()

           ' Go to next item in the convert chapter list.
           If enu.MoveNext() Then
               ' Current item is the next item following the previous operation.
               Dim item = enu.Current()

               ' Update related data
               chapterChecksum = item.Key
               chapterId = item.Value.ID
               filePath = item.Value.Path
               recordId = item.Value.RecordID

               ' Release the resource.
               lstConvertedChapters.Remove(item.Key)
               blIsSuccess = True
           Else
               ' The list is empty, so initiate and set all reference variable to 0 or Nothing.
               chapterChecksum = String.Empty
               chapterId = 0
               filePath = Nothing
               recordId = 0
               blIsSuccess = False
           End If

           Return blIsSuccess
       End Function

       ''' <summary>
       ''' Pops the head of the upload list. List.Remove deletes the first occurrence of the ID,
       ''' which is the head itself. A return of 0 means the list was empty, so a queued ID of 0
       ''' cannot be told apart from an empty list.
       ''' </summary>
       Public Function GetNextSyncRecordForResource() As Integer
           Dim id As Integer = 0

           If hdlListSyncResourceNeedUpload.Count > 0 Then
               ' Get the next record.
               id = hdlListSyncResourceNeedUpload.Item(0)

               ' Remove the target record from list by its ID.
               Call hdlListSyncResourceNeedUpload.Remove(id)
           End If

           ' Return the ID of the next record.
           Return id
       End Function

       ''' <summary>
       ''' Works on any of the checksum-to-ID dictionaries, such as SyncWithRemoteNeedLink. It scans
       ''' for the first key whose value is the ID, and removes it only after the loop ends, because
       ''' removing during enumeration would invalidate the enumerator. If two checksums share the
       ''' ID, only the first found is removed. A null dictionary or an ID of 0 or less returns
       ''' Nothing.
       ''' </summary>
       Public Shared Function RemoveRecordFromListByValue(ByVal lpListRecords As Dictionary(Of String, Integer), ByVal intRecordId As Integer) As String
           Dim lpStrRecordChecksum As String = Nothing

           ' Sanity check.
           If lpListRecords Is Nothing OrElse intRecordId <= 0 Then Return Nothing

           For Each remoteChecksum As KeyValuePair(Of String, Integer) In lpListRecords
               If remoteChecksum.Value = intRecordId Then
                   lpStrRecordChecksum = remoteChecksum.Key

                   Exit For
               End If
           Next

           ' Remove the checksum from the list.
           If lpStrRecordChecksum IsNot Nothing Then
               Call lpListRecords.Remove(lpStrRecordChecksum)
           End If

           Return lpStrRecordChecksum
       End Function

       ''' <summary>
       ''' SingleOrDefault throws InvalidOperationException if more than one pair has the checksum.
       ''' A null or empty checksum returns 0 without searching.
       ''' </summary>
       Public Function RemoveFromSyncOrderListByChecksum(ByVal checksum As String) As Integer
           Dim recordID As Integer = 0

           If Not String.IsNullOrEmpty(checksum) Then
               ' Find the pair of data.
               Dim foundPair As CvRecordChecksumIDPair = hdlListSyncRecordOrder.SingleOrDefault(Function(pair) (pair.Checksum.ToString() = checksum))
               ' A pair with an empty checksum or an ID of 0 or less counts as not found. It stays
               ' in the list, and 0 is returned.
               If foundPair.Checksum <> Guid.Empty AndAlso foundPair.ID > 0 Then
                   recordID = foundPair.ID
                   ' Remove the found item from the list.
                   hdlListSyncRecordOrder.Remove(foundPair)
               End If
           End If

           Return recordID
       End Function

       ''' <summary>
       ''' Mirrors the checksum removal. It returns Guid.Empty when the ID is 0 or less, or when no
       ''' valid pair matches, and it throws if several pairs share the ID.
       ''' </summary>
       Public Function RemoveFromSyncOrderListByID(ByVal id As Integer) As Guid
           Dim checksum As Guid = Guid.Empty

           If id > 0 Then
               ' Find the pair of data.
               Dim foundPair As CvRecordChecksumIDPair = hdlListSyncRecordOrder.SingleOrDefault(Function(pair) pair.ID = id)
               If foundPair.Checksum <> Guid.Empty AndAlso foundPair.ID > 0 Then
                   checksum = foundPair.Checksum
                   ' Remove the found item from the list.
                   hdlListSyncRecordOrder.Remove(foundPair)
               End If
           End If

           Return checksum
       End Function
   End Class

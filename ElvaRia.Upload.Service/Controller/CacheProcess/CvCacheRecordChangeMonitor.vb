' Decides whether the cache-generation schedule needs to start by checking the local cache of
' every synced, uploaded record. Records confirmed as fully cached go into one number list and are
' skipped on later passes until that list expires. Records still lacking cache are collected. The
' base schedule start is triggered only when this pending set differs from the stored one or the
' stored set has expired. Along the way, each checked record's HasReadyCache home status is
' corrected to match the cache check. Both lists are created with a 12-hour valid period.
Imports System.Collections.Generic
Imports System.IO
Imports ElvaRia.Data.Local
Imports ElvaRia.Data.Local.Controllers.Definitions
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Accelerate.Services.Definitions
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess
Imports ElvaRia.Upload.Service.Log
Imports FenviNor

Namespace Controller.CacheProcess
	Friend Class CvCacheRecordChangeMonitor
		Inherits CvLibraryDatabaseFileChangeMonitor

		''' <summary>
		''' Fixed GUIDs given to NumberList as the identities of the confirmed-cached list and the
		''' pending (uncached) list.
		''' </summary>
		Private Const CACHED_RECORD_LIST_ID As String = "{1940066F-4D8E-4C52-82AE-8189B19D9B5D}"
		Private Const UNCACHED_RECORD_LIST_ID As String = "{A8888A99-3B54-4B86-A922-320C2B8D86EC}"

		Private lastCachedRecordIdList As NumberList
		Private lastUncachedRecordIdList As NumberList

		''' <summary>
		''' Try to start the schedule process
		''' </summary>
		''' <returns>return true for success</returns>
		''' <remarks></remarks>
		Protected Overrides Function TryToStartSyncSchedule() As Boolean
			' Returns True when nothing was started (cache disabled, no pending records, or an
			' unchanged pending set). Returns False after asking the base class to start, and on
			' error. The base call's own result is ignored.
			Try
				If Not Me.IsLocalCacheEnabled Then
					ServiceLog.RecordMessage(Nothing, "Local cache is disabled.", "{CA94C424-D76A-49FE-859D-AB0C3D8353A3}")
					Return True
				End If
				' Clearing the expired list forces every record to be rechecked at least once per
				' valid period.
				If lastCachedRecordIdList.IsExpired Then
					lastCachedRecordIdList.Reset()
				End If
				Dim uploadVideoList As New Dictionary(Of Integer, CvdbRecord)
				Dim binaryDataPath As String = libInfo.BinaryDataPath
				Dim localCacheDataPath As String = libInfo.LocalCacheDataPath
				Dim syncState As CvSyncState = CvSyncState.GetSyncState
				Dim uploadRecordIdList As List(Of Long)
				Using datasource As DirectLibraryOnlineServiceDataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
					datasource.LoadAllLibraryVideos(ClkPackage.ObjectType.Video, True)
					Dim recordList As Dictionary(Of Integer, CvdbRecord) = datasource.GetSyncUploadedVideoList
					Dim cachedManager As CacheDataManager = Me.GetService(Of CacheDataManager)()
					Dim accelerManager As Accelerate.ICacheDataManager = Me.GetService(Of Accelerate.ICacheDataManager)()
					For Each uploadRecord As CvdbRecord In recordList.Values
						Dim recid As Integer = uploadRecord.ID

						' Records already confirmed cached skip the per-record package load
						' entirely.
						If lastCachedRecordIdList.Contains(recid) Then
							Continue For
						End If

						Using pkg As New ClkPackage
							pkg.ReadLibraryRecord(recid, datasource)
							Dim homeID As Integer = pkg.HomeStatus

							' Packages that are neither videos nor audios are added to neither
							' list, so they never trigger a start.
							If pkg.Package_Type = ClkPackage.ObjectType.videos Then
								Dim videoList As IEnumerable(Of ClkPackage.Chapter) = pkg.Chapters
								Dim downloadMode As DataLocations = syncState.GetDataLocation(pkg)
								If Not cachedManager.RecordCachingProcessFinished(homeID, videoList, binaryDataPath, downloadMode, localCacheDataPath) Then
									uploadVideoList.Add(recid, uploadRecord)
									' Status is corrected in both directions: a record flagged as
									' cached but incomplete loses the flag, and a completed record
									' without the flag gains it.
									If pkg.CacheCreated Then
										Me.RemoveRecordCacheStatus(recid, datasource)
									End If
								Else
									lastCachedRecordIdList.Add(recid)
									If Not pkg.CacheCreated Then
										Me.AddRecordCacheStatus(recid, datasource)
									End If
								End If
							ElseIf pkg.Package_Type = ClkPackage.ObjectType.audios Then
								Dim audioList As IEnumerable(Of ClkPackage.Audio) = pkg.Audios
								' Audio records are always checked against the Cache location,
								' while video records take their location from the sync state per
								' package.
								Dim downloadMode As DataLocations = DataLocations.Cache
								If Not cachedManager.AudioRecordCachingProcessFinished(homeID, audioList, binaryDataPath, downloadMode, localCacheDataPath) Then
									uploadVideoList.Add(recid, uploadRecord)
									If pkg.CacheCreated Then
										Me.RemoveRecordCacheStatus(recid, datasource)
									End If
								Else
									lastCachedRecordIdList.Add(recid)
									If Not pkg.CacheCreated Then
										Me.AddRecordCacheStatus(recid, datasource)
									End If
								End If
							End If
						End Using
					Next
				End Using

				' Integer keys are widened to Long so they can be compared with the stored list's
				' values.
				uploadRecordIdList = (From record In uploadVideoList.Keys Select CLng(record)).ToList

				If uploadVideoList.Count > 0 Then
					Dim uploadListChanged As Boolean = False
					Dim listed As List(Of Long) = Me.lastUncachedRecordIdList.GetValues()
					' Compare last validated record list with the current one
					If CvLibraryDatabaseFileChangeMonitor.IsListChanged(uploadRecordIdList, listed) Then
						' File related information changed
						uploadListChanged = True
					ElseIf Me.lastUncachedRecordIdList.IsExpired() Then
						uploadListChanged = True
					End If

					If uploadListChanged Then
						' record changed
						Me.lastUncachedRecordIdList.Initialize(uploadRecordIdList)
						' The stored set is replaced before starting, so the next pass with the
						' same pending set will not trigger again until it expires.
						MyBase.TryToStartSyncSchedule()
					Else
						Return True
					End If

					Return False
				Else
					' An empty pending set is stored as well, so any later non-empty set counts as
					' a change.
					Me.lastUncachedRecordIdList.Initialize(uploadRecordIdList)
					Return True
				End If
			Catch ex As Threading.ThreadAbortException
				' Don't do anything
				Throw
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, , "{69FAFBDB-65BB-4495-BAB6-4DC01AB63F80}")
				Return False
			End Try
		End Function

		Public Sub New(ByVal parentProvider As IServiceProvider)
			MyBase.New(parentProvider)

			lastCachedRecordIdList = CreateNewRecordIdList(CACHED_RECORD_LIST_ID)
			lastUncachedRecordIdList = CreateNewRecordIdList(UNCACHED_RECORD_LIST_ID)
		End Sub

		''' <summary>
		''' The list name comes from the runtime type, so a subclass would get lists under its own
		''' name.
		''' </summary>
		Private Function CreateNewRecordIdList(ByVal listId As String) As NumberList
			Dim uniqueId As New Guid(listId)
			Dim listName As String = Me.GetType().FullName
			Dim validPeriod As New TimeSpan(12, 0, 0)
			Return New NumberList(uniqueId) With {.Name = listName, .ValidPeriod = validPeriod}
		End Function

		Private Sub AddRecordCacheStatus(ByVal recordId As Integer, ByVal datasource As DirectLibraryOnlineServiceDataSource)
			Try
				' Wrapped so that a failed status update is logged and the scan of the remaining
				' records continues.
				ActionExtension.TryToDo(Sub() datasource.UpdateRecordHomeStatus(recordId, ClkPackage.Status.HasReadyCache, True))
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, "Error occurred while adding record cache status.", "{00420D44-7CC1-487E-92AE-42F7B5CEFD96}")
			End Try
		End Sub

		Private Sub RemoveRecordCacheStatus(ByVal recordId As Integer, ByVal datasource As DirectLibraryOnlineServiceDataSource)
			Try
				ActionExtension.TryToDo(Sub() datasource.UpdateRecordHomeStatus(recordId, ClkPackage.Status.HasReadyCache, False))
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, "Error occurred while removing record cache status.", "{6662CFC1-C56D-49C9-AD2B-FC1F448A58F9}")
			End Try
		End Sub

		''' <summary>
		''' Reads the setting from a fresh CvHomeUser store on every call and writes it into
		''' libInfo.HomeUser, so a change takes effect on the next pass.
		''' </summary>
		Private Function IsLocalCacheEnabled() As Boolean
			Using store As New CvHomeUser
				libInfo.HomeUser.IsLocalCacheEnabled = store.IsLocalCacheEnabled
			End Using
			Return libInfo.HomeUser.IsLocalCacheEnabled
		End Function

	End Class
End Namespace

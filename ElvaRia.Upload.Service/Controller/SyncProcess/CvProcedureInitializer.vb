' Prepares the library before any processing starts. For users whose type includes Producer or
' Consumer, InitializeProcessingProcedure updates the home status of sync records, recomputes
' missing resource checksums, runs the hot-fix pass, and then builds the pending record order, in
' that sequence. Other user types skip all of it. Errors other than thread aborts are logged and
' swallowed, and the status updater is disposed in every case.
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess
Imports ElvaRia.Upload.Service.Controller.FileAccess
Imports ElvaRia.Upload.Service.Log

Namespace Controller.SyncProcess
	Friend Class CvProcedureInitializer

		Public Shared Sub InitializeProcessingProcedure()
			Dim libInfo As ILibraryServerInfo = CvSyncState.LibraryInfo
			Dim dbRecordLoader As CvHomeStatusUpdater = Nothing
			Try
				' Bitwise test: a nonzero result means at least one of the two flags is set, so a
				' Producer-only user passes.
				If (libInfo.HomeUser.CurrentUserType And (AccountType.Producer Or AccountType.Consumer)) > 0 Then
					dbRecordLoader = New CvHomeStatusUpdater(Nothing)
					dbRecordLoader.UpdateSyncRecordsHomeStatus()

					' Any exception in these steps jumps to the Catch, so the later steps are
					' skipped for this call.
					CvProcedureInitializer.CalculateResourceChecksum()
					CvProcedureInitializer.ProcessHotFix()

					CvProcedureInitializer.InitializeProcessingRecordList()
				End If
			Catch ex As Threading.ThreadAbortException
				Throw
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, , "{5223F974-45C3-4023-A046-382EDDC20E65}")
			Finally
				If dbRecordLoader IsNot Nothing Then
					dbRecordLoader.Dispose()
				End If
			End Try
		End Sub

		Private Shared Sub TryToResetDvrErrorFlag(ByVal updater As CvHomeStatusUpdater)
			Using conversionConfig As New CvConversionConfiguration
				' Runs only after a configuration change. The DVR error flags are reset and the
				' configuration saved, so the reset happens once per change. Broken data and
				' error-state files are then cleared.
				If conversionConfig.IsConversionConfigurationChanged Then
					ServiceLog.RecordMessage(, "Conversion configuration is changed. Resetting records with DVR error flag.", "{9E695717-7932-4794-B9FC-497D150D550E}")
					updater.ResetRecordsWithDvrErrorFlag()
					conversionConfig.SaveCurrentConversionConfiguration()

					Using brokenDataManager As New Components.Controller.Database.BrokenDataManager(Nothing)
						brokenDataManager.RemoveAllBrokenData()
					End Using

					CvFileController.CleanErrorStateFiles()
				End If
			End Using
		End Sub

		Private Shared Sub VerifyLocalCacheServerInfo()
			Using updater As New CvCacheController(Nothing)
				updater.VerifyLocalCacheServerInfo()
			End Using
		End Sub

		Private Shared Sub CalculateResourceChecksum()
			' Both objects are disposed in Finally. Exceptions are not caught here and reach
			' InitializeProcessingProcedure, which logs them.
			Dim libraryDatastore As Data.Local.DirectLibraryOnlineServiceDataSource = Nothing
			Dim fileProcessor As CvFileController = Nothing
			Try
				libraryDatastore = CvLibraryData.GetLibraryOnlineServiceDataSource(Nothing)
				libraryDatastore.LoadResources()
				fileProcessor = New CvFileController()
				Dim resourceInError As List(Of FenviNor.ElvaRiaVideo.CV_ResourcesRow) = fileProcessor.GetResourcesWithoutChecksum(libraryDatastore)
				' A Nothing or empty result means every resource already has a checksum, so no
				' recalculation runs.
				If resourceInError IsNot Nothing AndAlso resourceInError.Count > 0 Then
					ServiceLog.RecordMessage(, "Recalculating the missing checksum for resource files...", "{5935AA5B-C156-4AEE-8713-30695930EC8E}")
					fileProcessor.CalculateChecksumForResources(libraryDatastore, resourceInError)
				End If
			Finally
				If fileProcessor IsNot Nothing Then
					fileProcessor.Dispose()
				End If
				If libraryDatastore IsNot Nothing Then
					libraryDatastore.Dispose()
				End If
			End Try
		End Sub

		Private Shared Sub ProcessHotFix()
			ServiceLog.RecordMessage(, "Analysing library content...", "{07388963-FDB6-4D2A-B6BB-5CA3D4683E55}")
			Using hotfixProcessor As New CvHotFix(Nothing)
				hotfixProcessor.ProcessHotFix()
			End Using
		End Sub

		Private Shared Sub InitializeProcessingRecordList()
			Dim blnLoadRecordSuccessful As Boolean = False
			Dim libInfo As ILibraryServerInfo = CvSyncState.LibraryInfo
			Dim syncState As CvSyncState = CvSyncState.GetSyncState()

			Dim updater As CvSyncStateInitializer = Nothing
			Try
				updater = New CvSyncStateInitializer(Nothing)
				ServiceLog.RecordMessage(, "Searching videos to upload...", "{A7135D6E-8A9B-487D-A297-69ECC2155993}")

				' Initialize ProcessOrder for AccountType.Producer
				Dim videoCount As Integer = 0
				' Producer is tested first, so a user holding both flags gets only the producer
				' order. The Consumer branch runs only when the Producer bit is absent.
				If (libInfo.HomeUser.CurrentUserType And AccountType.Producer) > 0 Then
					' Re-load sync record if the sync order is null, otherwise, there is no need to relaod record list
					If syncState.SyncRecordOrder.Count = 0 Then
						blnLoadRecordSuccessful = updater.PopulateRecordProcessingOrder(AccountType.Producer)
					Else
						blnLoadRecordSuccessful = True
					End If
					videoCount = syncState.SyncRecordOrder.Count
				ElseIf (libInfo.HomeUser.CurrentUserType And AccountType.Consumer) > 0 Then
					' We are always re-load cache record list
					blnLoadRecordSuccessful = updater.PopulateRecordProcessingOrder(AccountType.Consumer)
					videoCount = syncState.CacheRecordOrder.Count
				End If

				' If neither bit is set, the success flag stays False and a failure is logged.
				' From InitializeProcessingProcedure this cannot happen because of its guard.
				If Not blnLoadRecordSuccessful Then
					ServiceLog.RecordMessage(, String.Format("Cannot populate video list. User Type: {0}", libInfo.HomeUser.CurrentUserType), "{D5D8CC2E-8735-43ae-AF0E-74D7798423E0}")
				Else
					ServiceLog.RecordMessage(, String.Format("Populating pending video list successfully. Pending Video Count: {0}; User Type: {1}", videoCount, libInfo.HomeUser.CurrentUserType), "{9AAD9A3E-AE93-44b1-9CEE-5101DEBAE773}")
				End If

				' Initizlize resource ProcessOrder for AccountType.Producer
				If (libInfo.HomeUser.CurrentUserType And AccountType.Producer) > 0 Then
					ServiceLog.RecordMessage(, "Searching resource files to upload...", "{02B7CF52-42A8-4A4E-8900-73F4DEDFBEE3}")
					' This result overwrites the earlier success flag, which is used only for the
					' messages below.
					blnLoadRecordSuccessful = updater.PopulateSyncRecordResourceUploadList()
					If Not blnLoadRecordSuccessful Then
						ServiceLog.RecordMessage(, "Cannot populate record list for resource upload.", "{6466EF03-3B93-45b0-B05A-4CE3973BEB17}")
					Else
						ServiceLog.RecordMessage(, "Populate record list for resource upload successfully.", "{A296DB51-5732-4513-9CB7-7F323383634F}")
					End If
				End If
			Catch ex As Threading.ThreadAbortException
				Throw
			Catch ex As Exception
				ServiceLog.RecordMessage(ex, , "{2C681CEE-68E6-4914-83DA-A7D110B053E6}")
			Finally
				If updater IsNot Nothing Then
					updater.Dispose()
				End If
			End Try
		End Sub

	End Class
End Namespace

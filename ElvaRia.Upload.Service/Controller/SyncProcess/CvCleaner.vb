' Static cleanup helpers. Both methods clear temporary data and then clean the log folders through
' CvFileController, in the same order.
Imports ElvaRia.Upload.Service.Controller.FileAccess

Namespace Controller.SyncProcess
	Friend Class CvCleaner
		Const MAX_LOG_FILE_LIFE_TIME As Integer = 14 ' Days
		Const MAX_LOG_FILE_SIZE As Long = 1024L * 1024 * 9 ' 9 M

		Public Shared Sub CleanGlobalFiles()
			CvFileController.ClearTempData()
			CvFileController.CleanLogFolders()
		End Sub

		Public Shared Sub CleanGlobalFilesInCaching()
			CvFileController.ClearTempData()
			CvFileController.CleanLogFolders()
		End Sub
	End Class

End Namespace

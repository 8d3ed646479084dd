''' <summary>
''' Binds logging to CvLogger and names the shared category "BackupUtility" on first use of this
''' class.
''' </summary>
Public Class CvLog
    Inherits FenviNor.Log.LoggerManager(Of CvLogger)

    Shared Sub New()
        FenviNor.Log.LoggerManager(Of CvLogger).CategoryName = "BackupUtility"

    End Sub
End Class

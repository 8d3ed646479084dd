' Sets the shared CategoryName of LoggerManager(Of NetworkLogger) to "Network" on first use,
' separate from the other closed generic types.
Imports FenviNor.Log

Namespace Log
    Public Class NetworkLog
        Inherits LoggerManager(Of ElvaRia.Upload.Service.Log.NetworkLogger)

        Private Const LOG_CATE_NAME As String = "Network"

        Shared Sub New()
            CategoryName = LOG_CATE_NAME
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

    End Class
End Namespace

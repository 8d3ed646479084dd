' A LoggerBase that differs only by writing files with the "NetworkLog" prefix.
Namespace Log
    Public Class NetworkLogger
        Inherits LoggerBase
        Private Const LOG_FILE_PREFIX As String = "NetworkLog"

        Public Sub New()
            FilePrefix = LOG_FILE_PREFIX
        End Sub

    End Class
End Namespace

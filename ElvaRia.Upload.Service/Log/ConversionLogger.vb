' A LoggerBase that differs only by writing files with the "ConversionLog" prefix.
Namespace Log
    Public Class ConversionLogger
        Inherits LoggerBase
        Private Const LOG_FILE_PREFIX As String = "ConversionLog"

        Public Sub New()
            FilePrefix = LOG_FILE_PREFIX
        End Sub
    End Class
End Namespace

' Sets the shared CategoryName of LoggerManager(Of ConversionLogger) to "Conversion" on first use;
' each closed generic type keeps its own value.
Imports FenviNor.Log

Namespace Log
    Public Class ConversionLog
        Inherits LoggerManager(Of ConversionLogger)

        Private Const LOG_CATE_NAME = "Conversion"

        Shared Sub New()
            LoggerManager(Of ConversionLogger).CategoryName = LOG_CATE_NAME
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

    End Class
End Namespace

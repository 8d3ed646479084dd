' Routes usage-report logging through the LoggerManager base with CvLogger as its logger type, and
' sets the category once in the shared constructor.
Imports FenviNor.Log

Public Class CvLog
    Inherits LoggerManager(Of CvLogger)

    ''' <summary>
    ''' Each level value is a distinct power of two.
    ''' </summary>
    Public Enum MessageDetailLevel As Integer
        BasicMessage = 1
        DetailMessage = 2
        ErrorMessage = 4
        ErrorTrace = 8
    End Enum

    Shared Sub New()
        CategoryName = CvConstants.CV_USAGE_REPORT_NAMESPACE
    End Sub

    Public Overloads Shared Sub RecordMessage(ByVal lpEx As Exception, ByVal lpStrMsg As String, ByVal lpStrTraceCode As String, ByVal intMsgLevel As MessageDetailLevel)
        RecordMessage(lpEx, lpStrMsg, lpStrTraceCode)
    End Sub

End Class

' Obsolete logger manager; any reference to it is a compile error.
Imports FenviNor.Log

<Obsolete("Please use CvLog instead.", True)>
Public Class UtilLog
    Inherits LoggerManager(Of CvLogger)

    ''' <summary>
    ''' Changes the category for every LoggerManager(Of CvLogger) user.
    ''' </summary>
    Shared Sub New()
        LoggerManager(Of CvLogger).CategoryName = "Utility"
    End Sub
End Class

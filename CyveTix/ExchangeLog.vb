''' <summary>
''' The exchange client program's log, "Logs\ElvaRia Exchange\ExchangeLog_*.log" beside the program;
''' Program.Main points the client component's log at it too.
''' </summary>
Public Class ExchangeLog
    Inherits FenviNor.Log.LoggerManager(Of ExchangeLoggerManager)

    Shared Sub New()
        CategoryName = "Exchange"
    End Sub
End Class

Public Class ExchangeLoggerManager
    Inherits FenviNor.Log.LoggerBase

    Public Sub New()
        DirectoryPath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs\ElvaRia Exchange\")
        FilePrefix = "ExchangeLog"
    End Sub
End Class

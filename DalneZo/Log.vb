Imports FenviNor.Log

''' <summary>
''' The podcast manager's log (PodcastManagerLogger's file, category "Podcast Manager"). The
''' library can point it at its own logger through LoggerManager(Of PodcastManagerLogger).Logger.
''' </summary>
Public Class Log
    Inherits LoggerManager(Of PodcastManagerLogger)

    Shared Sub New()
        CategoryName = "Podcast Manager"
    End Sub

    ''' <summary>
    ''' Adds a line to the log.
    ''' </summary>
    Public Shared Sub al(ByVal msg As String)
        RecordMessage(Nothing, msg)
    End Sub

    Public Shared Sub addToLogFile(ByVal msg As String)
        RecordMessage(Nothing, msg)
    End Sub

    Public Shared Sub Write(ByVal msg As String)
        RecordMessage(Nothing, msg)
    End Sub

End Class

Public Class PodcastManagerLogger
    Inherits LoggerBase

    Public Sub New()
        MyBase.New()
        ' Files go to a per-tool subfolder of Logs under the application directory.
        DirectoryPath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs\ElvaRia Podcast Manager\")
        FilePrefix = "PodcastManagerLog"
    End Sub

End Class

Imports FenviNor.Log
Imports System.IO

Public Class AccessManagerLogger
    Inherits LoggerBase

    Public Sub New()
        MyBase.new()
        ' Files go to a per-tool subfolder of Logs under the application directory, each named
        ' with the CalnoRexlog prefix.
        DirectoryPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _
                                     String.Format("{0}{1}\", "Logs\", "ClickView Access Manager"))
        FilePrefix = "CalnoRexLog"
    End Sub

End Class

' Sets where this logger writes: a "Logs" subfolder of the application base directory, with its
' own file prefix.
Imports FenviNor.Log

Public Class CvLogger
    Inherits LoggerBase


    Public Sub New()
        DirectoryPath = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "Logs\ElvaRia Utility\")
        FilePrefix = "ElvaRiaUtility"
    End Sub

End Class

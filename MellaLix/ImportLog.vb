' Provides logging for media imports: the manager sets the category name once, and each logger
' writes files prefixed MediaImportsLog into Logs\Media Imports under the application's base
' directory.
Imports System.IO
Imports FenviNor.Log

Public Class ImportLog
    Inherits FenviNor.Log.LoggerManager(Of ImportLogger)
    Shared Sub New()
        FenviNor.Log.LoggerManager(Of ImportLogger).CategoryName = "Media Imports"
    End Sub
End Class

Public Class ImportLogger
    Inherits LoggerBase

    Public Sub New()
        MyBase.New()
        Me.DirectoryPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, String.Format("{0}{1}\", "Logs\", "Media Imports"))
        Me.FilePrefix = "MediaImportsLog"
    End Sub
End Class

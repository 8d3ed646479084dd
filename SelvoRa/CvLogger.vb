''' <summary>
''' Logger that writes files prefixed "SelvoRa" under Logs\ElvaRia Backup Utility in the application
''' base directory.
''' </summary>
Public Class CvLogger
    Inherits FenviNor.Log.LoggerBase

    Sub New()
        DirectoryPath = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "Logs\ElvaRia Backup Utility\")
        FilePrefix = "SelvoRa"
    End Sub
End Class

Imports FenviNor.Log

''' <summary>
''' CvLogger defines the location of log file and the file name prefix
''' </summary>
''' <remarks></remarks>
Public Class CvLogger
    Inherits LoggerBase

    '/// <summary>
    '/// log file directory
    '/// </summary>
    '/// <remarks></remarks>
    Public Sub New()
        ' Logs go into a folder under the application's base directory. The trailing backslash
        ' marks the path as a directory.
        Me.DirectoryPath = IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, _
                                           "Logs\ElvaRia Library Usage Report\")
        ' Log file names begin with this prefix.
        Me.FilePrefix = "LibraryUsageReport"

    End Sub
End Class

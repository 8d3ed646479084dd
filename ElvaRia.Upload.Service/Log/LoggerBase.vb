Imports System.IO
Imports FenviNor.Log

Namespace Log
    ''' <summary>
    ''' Points the inherited logger's output directory at a folder under the application's base
    ''' directory, so every logger built from this class writes to the same place.
    ''' </summary>
    Public Class LoggerBase
        Inherits FenviNor.Log.LoggerBase

        ''' <summary>
        ''' All loggers in this service write under &lt;base directory&gt;\Logs\ElvaRia
        ''' Online\Service\.
        ''' </summary>
        Public Sub New()
            ' Path.Combine adds a separator only when BaseDirectory lacks one, and the separator
            ' at the end of HOME_SERVICE_LOG_DIR is kept, so the path ends with one.
            DirectoryPath = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory,
                                                   String.Format("{0}{1}",
                                                                 "Logs\",
                                                                 ServiceConstants.HOME_SERVICE_LOG_DIR))
        End Sub
    End Class
End Namespace

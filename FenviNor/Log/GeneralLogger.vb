Namespace Log

    ''' <summary>
    ''' The library's general log, under "Logs\ElvaRia Library\".
    ''' </summary>
    Public Class GeneralLogger
        Inherits LoggerBase

        Public Sub New()
            DirectoryPath = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "Logs\ElvaRia Library\")
            FilePrefix = "LibraryLog"
        End Sub

    End Class

End Namespace

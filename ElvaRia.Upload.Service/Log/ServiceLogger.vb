Namespace Log
    ''' <summary>
    ''' This is a helper component, to keep the log of this project
    ''' </summary>
    ''' <remarks>This class is designed to be fault-tolerance default</remarks>
    Friend Class ServiceLogger
        Inherits LoggerBase
        Private Const LOG_FILE_PREFIX As String = "MainLog"

        ''' <summary>
        ''' Sets the file name prefix the inherited logger uses for main log files.
        ''' </summary>
        Public Sub New()
            FilePrefix = LOG_FILE_PREFIX
        End Sub

    End Class
End Namespace

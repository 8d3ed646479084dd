Namespace Log
    ''' <summary>
    ''' Contract used by CvLogger through LoggerManager. MaximumLogFileSize is measured in
    ''' megabytes. Each RecordMessage call in this library passes its own braced trace code, so a
    ''' log line can be traced to one call site. CvLogger sets DirectoryPath and FilePrefix in its
    ''' constructor, and LogFilePath is built from those two values.
    ''' </summary>
    Public Interface ILogger
        ''' <summary>
        ''' Defines the maximum log file size (in MB).
        ''' </summary>
        ''' <value>The default maximum log file size equals to 100 MB.</value>
        ''' <returns>Returns the current maximum log file size setting.</returns>
        Property MaximumLogFileSize() As Double

        ''' <summary>
        ''' Defines the log file path.
        ''' </summary>
        ''' <value>A string value representing the log file path. By default, the log directory equals to the application path + "Log".</value>
        ''' <returns>Returns the current log file path setting.</returns>
        Property DirectoryPath() As String

        ''' <summary>
        ''' Defines the log file prefix.
        ''' </summary>
        ''' <value>A string value representing the log file prefix.</value>
        ''' <returns>Returns the current log file prefix setting.</returns>
        Property FilePrefix() As String


        ''' <summary>
        ''' Determine whether the logger is added to the trace listener.
        ''' </summary>
        ''' <value><c>True</c> to add the logger to the trace listener.</value>
        ''' <returns>Returns the current logger's trace listener setting.</returns>
        Property AddToTraceListener() As Boolean

        ''' <summary>
        ''' The full path to the log file.
        ''' </summary>
        ''' <value>The log  file path is combined from the directory path and the file prefix. In addition, the file is named as the <c>'YYYY_MM_DD.log'</c> as suffix. For instance: <c>"C:\Logs\Admin_20090900.log"</c>.</value>
        ''' <returns>Returns the full path to the current log file.</returns>
        ReadOnly Property LogFilePath() As String

        ''' <summary>
        ''' Close the logger to release the file handler.
        ''' </summary>
        Sub CloseLog()

        ''' <summary>
        ''' Reset the log by setting current log file path to empty.
        ''' </summary>
        Sub ResetLog()

        ''' <summary>
        ''' Log a message into the current file.
        ''' </summary>
        ''' <param name="lpStrCateName">The log category.</param>
        ''' <param name="lpEx">The exception object.</param>
        ''' <param name="lpStrMsg">The log message.</param>
        ''' <param name="lpStrTraceCode">The trace code.</param>
        Sub RecordLogMessage( _
          ByVal lpStrCateName As String, _
          ByVal lpEx As Exception, _
          ByVal lpStrMsg As String, _
          ByVal lpStrTraceCode As String)
    End Interface
End Namespace

''' <summary>
''' Disposable task host whose one operation, StartMonitoring, begins its work.
''' </summary>
Interface IScheduledTaskHost
    Inherits IDisposable

    Sub StartMonitoring()

End Interface

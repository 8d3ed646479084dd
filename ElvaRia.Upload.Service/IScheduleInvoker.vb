''' <summary>
''' Disposable invoker given a schedule configuration and process host before StartMonitoring.
''' </summary>
Interface IScheduleInvoker
    Inherits IDisposable

    Property ScheduleConfig() As CvScheduleConfigure

    Property ProcessHost() As CvProcessControllerHost

    Sub StartMonitoring()

End Interface

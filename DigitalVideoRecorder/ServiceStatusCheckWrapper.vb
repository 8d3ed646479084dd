' Pairs a ServiceController with a status field that starts as Stopped.
Imports System.ServiceProcess

Public Class ServiceStatusCheckWrapper

    Public m_serviceController As ServiceController = Nothing
    Public m_serviceStatus As ServiceControllerStatus = ServiceControllerStatus.Stopped

End Class

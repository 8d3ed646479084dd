Imports System.ServiceProcess
''' <summary>
''' These members only query and start services; nothing here stops one.
''' </summary>
Public Class CvServiceStopper

#Region "Public Methods"
    ''' <summary>
    ''' Return the status of the service;
    ''' </summary>
    ''' <param name="strServiceName">Name of the service to check the status on.</param>
    ''' <returns>True if the service is running else, False if the status is OTHER or Error Handling.</returns>
    Public Shared Function IsServiceRunning(ByVal strServiceName As String) As Boolean

        Dim blnReturn As Boolean = False

        ' An unknown service name or denied access is caught here, so the result is then
        ' False.
        Try
            Using oService As ServiceController = New ServiceController(strServiceName)

            Dim oServStatus As ServiceControllerStatus
            oServStatus = oService.Status
            Select Case oServStatus
                Case ServiceControllerStatus.Running
                    blnReturn = True
            End Select
            End Using

        Catch ex As Exception

        End Try
        Return blnReturn

    End Function

    ''' <summary>
    ''' Starts the service if it is not already running. 
    ''' </summary>
    ''' <remarks>When the service is running, calling IsServiceRunning(..) despite the result, it would not restart the service (which is good)</remarks>
    Public Shared Sub StartService(ByVal strServiceName As String)
        Try
            Using oService As ServiceController = New ServiceController(strServiceName)

            Dim oServStatus As ServiceControllerStatus
            oServStatus = oService.Status
            ' Only Stopped and StopPending lead to Start. Running, StartPending and Paused are
            ' left unchanged. Start does not wait for the Running state, and any failure is
            ' ignored.
            Select Case oServStatus
                Case ServiceControllerStatus.Stopped
                    oService.Start()
                Case ServiceControllerStatus.StopPending
                    oService.WaitForStatus(ServiceControllerStatus.Stopped, New TimeSpan(0, 0, 30))
                    oService.Start()
            End Select
            End Using

        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class

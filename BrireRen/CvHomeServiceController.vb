' Starts the upload service only when it is installed, its status can be browsed, it is stopped, a
' schedule is configured and it can be controlled. The first check that fails is printed to the
' console. Each check is a private helper that StartServiceIfAvailable runs in order with early
' returns, so that order decides which message appears. Separately, SaveSettingsToXml copies the
' user name and password held by the home user object into a credential and hands it to the
' configuration manager. Both helper objects are created with the instance and released by
' Dispose.
Imports ElvaRia.Upload.Components.Controller.Configuration
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Data.Schedule
Imports System.Configuration
Imports System.Configuration.Install
Imports System.Security
Imports System.Security.Permissions
Imports System.ServiceProcess
Imports System.Threading


''' <summary>
''' Starts the ElvaRia Online Upload Service when it is installed, stopped and scheduled. It also
''' saves the home credentials.
''' </summary>
Friend Class CvHomeServiceController
    Implements IDisposable

    Private disposedValue As Boolean = False        ' To detect redundant calls

    Private usr As New CvHomeUser
    Private netUtil As New FenviNor.CvNetEx

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Cleanup runs only once. Errors while disposing are printed and swallowed, and the
        ' instance is marked disposed either way.
        If Not Me.disposedValue Then
            Try
                If usr IsNot Nothing Then usr.Dispose()
                If netUtil IsNot Nothing Then netUtil.Dispose()
            Catch ex As Exception
                Console.WriteLine(ex.ToString())
            End Try
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Sub StartServiceIfAvailable()
        Try
            ' check to see if it is installed
            If Not ServiceInstalled() Then
                Console.WriteLine("Home service is not installed.")
                Return
            End If

            ' Browse permission is checked before ServiceRunning reads the status; Control
            ' permission is checked only just before the start attempt.
            If Not HasPermissionToService(ServiceControllerPermissionAccess.Browse) Then
                Console.WriteLine("Don't have permission to browse Home service status.")
                Return
            End If

            ' check if it is running
            If ServiceRunning() Then
                Console.WriteLine("Home service is running.")
                Return
            End If

            ' check if the schedule is configured (load the database object and the schedule info)
            If Not ScheduleConfigured() Then
                Console.WriteLine("Home service schedule is not configured.")
                Return
            End If

            If Not HasPermissionToService(ServiceControllerPermissionAccess.Control) Then
                Console.WriteLine("Don't have permission to control Home service.")
                Return
            End If

            If Not StartService() Then
                Console.WriteLine("Home service cannot be started.")
            Else
                Console.WriteLine("Home service started.")
            End If

        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    Public Sub SaveSettingsToXml()
        SaveHomeSettingsToXml()
    End Sub
#Region "Web service call"


#Region "Helper methods"
    ''' <summary>
    ''' Builds a set holding only the requested permission for the local machine (".") and reports
    ''' whether the application domain's granted set contains it.
    ''' </summary>
    Private Function HasPermissionToService(ByVal requiredPermission As ServiceControllerPermissionAccess) As Boolean
        Dim writer As New ServiceControllerPermission(requiredPermission, ".", "ElvaRia Online Upload Service")
        Dim appPerms As New PermissionSet(PermissionState.None)
        appPerms.AddPermission(writer)

        ' Check that we have the required service controller permission.
        Return appPerms.IsSubsetOf(AppDomain.CurrentDomain.PermissionSet)
    End Function

    Private Function ServiceInstalled() As Boolean
        Return netUtil.IsServiceInstalled("ElvaRia Online Upload Service")
    End Function

    ''' <summary>
    ''' Any status other than Stopped, including pending states, counts as running. When no
    ''' controller is found, the function ends without a Return and gives False.
    ''' </summary>
    Private Function ServiceRunning() As Boolean
        Using service As ServiceController = netUtil.GetServiceController("ElvaRia Online Upload Service")
            If service IsNot Nothing Then
                Return service.Status <> ServiceControllerStatus.Stopped
            End If
        End Using
    End Function

    ''' <summary>
    ''' A missing path, a missing file or a Nothing settings object all count as not configured;
    ''' otherwise any frequency other than Never counts as configured.
    ''' </summary>
    Private Function ScheduleConfigured() As Boolean
        Using manager As New ScheduleManager
            Dim scheduleFilePath As String = ScheduleManager.GetScheduleFilePath
            If Not String.IsNullOrEmpty(scheduleFilePath) AndAlso IO.File.Exists(scheduleFilePath) Then
                Dim scheduleSetting As ScheduleSettings = manager.GetScheduleSettings(scheduleFilePath)
                If scheduleSetting IsNot Nothing Then
                    Return scheduleSetting.Frequency <> ScheduleFrequency.Never
                End If
            End If
        End Using

        Return False
    End Function

    ''' <summary>
    ''' Returns True even when no controller is found, and it does not wait for the Running state,
    ''' so "started" means only that a start was requested.
    ''' </summary>
    Private Function StartService() As Boolean
        Using service As ServiceController = netUtil.GetServiceController("ElvaRia Online Upload Service")
            If service IsNot Nothing Then
                service.Start()
            End If
        End Using

        Return True
    End Function

    ''' <summary>
    ''' Exceptions are printed, not rethrown, so a caller of SaveSettingsToXml cannot tell whether
    ''' the credential was saved.
    ''' </summary>
    Private Sub SaveHomeSettingsToXml()
        Try
            Using manager As New HomeConfigureManager
                Dim cre As New ElvaRia.Upload.Components.Controller.Configuration.HomeCredential

                cre.UserName = usr.UserName
                cre.Password = usr.Password

                manager.SaveCredential(cre)
            End Using
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub
#End Region

#End Region

End Class

Imports System.ServiceProcess

''' <summary>
''' The newer local cache (a Windows service with a web dashboard) that replaces the library's own local
''' cache screens: LocalCacheManagerMenuItem_Click opens its dashboard instead when it is installed.
''' </summary>
Friend NotInheritable Class NewLocalCache

    ''' <summary>The service name the newer local cache installs under.</summary>
    Friend Const ServiceName As String = "ElvaRia Local Cache"

    Private Sub New()
    End Sub

    ''' <summary>True when the local cache service is installed on this machine; False when it is not or the service list cannot be read.</summary>
    Friend Shared Function HasExisted() As Boolean
        Try
            For Each service As ServiceController In ServiceController.GetServices()
                Using service
                    If String.Equals(service.ServiceName, ServiceName, StringComparison.OrdinalIgnoreCase) Then Return True
                End Using
            Next
        Catch ex As Exception
            ' No service manager (or no right to read it): the old local cache screens are used.
        End Try
        Return False
    End Function

End Class

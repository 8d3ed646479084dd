' Creates or opens a named mutex with an access rule granting the world SID full control, so
' processes under other accounts can open the same name. The mutex starts unowned, so callers must
' wait on it themselves before relying on it.
Imports System.Threading
Imports System.Security.Principal
Imports System.Security.AccessControl

Friend Class MutexCreator

    Public Sub New()

    End Sub
    Public Shared Function CreateMutex(ByVal mutexId As String) As Mutex
        Dim allowEveryoneRule As New MutexAccessRule(New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing), MutexRights.FullControl, AccessControlType.Allow)
        Dim securitySettings As New MutexSecurity()
        securitySettings.AddAccessRule(allowEveryoneRule)
        Dim createdNew As Boolean
        Dim m As New Mutex(False, mutexId, createdNew, securitySettings)
        Try
            ' The ACL is applied only when this call created the mutex. If applying it throws, the
            ' handle is closed before the rethrow so it is not leaked.
            If createdNew Then
                m.SetAccessControl(securitySettings)
            End If
        Catch
            m.Close()
            Throw
        End Try

        Return m
    End Function

End Class

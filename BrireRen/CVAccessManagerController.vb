' Holds the current access manager for LDAP-backed profiles and replaces it on a timer.
' RefreshLdapStatus has to run first, because it is the only path that sets the LDAP-enabled flag,
' and while that flag is False a timer refresh does nothing. StartRefresh starts a timer that
' calls RefreshManagerContent every 12 hours. Each refresh builds a fresh manager and swaps it in
' only if LDAP answers. Dispose stops the timer.
Option Explicit On
Option Strict On
Imports ElvaRia.Library.Components
Imports System.Threading
Imports System.Timers
Imports ElvaRia.Components.ProfileManager
Imports ElvaRia.Data.Local
Imports FenviNor

Public Class CvAccessManagerController
    Implements IDisposable

#Region " Private Members "

    Const DEFAULT_REFRESH_INTERVAL As Integer = 43200000 '12 * 60 * 60 * 1000

    ''' <summary>
    ''' A 0/1 gate changed through Interlocked, so a timer callback that fires while a refresh is
    ''' still running returns at once.
    ''' </summary>
    Private refreshingStarted As Integer = 0
    Private refreshTimer As System.Threading.Timer = Nothing
    Private isLdapEnabled As Boolean = False
    Private isLdapServerOnline As Boolean = False
    ''' <summary>
    ''' Starts without a data connection and is replaced by each successful refresh.
    ''' </summary>
    Private accMgr As CalnoRex.AccessManager = New CalnoRex.AccessManager(Nothing)

#End Region


    Public ReadOnly Property Manager() As CalnoRex.AccessManager
        Get
            Return accMgr
        End Get
    End Property

    Public ReadOnly Property LDAPEnabled() As Boolean
        Get
            Return isLdapEnabled
        End Get
    End Property

    Public ReadOnly Property LDAPServerOnline() As Boolean
        Get
            Return isLdapServerOnline
        End Get
    End Property

    Public Sub New()
    End Sub

#Region "Dispose Members"

    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                StopRefresh()
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    Public Sub StartRefresh(ByVal startImmediately As Boolean)
        Dim refreshInterval As Integer = GetRefreshingInterval()

        If startImmediately Then
            ' A due time of 0 runs the first refresh right away on a thread-pool thread. Otherwise
            ' the first run waits a full interval.
            refreshTimer = New System.Threading.Timer(AddressOf RefreshManagerContent, New Object, 0, refreshInterval)
        Else
            refreshTimer = New System.Threading.Timer(AddressOf RefreshManagerContent, New Object, refreshInterval, refreshInterval)
        End If
    End Sub

    ''' <summary>
    ''' Sets isLdapServerOnline from the result of the connection check.
    ''' </summary>
    Public Sub RefreshLdapStatus()
        CheckLdapLookupFlag()
        ' When LDAP is not enabled, the online flag keeps its previous value.
        If (LDAPEnabled) Then
            ServerLog.Log("Checking if LDAP Server is operational")
            accMgr.InitialiseProfiles()

            If (accMgr.IsConnected()) Then
                isLdapServerOnline = True
                ServerLog.Log("LDAP Server is online")
            Else
                isLdapServerOnline = False
                ServerLog.Log("LDAP Server is offline")
            End If
        End If
    End Sub

    Public Sub RefreshManagerContent(ByVal state As Object)
        Dim shouldIncreRefreshingCount As Boolean = False

        Try
            ' Only the caller that moves the gate from 0 to 1 goes on. shouldIncreRefreshingCount
            ' records this, so Finally resets the gate only for that caller and not for one that
            ' returned early.
            If Interlocked.CompareExchange(refreshingStarted, 1, 0) = 0 Then
                shouldIncreRefreshingCount = True
            Else
                Exit Sub
            End If

            If (LDAPEnabled) Then
                Dim labelDBfilePath As String = LibraryInfo.DatabaseFilePath

                Using connMgr As New FenviNor.Database With {.IsReadOnly = True, .DataSource = LibraryInfo.DatabaseFilePath}
                    Dim newMgr As New CalnoRex.AccessManager(connMgr.DataConnection)
                    newMgr.InitialiseProfiles()

                    If (newMgr.IsConnected()) Then ' if ldap is connected
                        newMgr.RefreshDataset()
                        ' The new manager replaces the old one only after RefreshDataset returns,
                        ' so a failed or disconnected attempt leaves the current manager in use
                        ' through Manager.
                        accMgr = newMgr
                        isLdapServerOnline = True
                    End If
                End Using
            End If
        Catch threadAbort As System.Threading.ThreadAbortException
            ' Rethrown so the general handler below does not swallow a thread abort.
            Throw threadAbort
        Catch ex As Exception
            ServerLog.Log(String.Format("Error occurred while refreshing Access Manager content. {0}", ex.ToString))
        Finally
            If shouldIncreRefreshingCount Then
                Interlocked.Exchange(refreshingStarted, 0)
            End If
        End Try
    End Sub

    Protected Sub StopRefresh()
        If refreshTimer IsNot Nothing Then
            refreshTimer.Dispose()
            refreshTimer = Nothing
        End If
    End Sub

    Private Function GetRefreshingInterval() As Integer
        Return DEFAULT_REFRESH_INTERVAL
    End Function


    Private Sub CheckLdapLookupFlag()
        Try
            Dim ldapRegistryValue As Integer = CInt(RegistryUtil.GetRegistryValue("LDAPEnabled", "0"))
            Dim cvLDAPCheck As New LDAPLicenseKeyCheck

            ' And does not short-circuit, so the license check runs even when the registry value
            ' is not 1, and both conditions must hold. A non-numeric registry value makes CInt
            ' throw, which lands in the Catch and disables LDAP.
            If cvLDAPCheck.validateElvaRiaLDAPLicense() And ldapRegistryValue = 1 Then
                isLdapEnabled = True
                ServerLog.Log("ElvaRia Library Server LDAP Plugin Enabled")
            End If
        Catch ex As Exception
            isLdapEnabled = False
            ServerLog.Log("ElvaRia Publisher Service LDAP Lookup Disabled")
            ServerLog.Log(ex.ToString)
        End Try
    End Sub

End Class

' Builds WinForms context-menu items for one library record and decides whether a resync menu
' should be offered. It owns a ServiceContainer chained to a parent provider, and it looks up
' sync, server-settings and content-deletion services through it with GetService. Server
' reachability is cached in a shared temporary list keyed by a constant. The first check runs
' synchronously. A later check that finds the cached result false queues a background refresh. The
' resync check can also start deletion of binary content that is ready to delete.
Option Explicit On

Imports System.ComponentModel.Design
Imports ElvaRia.Library.Components
Imports ElvaRia.Library.Components.Client
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Data
Imports ElvaRia.Upload.Components.Logging
Imports FenviNor
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Components.ProfileManager
Imports ElvaRia.Data.Local
Imports MellaLix.MellaLix.HomeSystem
Imports ElvaRia.Library.DownloadService.Ui.Logic


Namespace MellaLix.HomeSystem
Friend Class UiController

    Inherits Global.MellaLix.MellaLix.HomeSystem.MainController
    Implements IServiceProvider

    ''' <summary>
    ''' Set once Dispose has run, so the container is disposed at most once.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Created in the constructor with the parent provider, so types not registered here are looked
    ''' up in the parent.
    ''' </summary>
    Private services As ServiceContainer

    ''' <summary>
    ''' Any exception from disposing the container is swallowed, and the flag is still set.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            Try
                Me.services.Dispose()
            Catch ex As Exception
            End Try
            Me.disposed = True
        End If
    End Sub

    ''' <summary>
    ''' Every GetService(Of T) lookup in this class goes through this method.
    ''' </summary>
    Public Function GetService(ByVal serviceType As Type) As Object Implements System.IServiceProvider.GetService
        If Me.services Is Nothing Then Return Nothing
        Return Me.services.GetService(serviceType)
    End Function

#Region "Public"

    Private Const ONLINE_HD_MENU_TEXT As String = "Create ElvaRia Online HD version"

    ''' <summary>
    ''' A record counts as synchronized to mobile if it is synced to any one of these locations.
    ''' </summary>
    Private Shared mobileLocationList As DataLocations() = New ElvaRia.Upload.Components.Controller.Database.DataLocations() { _
        DataLocations.Mobile, _
        DataLocations.Local, _
        DataLocations.Padding01, _
        DataLocations.Online}

    Private Shared tabletLocationList As DataLocations() = New ElvaRia.Upload.Components.Controller.Database.DataLocations() { _
        DataLocations.Tablet}

    Public Sub New(record As FenviNor.ICvdbRecord, parentProvider As IServiceProvider)
        MyBase.New(record)
        Me.services = New ServiceContainer(parentProvider)
    End Sub

    ''' <summary>
    ''' Returns Nothing when RecordId is not positive. The URL is stored in Tag so the click handler
    ''' can read it from the sender. Other failures are logged, and the item built so far, possibly
    ''' Nothing, is returned.
    ''' </summary>
    Public Function CreateMenuItem(ByVal homeUrl As String, ByVal lpHdlDelegate As System.EventHandler) As System.Windows.Forms.MenuItem
        Dim onlineMenuItem As System.Windows.Forms.MenuItem = Nothing
        Try
            If Me.RecordId <= 0 Then Return Nothing

            onlineMenuItem = New System.Windows.Forms.MenuItem
            onlineMenuItem.Text = "Open in ElvaRia Online"
            onlineMenuItem.Tag = homeUrl
            AddHandler onlineMenuItem.Click, lpHdlDelegate
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Fail to create the context menu for opening a video in the ElvaRia Online.", "{CB2E65C2-8920-4FDE-B370-C22AA639693B}")
        End Try

        Return onlineMenuItem
    End Function

    ''' <summary>
    ''' The cache type is used as a bit flag within the home status. For example, if the enum value
    ''' were 4 and intHomeStatus were 6, then 4 And 6 = 4, which is greater than 0, so the text
    ''' starts with "Show". Otherwise it starts with "Generate". Failures return Nothing without
    ''' logging.
    ''' </summary>
    Public Function CreateMenuItem(ByVal intCacheType As CacheType, ByVal intHomeStatus As Integer, ByVal lpHdlDelegate As System.EventHandler) As System.Windows.Forms.MenuItem
        Dim strText As String = Nothing
        Dim strAction As String = Nothing
        Try
            If Me.RecordId <= 0 Then Return Nothing

            If ((CInt(intCacheType) And intHomeStatus) > 0) Then
                strAction = "Show"
            Else
                strAction = "Generate"
            End If
            strText = String.Format("{0} ElvaRia {1} URL", strAction, intCacheType.ToString())
            ' Online with its bit already set gets dedicated resync wording instead of the
            ' formatted text.
            If (intCacheType = CacheType.Online) AndAlso ((CInt(intCacheType) And intHomeStatus) > 0) Then
                strText = "Show ElvaRia Online URL for resync"
            End If
            Dim cacheUrlMenuItem As New System.Windows.Forms.MenuItem
            cacheUrlMenuItem.Text = strText
            AddHandler cacheUrlMenuItem.Click, lpHdlDelegate
            Return cacheUrlMenuItem
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Offers the Online HD item only when the record exists, has chapters, is not licensed by
    ''' ElvaRia, and is not already synced where requested. It returns Nothing if the link type asks
    ''' for neither the mobile nor the tablet check.
    ''' </summary>
    Public Function CreateMenuItem(ByVal menuLinkType As LinkType, ByVal recordId As Integer, ByVal delegateMethod As System.EventHandler, ByVal datasource As DirectLibraryDataSource) As System.Windows.Forms.MenuItem
        Dim onlineHDMenu As System.Windows.Forms.MenuItem = Nothing
        Dim recordSync As RecordSyncManager = Me.GetService(Of RecordSyncManager)()

        ' True only if at least one of the ShowIfSyncMobile or ShowIfSyncTablet bits is set in
        ' menuLinkType.
        If (CInt(menuLinkType) And (CInt(LinkType.ShowIfSyncMobile) Or CInt(LinkType.ShowIfSyncTablet))) <= 0 Then
            Return onlineHDMenu
        End If

        ' The package is disposed when the Using block ends, including on the early returns,
        ' before the menu item is built.
        Using recordObject As New ClkPackage()


            recordObject.ReadLibraryRecord(recordId, datasource)
            ' The record does not exist OR does not have chapters
            If (recordObject.ID <= 0 OrElse recordObject.Chapters Is Nothing OrElse recordObject.Chapters.Count <= 0) Then
                Return Nothing
            End If
            ' It is ElvaRia's video
            If recordObject.LicensedByElvaRia Then
                Return Nothing
            End If

            ' To check if we need to show "Create Online HD version" for the videos

            Dim chapterChecksumList() As String = (From chapter As ClkPackage.Chapter In recordObject.Chapters Order By chapter.Number Select chapter.Checksum).ToArray()

            ' The checksums are ordered by chapter number, so the same chapter set always produces
            ' the same array for the sync queries. The loop stops at the first mobile location
            ' that reports the files synced.
            Dim isSynchronizedToMobile As Boolean = False
            For Each locationType As DataLocations In mobileLocationList
                If recordSync.IsRecordFileSync(recordId, chapterChecksumList, locationType) Then
                    isSynchronizedToMobile = True
                    Exit For
                End If
            Next

            ' Tri-state: Nothing means no eligible tablet location was found, False means an
            ' eligible location is not synced, True means synced or not checked.
            Dim isSynchronizedToTablet As Nullable(Of Boolean) = Nothing

            ' When the tablet bit is absent, tablet is treated as synced, so mobile sync alone
            ' hides the menu.
            If (CInt(menuLinkType) And CInt(LinkType.ShowIfSyncTablet)) = 0 Then
                ' We do not need to check tablet stuff
                isSynchronizedToTablet = True
            Else
                ' Tablet locations are only queried when mobile sync is already true, because
                ' otherwise the menu is shown anyway.
                If (isSynchronizedToMobile) Then
                    For Each locationType As DataLocations In tabletLocationList
                        ' Ineligible locations leave the state unchanged, so with no eligible
                        ' location it stays Nothing.
                        If Not recordSync.IsRecordFileEligibleForSync(recordId, chapterChecksumList, locationType) Then
                            Continue For
                        End If

                        If recordSync.IsRecordFileSync(recordId, chapterChecksumList, locationType) Then
                            isSynchronizedToTablet = True
                            Exit For
                        End If
                        ' An eligible location that is not synced sets False, and a later synced
                        ' location can still overwrite it with True.
                        isSynchronizedToTablet = False
                    Next
                End If

            End If

            ' Mobile synced with a Nothing or True tablet state hides the item. Only mobile synced
            ' with tablet False, or mobile not synced at all, reaches the menu creation.
            If isSynchronizedToMobile Then
                If isSynchronizedToTablet Is Nothing Then
                    Return Nothing
                ElseIf isSynchronizedToTablet Then
                    Return Nothing
                End If
            End If
        End Using

        onlineHDMenu = New System.Windows.Forms.MenuItem() With {.Text = ONLINE_HD_MENU_TEXT}

        ' A Nothing delegate still yields a menu item, just without a click handler.
        If delegateMethod IsNot Nothing Then
            AddHandler onlineHDMenu.Click, delegateMethod
        End If

        Return onlineHDMenu
    End Function

    ''' <summary>
    ''' Checks if a record is still is available for syncing but only when we can resync 
    ''' if an error occur during sync.  
    ''' </summary>
    ''' <param name="record">The record.</param>
    ''' <returns>Returns <c>True</c> if the sync menu item should be shown, <c>False</c> otherwise.</returns>
    Public Function ShouldShowResyncMenu(ByVal record As FenviNor.CvdbRecord) As Boolean
        ' The checks run from cheapest to most costly. The binary check goes last because it may
        ' start a deletion, so that only happens when the registry allows resync and the service
        ' is reachable.
        If Not AllowResyncVideo() Then
            Return False
        End If
        ' Check if the work is a Elvaria-owned work
        If record Is Nothing OrElse record.LicensedByElvaRia Then
            Return False
        End If

        If Not Me.IsServiceAvailable() Then
            Return False
        End If

        ' Check if the record has binary available
        If Not Me.DoesBinaryContentExists(record) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' accessToken is passed to ThreadSafeAccessor to guard updates, and available holds the last
    ''' connectivity result.
    ''' </summary>
    Private Class StatusState
        Public accessToken As Integer = 0
        Public available As Boolean
    End Class

    Private Const SERVICE_AVAILABLE_KEY As String = "serverServiceAvailable"
    Private Shared statusList As TemporaryList(Of StatusState)
    ''' <summary>
    ''' Each process gets its own list id. The ten-minute sliding expiry drops the cached status
    ''' after a period without use, which forces a fresh synchronous check on the next call.
    ''' </summary>
    Shared Sub New()
        Dim listId As String = GuidExtension.ToUpper(Guid.NewGuid())
        ' The status will expired after 10 minutes.
        Dim expiryTime As New TimeSpan(0, 10, 0)
        statusList = New TemporaryList(Of StatusState)(listId)
        statusList.SlidingExpiryTime = expiryTime
    End Sub

    ''' <summary>
    ''' Reads AllowResync under HKLM as a string and parses it to an integer. Only a positive value
    ''' enables resync. A missing key or value, or text that does not parse, gives False, and
    ''' registry errors are logged and also give False.
    ''' </summary>
    Private Function AllowResyncVideo() As Boolean
        Try
            Using regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Home", False)
                If Not regKey Is Nothing Then
                    Dim allowKeyValue As Integer = 0
                    Dim allowValue As Object = regKey.GetValue("AllowResync")
                    If Not allowValue Is Nothing AndAlso Integer.TryParse(CStr(allowValue), allowKeyValue) Then
                        Return (allowKeyValue > 0)
                    End If
                End If
            End Using
            Return False
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{3F78C73B-3313-4AF8-9F84-CB3C84B6B276}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A cached true returns at once. A freshly created entry is checked synchronously. An existing
    ''' false entry triggers a background refresh and returns False, so recovery only shows on a
    ''' later call.
    ''' </summary>
    Private Function IsServiceAvailable() As Boolean
        Dim stateCreated As Boolean = False
        Dim key As String = SERVICE_AVAILABLE_KEY
        Dim status = statusList.GetItem(key)
        If status Is Nothing Then
            status = New StatusState()
            statusList.SetItem(key, status)
            stateCreated = True
        End If
        If status.available Then
            Return True
        End If
        If stateCreated Then
            Me.UpdateConnectableStatus(status)
            Return status.available
        Else
            ' The StatusState instance is shared, so the worker updates the same cached entry that
            ' later calls read.
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Me.UpdateConnectableStatus, status)
            Return False
        End If
    End Function

    ''' <summary>
    ''' The probe runs whether or not access was acquired, and access is returned only if it was
    ''' acquired. Any failure in the endpoint lookup or connection test leaves available False.
    ''' </summary>
    Private Sub UpdateConnectableStatus(ByVal status As StatusState)
        Dim accessAcquired As Boolean = ThreadSafeAccessor.AcquireAccess(status.accessToken, 0)
        Try
            Dim manager As IServerSettingManager = Me.GetService(Of IServerSettingManager)()
            Dim available As Boolean = False
            Try
                ' We use this to verify that the network is available.
                Dim endpoint As System.Net.IPEndPoint = manager.GetServerEndPoint()
                available = manager.IsConnectable(endpoint)
            Catch
            End Try
            status.available = available
        Finally
            If accessAcquired Then
                ThreadSafeAccessor.ReturnAccess(status.accessToken)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A binary already deleted counts as missing. A binary ready to delete triggers its deletion
    ''' and also counts as missing. If the readiness check throws, the content is assumed to exist.
    ''' </summary>
    Private Function DoesBinaryContentExists(ByVal record As CvdbRecord) As Boolean
        Dim recordId = record.ID
        Dim deleter = Me.GetService(Of ILibraryContentDeleter)()
        If deleter.IsBinaryDeleted(recordId) Then
            Return False
        End If
        Try
            If deleter.IsBinaryReadyToDelete(recordId) Then
                DeleteLibraryContentAsync(recordId)
                Return False
            End If
        Catch
        End Try

        Return True
    End Function
#End Region

#Region "Private"


    ''' <summary>
    ''' Wraps the single id in a deletion state and hands it to the deleter's BeginDeletion. The
    ''' caller ignores the return value.
    ''' </summary>
    Private Function DeleteLibraryContentAsync(ByVal recordId As Integer) As Object
        Dim state As New LibraryContentDeletionState With {.RecordIds = {recordId}}
        Dim deleter = Me.GetService(Of ILibraryContentDeleter)()
        deleter.BeginDeletion(state)
    End Function


#End Region

End Class
End Namespace

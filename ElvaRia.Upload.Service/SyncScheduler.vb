' Starts and stops the service's background work. StartSchedule checks the environment, applies
' legacy setting updates, initializes shared services and licence validation, and runs a checksum
' data repair. It then creates and starts each enabled host in a fixed order and finally creates
' an OnlineBackupManager. Dispose tears the hosts down in the same order and then clears temporary
' file data. The enable flags are fixed by their field initializers, except the subtitle flag,
' which the constructor reads from FileSyncController.
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.IPC.ServiceIPC
Imports System.IO
Imports ElvaRia.Upload.Components.Controller

Friend Class SyncScheduler
   Implements IDisposable

   Public Sub Dispose() Implements System.IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
   End Sub

#Region " IDisposable Support "
   Private _disposed As Boolean = False
   ''' <summary>
   ''' This turns True once Dispose has run, even if some hosts failed to dispose.
   ''' </summary>
   Public ReadOnly Property Disposed() As Boolean
      Get
         Return _disposed
      End Get
   End Property

   Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      ' Dispose can be called more than once: after the first call, _disposed is True and later
      ' calls do nothing.
      If Not _disposed Then
         ' Each host is disposed in its own Try block, so one failure is logged and the remaining
         ' hosts are still disposed. A field is set to Nothing only after its Dispose returns, so
         ' a host that throws keeps its reference.
         Try
            If _hdlSyncProcessHost IsNot Nothing Then
               _hdlSyncProcessHost.Dispose()
               _hdlSyncProcessHost = Nothing
            End If
         Catch ex As Exception
            Log.ServiceLog.RecordMessage(ex, "Failed to dispose video sync process.", "{BF52D701-834A-4881-9E33-6D593D60A4E7}")
         End Try
         Try
            If _hdlCacheProcessHost IsNot Nothing Then
               _hdlCacheProcessHost.Dispose()
               _hdlCacheProcessHost = Nothing
            End If
         Catch ex As Exception
            Log.ServiceLog.RecordMessage(ex, "Failed to dispose cache process.", "{F61C3417-C205-46F6-8A50-186A79C7812C}")
         End Try
         Try
            If _hdlLicensedRecordMgtHost IsNot Nothing Then
               _hdlLicensedRecordMgtHost.Dispose()
               _hdlLicensedRecordMgtHost = Nothing
            End If
         Catch ex As Exception
            Log.ServiceLog.RecordMessage(ex, "Failed to dispose license record management process.", "{67BA4823-6AF9-425D-9010-069AB42EBEDB}")
         End Try
         Try
            If _hdlSyncRecordUpdateHost IsNot Nothing Then
               _hdlSyncRecordUpdateHost.Dispose()
               _hdlSyncRecordUpdateHost = Nothing
            End If
         Catch ex As Exception
            Log.ServiceLog.RecordMessage(ex, "Failed to dispose synced video verification process.", "{0A3360F6-0279-4A3B-91F1-A43308B26B10}")
         End Try
         Try
            If _hdlSyncLibraryStructureHost IsNot Nothing Then
               _hdlSyncLibraryStructureHost.Dispose()
               _hdlSyncLibraryStructureHost = Nothing
            End If
         Catch ex As Exception
            Log.ServiceLog.RecordMessage(ex, "Failed to dispose library structure sync process.", "{FDFC01A3-C426-4A7F-A912-B0D62D21D197}")
         End Try
         Try
            If _hdlSubtitleUpdateHost IsNot Nothing Then
               _hdlSubtitleUpdateHost.Dispose()
               _hdlSubtitleUpdateHost = Nothing
            End If
         Catch ex As Exception
            Log.ServiceLog.RecordMessage(ex, "Failed to dispose subtitle sync process.", "{E620ADCE-F8F0-41EA-A094-7402E997B9EE}")
         End Try
         Try
            If _hdlSyncRecordMobileHost IsNot Nothing Then
               _hdlSyncRecordMobileHost.Dispose()
               _hdlSyncRecordMobileHost = Nothing
            End If
         Catch ex As Exception
            Log.ServiceLog.RecordMessage(ex, "Failed to dispose HD video sync process.", "{9B8968CE-1818-41E4-B55C-B0C5C87C8AD1}")
         End Try

         Try
            If _hdlSyncRecordFileHost IsNot Nothing Then
               _hdlSyncRecordFileHost.Dispose()
               _hdlSyncRecordFileHost = Nothing
            End If
         Catch ex As Exception
            Log.ServiceLog.RecordMessage(ex, "Failed to dispose record file sync process.", "{0B4C0579-D062-4DCC-9BC6-3F2309D0302E}")
         End Try

         Try
            If _hdlSyncAcceleratorHost IsNot Nothing Then
               _hdlSyncAcceleratorHost.Dispose()
               _hdlSyncAcceleratorHost = Nothing
            End If
         Catch ex As Exception
            Log.ServiceLog.RecordMessage(ex, "Failed to dispose sync accelerator process.", "{A46A2239-B5B3-4FAA-8A61-030F795B96F1}")
         End Try

         Try
            ' Temporary file data is cleared only after every host's Dispose has been attempted,
            ' and any error here is ignored without logging.
            Controller.FileAccess.CvFileController.ClearTempData()
         Catch ex As Exception
         End Try

         ' This is set even when some hosts failed, so a second Dispose will not retry them.
         _disposed = True
      End If
   End Sub
#End Region

#Region " Class Members "

   ''' <summary>
   ''' This manager is created as the last step of StartSchedule, so it exists only if every earlier
   ''' step succeeded.
   ''' </summary>
   Private _onlineBackupManager As OnlineBackupManager = Nothing

   Private _hdlSyncProcessHost As ElvaRia.Upload.Service.Controller.SyncProcess.CvSyncProcessHost
   ''' <summary>
   ''' These read-only switches are fixed at construction; each one decides whether StartSchedule
   ''' runs the matching check or creates the matching host.
   ''' </summary>
   Private ReadOnly _enableFolderPermissionValidation As Boolean = True
   Private ReadOnly _enableSyncProcess As Boolean = True

   Private _hdlCacheProcessHost As ElvaRia.Upload.Service.Controller.CacheProcess.CvCacheProcessHost
   Private ReadOnly _enableCacheProcess As Boolean = True

   Private _hdlLicensedRecordMgtHost As ElvaRia.Upload.Service.Controller.LicensedRecordManagement.CvLicensedRecordManagementHost
   Private ReadOnly _enableLicensedRecordMgtProcess As Boolean = True

   Private _hdlSyncRecordUpdateHost As ElvaRia.Upload.Service.Controller.SyncRecordUpdate.CvSyncRecordUpdateHost
   Private ReadOnly _enableSyncRecordUpdateProcess As Boolean = True

   Private _hdlSyncLibraryStructureHost As ElvaRia.Upload.Service.Controller.LibraryStructureUpdate.CvLibraryStructureUpdateHost
   Private ReadOnly _enableSyncLibraryStructureProcess As Boolean = True

   Private _hdlSubtitleUpdateHost As ElvaRia.Upload.Service.Controller.SubtitleData.CvSubtitleUpdateHost
   ''' <summary>
   ''' There is no initializer; the constructor sets this flag from the subtitle sync setting.
   ''' </summary>
   Private ReadOnly _enableSubtitleUploadHost As Boolean

   Private _hdlSyncRecordMobileHost As ElvaRia.Upload.Service.Controller.RecordHdPlusManagement.CvSyncRecordMobileHost
   Private ReadOnly _enableSyncRecordMobileProcess As Boolean = True

   Private _hdlSyncRecordFileHost As ElvaRia.Upload.Service.Controller.SyncProcess.CvSyncRecordFileHost
   Private ReadOnly _enableSyncRecordFileProcess As Boolean = True

   Private _hdlSyncAcceleratorHost As ElvaRia.Upload.Service.Controller.SyncAccelerator.CvSyncAcceleratorHost
   ''' <summary>
   ''' This is off, so StartSchedule skips the accelerator host and this field stays Nothing unless
   ''' the flag is changed.
   ''' </summary>
   Private ReadOnly _enableSyncAcceleratorHost As Boolean = False

#End Region

   Public Sub New()
      Try
         _enableSubtitleUploadHost = ElvaRia.Upload.Components.Controller.Files.FileSyncController.SubtitleSyncEnabled
      Catch
         ' If reading the setting throws, the subtitle host is enabled anyway rather than letting
         ' construction fail.
         _enableSubtitleUploadHost = True
      End Try
   End Sub

   ''' <summary>
   ''' Load scheduler settings and start sync process.
   ''' </summary>
   ''' <remarks></remarks>
   Public Sub StartSchedule()
      Dim syncState As CvSyncState = CvSyncState.GetSyncState
      ' All startup steps share one Try block. The first exception stops every later step, so
      ' hosts after the failing one are not created. Hosts already started stay assigned to their
      ' fields, and Dispose still tears them down.
      Try
         '------------------------------------------------------------------------------------
         'Check if xml Workflows folder was opened by other program for being read by library
         'Application cannot run properly when finding the IO issues.
         '------------------------------------------------------------------------------------
         Controller.CvEnvironmentAnalyst.AnalyzeUserEnvironment()

         'Check basic user environment such as folder permission, they may be a reason why sync process do not play.
         If _enableFolderPermissionValidation Then
            EnvironmentAnalyst.AnalyzeFolderPermissions()
         End If

         '------------------------------------------------------------------------------------
         ' Update legacy system settings if necessary.
         '------------------------------------------------------------------------------------
         UpdateLegacySettings()

         '------------------------------------------------------------------------------------
         ' Initialize global services
         ' And validate licence with server.
         ' If any serious problem is discovered by product licence manager, a license issue
         ' can be determine, then all sync task should be in stop state.
         ' -----------------------------------------------------------------------------------
         BasicServiceProvider.InitializeService(Nothing)

         ' Licence validation starts after the global services are initialized and before any host
         ' is created.
         Controller.FileAccess.ProductLicenceManager.StartValidateLicences()

         '------------------------------------------------------------------------------------
         'Fix for a temporary data model problem.
         '------------------------------------------------------------------------------------
         Using cvhot As Controller.DatabaseAccess.CvHotFix = New ElvaRia.Upload.Service.Controller.DatabaseAccess.CvHotFix(Nothing)
            ' The log entries wrap the repair, so a "Performing" entry with no matching "Finished"
            ' entry means the repair threw.
            Log.ServiceLog.RecordMessage(Nothing, "Performing data hot fix...", "{96F5C905-6DDE-4CA7-A479-864A23845B1B}")
            ' If the repair throws, Using still disposes cvhot and the outer Catch skips every
            ' host below.
            cvhot.ProcessChecksumHotFix()
            Log.ServiceLog.RecordMessage(Nothing, "Finished data hot fix.", "{17CAFF59-F6E0-4A87-8159-E291CC7F9F83}")
         End Using

         '------------------------------------------------------------------------------------
         ' Start core sync processes
         '------------------------------------------------------------------------------------

         '------------------------------------------------------------------------------------
         'Start video sync process with server.
         '------------------------------------------------------------------------------------
         If _enableSyncProcess Then
            ' Each host is assigned to its field before StartMonitoring is called, so a host whose
            ' start throws is still disposed later by Dispose.
            _hdlSyncProcessHost = New ElvaRia.Upload.Service.Controller.SyncProcess.CvSyncProcessHost()
            _hdlSyncProcessHost.StartMonitoring()
         End If

         '------------------------------------------------------------------------------------
         'Start video cache process to sync videos with local cache directory.
         '------------------------------------------------------------------------------------
         If _enableCacheProcess Then
            _hdlCacheProcessHost = New ElvaRia.Upload.Service.Controller.CacheProcess.CvCacheProcessHost()
            _hdlCacheProcessHost.StartMonitoring()
         End If

         '------------------------------------------------------------------------------------
         'Start synced video licence manage process.
         '------------------------------------------------------------------------------------
         If _enableLicensedRecordMgtProcess Then
            _hdlLicensedRecordMgtHost = New ElvaRia.Upload.Service.Controller.LicensedRecordManagement.CvLicensedRecordManagementHost()
            _hdlLicensedRecordMgtHost.StartMonitoring()
         End If

         '------------------------------------------------------------------------------------
         'Start remote record update detection process. 
         '------------------------------------------------------------------------------------
         If _enableSyncRecordUpdateProcess Then
            _hdlSyncRecordUpdateHost = New ElvaRia.Upload.Service.Controller.SyncRecordUpdate.CvSyncRecordUpdateHost()
            _hdlSyncRecordUpdateHost.StartMonitoring()
         End If

         '------------------------------------------------------------------------------------
         'Start library structure sync process.
         '------------------------------------------------------------------------------------
         If _enableSyncLibraryStructureProcess Then
            _hdlSyncLibraryStructureHost = New ElvaRia.Upload.Service.Controller.LibraryStructureUpdate.CvLibraryStructureUpdateHost()
            _hdlSyncLibraryStructureHost.StartMonitoring()
         End If

         '------------------------------------------------------------------------------------
         'Start subtitle update host.
         '------------------------------------------------------------------------------------
         If _enableSubtitleUploadHost Then
            _hdlSubtitleUpdateHost = New ElvaRia.Upload.Service.Controller.SubtitleData.CvSubtitleUpdateHost()
            _hdlSubtitleUpdateHost.StartMonitoring()
         End If

         '------------------------------------------------------------------------------------
         'Start HD video sync process with server.
         '------------------------------------------------------------------------------------
         If _enableSyncRecordMobileProcess Then
            _hdlSyncRecordMobileHost = New ElvaRia.Upload.Service.Controller.RecordHdPlusManagement.CvSyncRecordMobileHost()
            _hdlSyncRecordMobileHost.StartMonitoring()
         End If

         '------------------------------------------------------------------------------------
         'Start sync process with server.
         '------------------------------------------------------------------------------------
         If _enableSyncRecordFileProcess Then
            _hdlSyncRecordFileHost = New ElvaRia.Upload.Service.Controller.SyncProcess.CvSyncRecordFileHost()
            _hdlSyncRecordFileHost.StartMonitoring()
         End If

         '------------------------------------------------------------------------------------
         'Start accelerator host.
         '------------------------------------------------------------------------------------
         If _enableSyncAcceleratorHost Then
            ' Unlike the other hosts, this one receives BasicServiceProvider.Services and is
            ' started through InitializeMajorServices(True) instead of StartMonitoring.
            _hdlSyncAcceleratorHost = New ElvaRia.Upload.Service.Controller.SyncAccelerator.CvSyncAcceleratorHost(BasicServiceProvider.Services)
            _hdlSyncAcceleratorHost.InitializeMajorServices(True)
         End If

         'start online backup manager
         _onlineBackupManager = New OnlineBackupManager()

      Catch ex As Exception
         ' A ThreadAbortException is not logged and is raised again automatically when the Catch
         ' block ends. Any other exception is logged and swallowed, so StartSchedule returns
         ' normally after a partial start.
         If Not TypeOf ex Is System.Threading.ThreadAbortException Then
            Log.ServiceLog.RecordMessage(ex, "An error occurred while starting sync scheduler. The scheduled tasks may not run properly.", "{8B53673D-114D-40f4-BEB2-F7D6E68F5D6E}")
         End If
      End Try
   End Sub

   Private Sub UpdateLegacySettings()
      ' Errors other than a thread abort are logged and swallowed here, so a failed legacy update
      ' does not stop the rest of StartSchedule.
      Try
         ' Using disposes the updater even when Update throws.
         Using ud As New ElvaRia.Upload.Service.Update.Controller.ServiceUpdater
            ud.Update()
         End Using
      Catch ex As System.Threading.ThreadAbortException
         ' Do not record thread abort exception because it is a control exception.
         Throw
      Catch ex As Exception
         Log.ServiceLog.RecordMessage(ex, Nothing, "{37BD505B-677D-4AEC-9D67-1B6D08499750}")
      End Try
   End Sub

End Class

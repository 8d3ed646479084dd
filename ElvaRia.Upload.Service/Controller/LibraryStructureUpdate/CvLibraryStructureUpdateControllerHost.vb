Imports System.Net
Imports System.Threading
Imports ElvaRia.Data.Local.Controllers
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Data.Sync
Imports ElvaRia.Upload.Components.Net
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess
Imports FenviNor

Namespace Controller.LibraryStructureUpdate

    ''' <summary>
    ''' Runs the library structure sync. The constructor registers the services that the sync
    ''' managers and the touch controller work with.
    ''' </summary>
    Friend Class CvLibraryStructureUpdateControllerHost
        Inherits CvProcessControllerHost

        ''' <summary>
        ''' Three attempts in total, with no delay between them. Only an exception causes another
        ''' attempt; a touch that returns False is logged once and not retried.
        ''' </summary>
        Private Const MaxSyncRetry As Integer = 3   'The structure sync usually does not equal to process running. According to CR#8058, we can try to repeat re-sync several times.

        Private ReadOnly _syncData As New SyncData

        Public Sub New(parentProvider As System.IServiceProvider)
            MyBase.New(parentProvider)

            'Create HomeUser
            Dim homeUser As New CvHomeUser
            services.AddService(GetType(CvHomeUser), homeUser)
            'Create HomeCalculator
            Dim homeCalculator As New CvHomeCalculator(homeUser)
            services.AddService(GetType(CvHomeCalculator), homeCalculator)

            'Create a common connection object (Call frequently.)
            Dim iwp As IWebProxy = homeUser.Proxy
            ' The proxy is registered only when the home user has one; the admin connection gets
            ' the same value, even Nothing.
            If iwp IsNot Nothing Then
                services.AddService(GetType(IWebProxy), iwp)
            End If

            'Create api connection serrvice
            'We share the Library Portal session:
            '    1. To avoid multiple session tickets error, because the system only allows one session ticket in current version.
            '       Thus, after the Sync portal request one for the Sync method, the Library will be refused to get any data.
            '    2. To avoid confusing users, because the session usually works for a period of time, most of users don't recognize there are two different sessions.
            Dim homeAdmin As New CvHomeAdmin With {
                .Proxy = iwp
            }
            services.AddService(GetType(CvHomeAdmin), homeAdmin)

            ' The managers receive this host as their provider, not the parent provider.
            Dim fileSyncManager As New FileSyncManager(Me)
            services.AddService(GetType(FileSyncManager), fileSyncManager)
            Dim categorySyncManager As New CategorySyncManager(Me)
            services.AddService(GetType(CategorySyncManager), categorySyncManager)
            Dim recordSyncManager As New RecordSyncManager(Me)
            services.AddService(GetType(RecordSyncManager), recordSyncManager)

            'Create local data store directly (for compatible with new process as a temporary method)
            Dim localDataStore As New DataStore.LiteDbDataStore(parentProvider.GetService(Of DataStore.ILiteDbRepositoryFactory), DataStore.Models.DataStoreContext.SyncProcess)
            services.AddService(GetType(DataStore.IDataStore), localDataStore)

            'Add custom service to perform Library Touch (Refresh) process
            Dim libraryTouchController As New CvLibraryTouchController(Me)
            services.AddService(GetType(CvLibraryTouchController), libraryTouchController)
        End Sub

        Protected Overrides Sub Run()
            Try
                OnProcedureStarted(EventArgs.Empty)

                '(sync library structure)
                SyncStructure()

                ' Finished is raised before the time is written. If writing fails, the general
                ' Catch also raises Aborted for the same run.
                OnProcedureFinished(EventArgs.Empty)
                ' SyncStructure rethrows the last error when every attempt fails, so this time is
                ' written only after an attempt completes.
                _syncData.WriteLastSyncDateTimeUTC(DateTime.UtcNow)
            Catch ex As ThreadAbortException
                '(Process was Aborted.)
                OnProcedureAborted(New CvEventArgs(Nothing, ex))
                ' Rethrown so the abort continues after the Aborted event is raised.
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{A9DEAE56-F7FE-4990-A912-39DF25F3BE68}")
                OnProcedureAborted(New CvEventArgs(Nothing, ex))
            End Try
        End Sub

        Private Sub SyncStructure()
            Dim libraryTouchController = Me.GetService(Of CvLibraryTouchController)()

            Dim i = 0
            Do
                Try
                    '(update library structure)
                    Using libraryData = CvLibraryData.GetLibraryOnlineServiceDataSource(Me) 'Don't cache the library object, because the data source should be changed during the sync.
                        libraryData.LoadRecordBriefContent()

                        If Not libraryTouchController.TryToTouchLibrary(libraryData) Then
                            ServiceLog.RecordMessage(, "The library structure sync was not performed successfully.", "{E3906FF7-352B-4F4C-92CF-0E5C76E3268B}")
                        End If
                    End Using
                    ' The first attempt that does not throw ends the loop, whether or not the
                    ' touch succeeded.
                    Exit Do
                Catch ex As ThreadAbortException
                    Throw
                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, , "{390812A9-F8E7-49EB-86FE-F867E58EE218}")
                    If i + 1 >= MaxSyncRetry Then Throw
                End Try
                ' Example: attempts run with i at 0, 1 and 2; the third exception is rethrown to
                ' Run.
                i = i + 1

            Loop While i < MaxSyncRetry
        End Sub

    End Class

End Namespace

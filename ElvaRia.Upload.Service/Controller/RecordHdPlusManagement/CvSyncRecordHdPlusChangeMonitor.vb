Imports System.Threading
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Data.Local

Namespace Controller.RecordHdPlusManagement
    ''' <summary>
    ''' Starts the HD+ sync when the snapshot of records that need it changes, or when the
    ''' stored snapshot has expired. Subclasses say which records qualify and which queue they
    ''' go to.
    ''' </summary>
    Friend MustInherit Class CvSyncRecordHdPlusChangeMonitor
        Inherits CvLibraryDatabaseFileChangeMonitor

        Private lastRecordIdList As ElvaRia.Upload.Components.Controller.Database.NumberList

        Protected MustOverride Function CreateNewRecordIdList() As ElvaRia.Upload.Components.Controller.Database.NumberList
        Protected MustOverride Function GetRecordSnapshot(ByVal datasource As DirectLibraryOnlineServiceDataSource) As List(Of Integer)
        Protected MustOverride Sub PutRecordListToQueue(ByVal recordList As List(Of Integer))

        Public Sub New(ByVal parentProvider As System.IServiceProvider)
            MyBase.New(parentProvider)
            lastRecordIdList = CreateNewRecordIdList()
        End Sub

        Protected Overrides Function TryToStartSyncSchedule() As Boolean
            Try
                Dim snapshot As List(Of Integer)
                Using datasource As DirectLibraryOnlineServiceDataSource = DatabaseAccess.CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
                    snapshot = GetRecordSnapshot(datasource)
                End Using

                Dim snapshotIds As List(Of Long) = snapshot.Select(Function(id) CType(id, Long)).ToList()
                If snapshot.Count > 0 AndAlso (IsListChanged(snapshotIds, lastRecordIdList.GetValues()) OrElse lastRecordIdList.IsExpired()) Then
                    lastRecordIdList.Initialize(snapshotIds)
                    PutRecordListToQueue(snapshot)
                    MyBase.TryToStartSyncSchedule()
                    Return False
                End If

                lastRecordIdList.Initialize(snapshotIds)
                Return True
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Unable to start HD video sync process.", "{6D3F0B8E-8E2B-4C57-9B5A-2A4C1E7D9F31}")
                Return False
            End Try
        End Function

    End Class
End Namespace

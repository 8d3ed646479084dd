' Broadcasts the current queue of record IDs, keyed by the full type name of QueueState. It reads
' the sync state, lists the IDs from SyncRecordOrder in their order, then appends the IDs from
' CacheRecordOrder. If both lists are null or empty, an empty queue is still sent.
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.IPC.ServiceIPC

Namespace ServiceIPC
   Friend Class ProcessingQueueBroadcaster

      Private Shared valueKeyName As String = GetType(QueueState).FullName

      Public Shared Function SendRecordQueueOrder() As Boolean
         Dim syncState As CvSyncState = CvSyncState.GetSyncState
         Dim newQueueState As New List(Of Integer)

         If syncState.SyncRecordOrder IsNot Nothing AndAlso syncState.SyncRecordOrder.Count > 0 Then
            For Each pair As CvRecordChecksumIDPair In syncState.SyncRecordOrder
               newQueueState.Add(pair.ID)
            Next
         End If
         If syncState.CacheRecordOrder IsNot Nothing AndAlso syncState.CacheRecordOrder.Count > 0 Then
            For Each id As Integer In syncState.CacheRecordOrder
               ' Duplicates are dropped and the sync order comes first; for example, sync IDs 3,1
               ' and cache IDs 1,4 give the queue 3,1,4.
               If Not newQueueState.Contains(id) Then
                  newQueueState.Add(id)
               End If
            Next
         End If

         Dim newValue As New QueueState
         newValue.QueuedItems = newQueueState
         newValue.UpdateTime = Date.Now

         Return StateBroadcaster.DefaultBroadcaster.Send(valueKeyName, newValue)
      End Function

   End Class
End Namespace

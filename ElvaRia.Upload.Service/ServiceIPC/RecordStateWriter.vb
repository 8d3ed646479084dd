' Saves a RecordState through RecordStateSerializer, first creating the storage folder named by
' the generic StateSerializer if it is missing. Any exception is caught and dropped without
' logging, so callers get no sign that a write failed.
Imports ElvaRia.Upload.Components.IPC.ServiceIPC
Namespace ServiceIPC
   Friend Class RecordStateWriter

      Private Const MAX_NUMBER_STATE_RECORDED As Integer = 40

      Private Shared serializer As New RecordStateSerializer

      Public Shared Sub Write(ByVal state As RecordState)
         Try
            If Not IO.Directory.Exists(StateSerializer(Of RecordState).StorageDirPath) Then
               IO.Directory.CreateDirectory(StateSerializer(Of RecordState).StorageDirPath)
            End If

            serializer.SerializeState(state)
         Catch ex As Exception
            Return
         End Try
      End Sub

   End Class
End Namespace

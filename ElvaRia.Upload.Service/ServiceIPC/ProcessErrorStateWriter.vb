' Saves a ProcessError through ProcessErrorStateSerializer, first creating the storage folder
' named by the generic StateSerializer if it is missing. An exception from the folder step or from
' serializing is caught and dropped without logging.
Imports ElvaRia.Upload.Components.IPC.ServiceIPC

Namespace ServiceIPC
   Friend Class ProcessErrorStateWriter

      Private Const MAX_NUMBER_STATE_RECORDED As Integer = 40

      Private Shared serializer As New ProcessErrorStateSerializer

      Public Shared Sub Write(ByVal state As ProcessError)
         Try
            If Not IO.Directory.Exists(StateSerializer(Of ProcessError).StorageDirPath) Then
               IO.Directory.CreateDirectory(StateSerializer(Of ProcessError).StorageDirPath)
            End If

            serializer.SerializeState(state)
         Catch ex As Exception
            Return
         End Try
      End Sub

   End Class
End Namespace

' Sends a RecordState to listeners, keyed by its full type name, and can save it to disk through
' RecordStateWriter before sending. The overloads differ in whether they save: the ID-and-message
' form does not save, the form with an explicit flag follows that flag, and the form with a link
' always saves.
Imports ElvaRia.Upload.Components.IPC.ServiceIPC

Namespace ServiceIPC
   Friend Class RecordStateBroadcaster

      Private Shared valueKeyName As String = GetType(RecordState).FullName

      Public Shared Function SendRecordState(ByVal recordState As RecordState, ByVal saveState As Boolean) As Boolean
         ' Saving happens before the broadcast, and the writer catches its own exceptions, so a
         ' failed save does not stop the send.
         If saveState Then
            RecordStateWriter.Write(recordState)
         End If
         Return StateBroadcaster.DefaultBroadcaster.Send(valueKeyName, recordState)
      End Function

      Public Shared Function SendRecordState(ByVal recordId As Integer, ByVal msg As String, ByVal saveState As Boolean) As Boolean
         Dim state As New RecordState
         state.ID = recordId
         state.Message = msg
         state.UpdateTime = Date.Now

         Return SendRecordState(state, saveState)
      End Function

      Public Shared Function SendRecordState(ByVal recordId As Integer, ByVal msg As String) As Boolean
         Return SendRecordState(recordId, msg, False)
      End Function

      Public Shared Function SendRecordState(ByVal recordId As Integer, ByVal link As String, ByVal msg As String) As Boolean
         Dim state As New RecordState
         state.ID = recordId
         state.DirectLink = link
         state.Message = msg
         state.UpdateTime = Date.Now

         Return SendRecordState(state, True)
      End Function

   End Class
End Namespace

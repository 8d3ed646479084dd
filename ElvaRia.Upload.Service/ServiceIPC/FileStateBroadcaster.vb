' Reports progress for one item twice. It first goes into the per-ID table kept by
' ProcessStateListBroadcaster, which sends its own update. It then goes out as a single
' ProcessState keyed by its type name, and only this second send decides the result.
Imports ElvaRia.Upload.Components.IPC.ServiceIPC

Namespace ServiceIPC
   Friend Class FileStateBroadcaster

      Private Shared valueKeyName As String = GetType(ProcessState).FullName

      Public Shared Function SendFileState(ByVal id As Integer, ByVal progress As Double, ByVal msg As String) As Boolean
         Dim newState As ProcessState = New ProcessState()
         newState.ID = id
         newState.Message = msg
         newState.Progress = progress
         newState.UpdateTime = Date.Now

         ProcessStateListBroadcaster.SendProcessStateList(id, progress, msg)

         Return StateBroadcaster.DefaultBroadcaster.Send(valueKeyName, newState)
      End Function
   End Class
End Namespace

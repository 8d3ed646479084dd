' Sends a plain service status message, stamped with the current time, to listeners under the full
' type name of ServiceState, and returns whether the shared broadcaster accepted it.
Imports ElvaRia.Upload.Components.IPC.ServiceIPC

Namespace ServiceIPC
   Friend Class ServiceStateBroadcaster

      Private Shared valueKeyName As String = GetType(ServiceState).FullName

      Public Shared Function SendMessage(ByVal msg As String) As Boolean
         Dim newState As New ServiceState
         newState.Message = msg
         newState.UpdateTime = Date.Now

         Return StateBroadcaster.DefaultBroadcaster.Send(valueKeyName, newState)
      End Function

   End Class
End Namespace

' Publishes process failures to listeners through the shared state broadcaster, keyed by the full
' type name of ProcessError. The second overload builds the error from an exception, puts "Failed.
' " before its message and stamps the current local time. It then hands the error to the first
' overload, whose result it returns.
Imports ElvaRia.Upload.Components.IPC.ServiceIPC

Namespace ServiceIPC
   Friend Class ErrorStateBroadcaster

      Private Shared valueKeyName As String = GetType(ProcessError).FullName

      Public Shared Function SendErrorMessage(ByVal state As ProcessError) As Boolean
         Return StateBroadcaster.DefaultBroadcaster.Send(valueKeyName, state)
      End Function

      Public Shared Function SendErrorMessage(ByVal id As Integer, ByVal objectType As ProcessError.ErrorObject, ByVal appEx As Exception, ByVal logFilePath As String) As Boolean
         Dim err As New ProcessError
         err.ID = id
         err.LogFilePath = logFilePath
         err.Message = String.Format("Failed. {0}", appEx.Message)
         err.Object = objectType
         err.StackTrace = appEx.StackTrace
         err.UpdateTime = Date.Now

         Return SendErrorMessage(err)
      End Function

   End Class
End Namespace

' Carries a prompt message and a flag a handler sets to cancel.
Namespace DataManagement
Class ProcedureAbortingEventArgs
  Inherits EventArgs

  Public Property Cancelled As Boolean
  Public Property Message As String
End Class
End Namespace

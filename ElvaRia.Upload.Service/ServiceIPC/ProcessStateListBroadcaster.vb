' Keeps one shared table holding the latest ProcessState for each ID and broadcasts the whole
' table whenever any entry changes, keyed by the full type name of ProcessStates. The ID-based
' overload builds a state stamped with the current time and passes it to the state-based overload.
' That overload inserts or replaces the entry and then sends.
Imports ElvaRia.Upload.Components.IPC.ServiceIPC
Namespace ServiceIPC
   Friend Class ProcessStateListBroadcaster

      Private Shared valueKeyName As String = GetType(ProcessStates).FullName
      Private Shared _ProcessStateList As Dictionary(Of Integer, ProcessState) = New Dictionary(Of Integer, ProcessState)
      Public Shared Property ProcessStateList() As Dictionary(Of Integer, ProcessState)
         Get
            Return _ProcessStateList
         End Get
         Set(ByVal value As Dictionary(Of Integer, ProcessState))
            _ProcessStateList = value
         End Set
      End Property

      Public Shared Function SendProcessStateList(ByVal id As Integer, ByVal progress As Double, ByVal msg As String) As Boolean
         Dim newState As ProcessState = New ProcessState()
         newState.ID = id
         newState.Message = msg
         newState.Progress = progress
         newState.UpdateTime = Date.Now

         Return SendProcessStateList(newState)
      End Function

      Public Shared Function SendProcessStateList(ByVal newProcessState As ProcessState) As Boolean
         ' A repeated ID overwrites its earlier entry, so the table holds at most one state per
         ' ID; for example, sending ID 5 at 0.2 and then at 0.7 leaves only the 0.7 entry.
         If ProcessStateList.ContainsKey(newProcessState.ID) Then
            ProcessStateList(newProcessState.ID) = newProcessState
         Else
            ProcessStateList.Add(newProcessState.ID, newProcessState)
         End If

         Dim newValue As New ProcessStates
         newValue.ProcessStateList = ProcessStateList
         newValue.UpdateTime = Date.Now

         Return StateBroadcaster.DefaultBroadcaster.Send(valueKeyName, newValue)
      End Function
   End Class
End Namespace

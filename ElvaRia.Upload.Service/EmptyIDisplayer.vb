' Keeps the last status message and writes it to the console only when a new value differs from
' the one already held.
Imports ElvaRia.Upload.Components

Friend Class EmptyIDisplayer : Implements IDisplayer
   Private msg As String

   Public Property Message() As String Implements IDisplayer.Message
      Get
         Return msg
      End Get
      Set(ByVal value As String)
         If msg <> value Then
            msg = value
            Console.WriteLine(msg)
         End If
      End Set
   End Property
End Class

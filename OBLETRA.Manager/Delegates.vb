''' <summary>
''' Delegate for a method that takes one Object argument and returns nothing.
''' </summary>
Public Delegate Sub MethodInvoker(ByVal arg As Object)

' Exception the assertors throw when a check fails; each of the three constructors passes its
' arguments straight to Exception.
Imports System

Public Class AssertFailedException
	Inherits Exception
       Public Sub New()
           MyBase.New()
       End Sub

       Public Sub New(ByVal message As String)
           MyBase.New(message)
       End Sub

       Public Sub New(ByVal message As String, ByVal innerException As Exception)
           MyBase.new(message, innerException)
       End Sub
   End Class

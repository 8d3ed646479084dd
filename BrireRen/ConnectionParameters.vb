' Holds a culture, a thread priority and a SyncServerState together as one object.
Option Explicit On
Imports System.Globalization

Class ConnectionParameters
    Public Property ThreadCulture() As CultureInfo
    Public Property ThreadPriority() As System.Threading.ThreadPriority
    Public Property State() As SyncServerState
End Class

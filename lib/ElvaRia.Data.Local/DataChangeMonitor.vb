Imports System.IO
Imports System.Threading

Namespace ElvaRia.Data.Local

    Public Class DataChangedEventArgs
        Inherits EventArgs
        Public Sub New(ByVal source As String)
            Me.Source = source
        End Sub
        Public ReadOnly Property Source As String
    End Class

    Public Interface IDataChangeMonitor
        Event DataChanged As EventHandler(Of DataChangedEventArgs)
        Sub StartMonitoring()
        Sub StopMonitoring()
    End Interface

End Namespace

Namespace ElvaRia.Data.Local.Controllers

    Public Class DataChangeMonitorFactory
        ''' <summary>
        ''' Watches one file by its last write time, every intervalMs; with waitForStableWrite a change
        ''' is reported once the time has stayed the same for one interval (the writer is done).
        ''' </summary>
        Public Shared Function CreateFileChangeMonitor(ByVal services As IServiceProvider, ByVal filePath As String, ByVal intervalMs As Integer, ByVal waitForStableWrite As Boolean) As IDataChangeMonitor
            Return New FileChangeMonitor(filePath, intervalMs, waitForStableWrite)
        End Function

        Private Class FileChangeMonitor
            Implements IDataChangeMonitor

            Private ReadOnly filePath As String
            Private ReadOnly intervalMs As Integer
            Private ReadOnly waitForStableWrite As Boolean
            Private timer As Timer
            Private reportedTime As Date
            Private lastSeenTime As Date

            Public Event DataChanged As EventHandler(Of DataChangedEventArgs) Implements IDataChangeMonitor.DataChanged

            Public Sub New(ByVal filePath As String, ByVal intervalMs As Integer, ByVal waitForStableWrite As Boolean)
                Me.filePath = filePath
                Me.intervalMs = intervalMs
                Me.waitForStableWrite = waitForStableWrite
            End Sub

            Public Sub StartMonitoring() Implements IDataChangeMonitor.StartMonitoring
                reportedTime = GetWriteTime()
                lastSeenTime = reportedTime
                timer = New Timer(AddressOf Check, Nothing, intervalMs, intervalMs)
            End Sub

            Public Sub StopMonitoring() Implements IDataChangeMonitor.StopMonitoring
                If timer IsNot Nothing Then
                    timer.Dispose()
                    timer = Nothing
                End If
            End Sub

            Private Function GetWriteTime() As Date
                Return If(File.Exists(filePath), File.GetLastWriteTime(filePath), Date.MinValue)
            End Function

            Private Sub Check(ByVal state As Object)
                Dim current As Date = GetWriteTime()
                Dim stable As Boolean = (current = lastSeenTime)
                lastSeenTime = current
                If current <> reportedTime AndAlso (stable OrElse Not waitForStableWrite) Then
                    reportedTime = current
                    RaiseEvent DataChanged(Me, New DataChangedEventArgs(filePath))
                End If
            End Sub
        End Class
    End Class

End Namespace

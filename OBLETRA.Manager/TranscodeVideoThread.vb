' Packs a delegate and a table row into a low-priority background thread; when the caller starts
' that thread, it calls the delegate with the row.
Imports XPTable.Models
Public Class TranscodeVideoThread
    Private Class SingleConvertArgs
        Public selectedTCQRow As Row
        Public s As Start
        Public Sub work()
            s.Invoke(selectedTCQRow)
        End Sub
    End Class
    Public Delegate Sub Start(ByVal row As Row)
    Public Shared Function CreateThread(ByVal s As Start, ByVal arg1 As Object) As Threading.Thread
        Dim args As New SingleConvertArgs()
        ' The cast fails here, before any thread exists, if arg1 is not a Row.
        args.selectedTCQRow = CType(arg1, Row)
        args.s = s
        Dim objThread As New System.Threading.Thread(AddressOf args.work)
        objThread.Priority = System.Threading.ThreadPriority.Lowest
        ' A background thread does not keep the process alive once foreground threads end.
        objThread.IsBackground = True
        Return objThread
    End Function
End Class

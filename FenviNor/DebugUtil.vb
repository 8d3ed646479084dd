''' <summary>
''' Prints this process's working set, virtual and private memory to the console in megabytes; CLng
''' rounds, so 1,572,864 bytes (1.5 MB) prints as 2 MB.
''' </summary>
Public Class DebugUtil
    Public Sub New()

    End Sub

    Public Sub PrintMemoryUsage()
        Dim p As Process = Process.GetCurrentProcess()
        Console.WriteLine("DS {0}: working: {1}; virtual: {2}; private: {3}", DateTime.Now.ToString(), ToMbString(p.WorkingSet64), ToMbString(p.VirtualMemorySize64), ToMbString(p.PrivateMemorySize64))
    End Sub

    Private Function ToMbString(ByVal size As Long) As String
        Dim mb As Long = CLng((size / 1024 / 1024))

        Return String.Format("{0} MB", mb)
    End Function

End Class

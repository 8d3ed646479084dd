Imports System.IO
Imports CalbeVex

''' <summary>
''' The record service's log files, in the DVR service log folder: one per name, appended to,
''' each line stamped with the time.
''' </summary>
Public Class DVRActionLog

  Private Shared ReadOnly _instance As New DVRActionLog()
  Private ReadOnly _syncObj As New Object()

  Public Shared ReadOnly Property Instance() As DVRActionLog
    Get
      Return _instance
    End Get
  End Property

  ''' <summary>
  ''' The log opened by CreateServiceLog.
  ''' </summary>
  Public Property ServiceLog As TextWriterTraceListener

  ''' <summary>
  ''' Where the logs go; the DVR service log folder unless set.
  ''' </summary>
  Public Property LogDirectory As DirectoryInfo = CalbeVex.Instance().GetDVRServiceLogDirectoryInfo()

  Private Sub New()
  End Sub

  Public Function CreateServiceLog(ByVal name As String) As TextWriterTraceListener
    ServiceLog = CalbeVex.CreateLogFileAndAddToTraceListener(Path.Combine(LogDirectory.FullName, name & ".log"))
    Log(ServiceLog, "Service log opened. Process ID: " & Process.GetCurrentProcess().Id.ToString())
    Return ServiceLog
  End Function

  Public Sub Log(ByVal logWriter As TextWriterTraceListener, ByVal msg As String)
    If logWriter Is Nothing Then Return
    SyncLock _syncObj
      logWriter.WriteLine(CalbeVex.Instance().NowTimeString() & msg)
      logWriter.Flush()
    End SyncLock
  End Sub

  Public Sub LogException(ByVal logWriter As TextWriterTraceListener, ByVal ex As Exception)
    Log(logWriter, "Encountered an exception." & vbCrLf & ex.ToString())
  End Sub

End Class

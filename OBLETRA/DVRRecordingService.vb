' Hosts the DVR recording component as a Windows service. Main sets the thread culture, creates
' the service log and blocks in ServiceBase.Run. Each lifecycle callback forwards to
' ServicesManager.Default: Initialize then OnStart on start, OnEnd then Uninitialize on stop or
' shutdown, and pause and continue pass straight through.
Imports CalbeVex

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class DVRRecordingService
  Inherits System.ServiceProcess.ServiceBase


  Sub New()
    MyBase.New()
    ' Enabling shutdown notification lets the system call OnShutdown, which tears down the same
    ' way as OnStop.
    Me.CanShutdown = True
    InitializeComponent()
  End Sub

  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub
  <MTAThread()> _
  <System.Diagnostics.DebuggerNonUserCode()> _
  Public Shared Sub Main()
    Try
      ' The culture is set before logging and the service run, so formatting on this thread
      ' follows it.
      Threading.Thread.CurrentThread.CurrentCulture = CalbeVex.Instance.CVCultureInfo.DotNetCultureInfo
      DVRActionLog.Instance.CreateServiceLog("DVR_Recording_Service")
      Dim servicesToRun() As System.ServiceProcess.ServiceBase
      servicesToRun = New System.ServiceProcess.ServiceBase() {New DVRRecordingService()}
      ' Run blocks until the service stops.
      System.ServiceProcess.ServiceBase.Run(servicesToRun)
    Catch ex As Exception
      ' Failures during setup or Run are logged to the service log instead of being rethrown.
      DVRActionLog.Instance.LogException(DVRActionLog.Instance.ServiceLog, ex)
    End Try
  End Sub
  ' Required by the Component Designer
  Private components As System.ComponentModel.IContainer

  ' NOTE: The following procedure is required by the Component Designer
  ' It can be modified using the Component Designer.  
  ' Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.CanShutdown = True
    Me.CanPauseAndContinue = True
    Me.ServiceName = "ElvaRia DVR Record Service"
  End Sub

  Protected Overrides Sub OnStart(ByVal args() As String)
    ServicesManager.Default.Initialize()
    ServicesManager.Default.OnStart()
  End Sub
  Protected Overrides Sub OnStop()
    ' OnEnd runs before Uninitialize, the reverse of the startup order.
    ServicesManager.Default.OnEnd()
    ServicesManager.Default.Uninitialize()
  End Sub
  Protected Overrides Sub OnShutdown()
    ServicesManager.Default.OnEnd()
    ServicesManager.Default.Uninitialize()
  End Sub
  Protected Overrides Sub OnPause()
    ServicesManager.Default.OnPause()
  End Sub
  Protected Overrides Sub OnContinue()
    ServicesManager.Default.OnContinue()
  End Sub
End Class

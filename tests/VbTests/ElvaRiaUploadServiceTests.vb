Imports System.IO
Imports System.Threading
Imports System.Runtime.Remoting
Imports Xunit
Imports ElvaRia.Upload.Service
Imports ElvaRia.Upload.Service.Controller.FileAccess

Public Class ElvaRiaUploadServiceTests

    Private Shared Function MainLogText() As String
        Dim logFile = FenviNor.Log.LoggerManager(Of Log.ServiceLogger).Logger.LogFilePath
        If Not File.Exists(logFile) Then Return String.Empty
        Using s As New FileStream(logFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), r As New StreamReader(s)
            Return r.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' Waits up to 30 s for text to be logged after the first logStart characters of the log.
    ''' </summary>
    Private Shared Function WaitForLog(ByVal text As String, ByVal logStart As Integer) As Boolean
        For i = 1 To 60
            If MainLogText().IndexOf(text, logStart) >= 0 Then Return True
            Thread.Sleep(500)
        Next
        Return False
    End Function

    <Fact>
    Public Sub ServiceStartsChecksAndStopsThroughOnStartAndOnStop()
        Dim logStart = MainLogText().Length
        ' No library database: Mono has no Jet, and an OleDb connection object crashes the process
        ' when finalized, so the start-up must stop before opening one.
        CvSyncState.LibraryInfo.DatabasePath = String.Empty
        Dim service As New ServiceMain()
        service.StartServiceProcess()
        ' The start-up steps end with the licence validation, which the licence server refuses.
        Assert.True(WaitForLog("None of the licensed products will be available.", logStart))
        service.StopServiceProcess()
        Assert.True(WaitForLog("Service terminated.", logStart))
    End Sub

    <Fact>
    Public Sub IpcClientReceivesTheStateBroadcast()
        ' The service's own configuration, copied beside the tests.
        RemotingConfiguration.Configure(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ElvaRiaOnlineUploadService.exe.config"), False)
        ServiceIPC.StateBroadcaster.DefaultBroadcaster.BeginBroadcast()
        Try
            Log.ServiceLog.RecordMessage(Nothing, "Broadcast probe", Nothing)

            Dim uri = CType(Channels.ChannelServices.GetChannel("Ipc"), Channels.Ipc.IpcChannel).GetUrlsForUri("ElvaRiaOnlineTracks")(0)
            Dim client = CType(Activator.GetObject(GetType(ElvaRia.Tracking.RemoteTracksManager), uri), ElvaRia.Tracking.RemoteTracksManager)
            Dim state = CType(client.GetValue("Service", "ElvaRiaOnline", GetType(ElvaRia.Upload.Components.IPC.ServiceIPC.ServiceState).FullName), ElvaRia.Upload.Components.IPC.ServiceIPC.ServiceState)
            Assert.Equal("Broadcast probe", state.Message)
        Finally
            ServiceIPC.StateBroadcaster.DefaultBroadcaster.EndBroadcast()
        End Try
    End Sub

    <Fact>
    Public Sub RefusedLicenceLeavesNoLicensedProduct()
        Dim logStart = MainLogText().Length
        ProductLicenceManager.ProductList("LibraryHd+") = New ElvaRia.License.ProductLicense With {.Product = "LibraryHd+"}

        Assert.True(ProductLicenceManager.StartValidateLicences().Join(30000))

        Assert.Empty(ProductLicenceManager.ProductList)
        Assert.True(WaitForLog("None of the licensed products will be available.", logStart))
    End Sub

End Class

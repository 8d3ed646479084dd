Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Net
Imports System.Threading
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Data.Local
Imports ElvaRia.Library.Api.Client
Imports FenviNor

''' <summary>
''' Start-up members of the main window: its services, the control thread, the grid set-up, the
''' upload and proxy checks run after Load, and the designer's component container.
''' </summary>
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IProgressMonitor, IServiceProvider

    Public Const ProductShortName As String = "ElvaRia Chapter Concatenator"

    ' Address of the library server, read by SyncSocket.
    Public Shared serverIP As String = Nothing

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private services As ServiceContainer
    Private _controlThread As Thread
    Private conversionProgress As Integer
    Private isWarningDisplayedToUsers As Boolean = False
    ' Index of the grid's checkbox column.
    Private Const CheckBoxIndex As Integer = 0

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        ' Returns Nothing for every type until InitializeServices has built the container.
        If services Is Nothing Then Return Nothing

        Return services.GetService(serviceType)
    End Function

    Private Sub InitializeServices()
        RootForm = Me
        _queueEvent = New ManualResetEvent(False)
        contentNodeList = New Dictionary(Of String, TreeNode)

        services = New ServiceContainer()
        services.AddService(GetType(FenviNor.CvCalculator), New FenviNor.CvCalculator())
        services.AddService(GetType(FenviNor.CvCrypto), New FenviNor.CvCrypto())
        services.AddService(GetType(FenviNor.CvTempFileController), New FenviNor.CvTempFileController(System.IO.Path.GetTempPath(), "ElvaRia\ElvaRia Chapter Concatenator"))
        If CurrentProxy IsNot Nothing Then services.AddService(GetType(IWebProxy), CurrentProxy)

        Dim libraryDataSource As New DirectLibraryDataSource(services)
        Try
            libraryDataSource.DatabaseFilePath = LibraryInfoReader.DatabaseFilePath
            libraryDataSource.BinaryDirPath = LibraryInfoReader.BinaryDirPath
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{6C1F7A52-1E0B-4F2D-9C0E-2B55A3D1C7E4}")
        End Try
        services.AddService(GetType(DirectLibraryDataSource), libraryDataSource)

        services.AddService(GetType(IWebplayerApiClient), WebplayerApiServiceClientFactory.CreateServiceClient(services))
    End Sub

    ''' <summary>
    ''' Loads the library data and shows the videos. With reload, the data already loaded is read
    ''' again from the database.
    ''' </summary>
    Private Sub SetupData(ByVal reload As Boolean)
        Try
            Dim dataSource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
            If reload OrElse dataSource.RawData.CV_Videos.Count = 0 Then
                dataSource.LoadAllLibraryContent()
            End If
            RefreshVideos(dataSource)
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{A0E5D3B6-7C41-4B8A-9E2F-5D86C1F04B39}")
        End Try
    End Sub

    ''' <summary>
    ''' Videos left over as hidden from an earlier validation are shown again before the content
    ''' licences are validated anew.
    ''' </summary>
    Private Sub NotHideLeftOverLicensedVideo()
        SyncLock InvalidVideos
            InvalidVideos.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Videos marked for upload to ElvaRia Online that are not synchronised yet: merging their
    ''' chapters changes what is uploaded, so the user is told how many there are.
    ''' </summary>
    Private Sub CheckUploadsToDo()
        Dim onlineDataSource As New DirectLibraryOnlineServiceDataSource(Me) With {.DatabaseFilePath = LibraryInfoReader.DatabaseFilePath}
        onlineDataSource.LoadAllLibraryVideos()
        Dim pending As Integer = onlineDataSource.GetUnsyncUploadedVideoList().Count
        If pending > 0 Then
            UpdateMessage(String.Format("{0} video(s) are waiting to be uploaded to ElvaRia Online.", pending), Nothing)
        End If
    End Sub

    Private Sub StartProxyValidation()
        Try
            ' Set before the validator is created so the new instance tests against this site.
            ZalroNex.ProxyValidator.DefaultTestSite = String.Format("https://{0}", My.Resources.LocalWebSite)
            Dim validator As New ZalroNex.ProxyValidator()

            AddHandler validator.ProcessCompleted, AddressOf ProxyValidator_ProcessCompleted
            AddHandler validator.ProcessAborted, AddressOf ProxyValidator_ProcessAborted

            ThreadFactory.QueueUserWorkItem(New WaitCallback(Sub() validator.Run()), Nothing)
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{3B9D2E71-84C6-4A0F-B1D7-6E2C95A8F013}")
        End Try
    End Sub

    Private Sub ProxyValidator_ProcessCompleted(ByVal sender As Object, ByVal e As EventArgs)
        FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Proxy validation completed.", "")
    End Sub

    Private Sub ProxyValidator_ProcessAborted(ByVal sender As Object, ByVal e As ZalroNex.ProxyEventArgs)
        FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(e.Exception, String.Format("Proxy validation failed. Connection Status: {0}", e.ConnectionStatus), "")
        If TypeOf e.Exception Is WebException Then
            UpdateMessage(String.Format("Unable to reach ElvaRia Online: {0}", e.Exception.Message), Nothing)
        End If
    End Sub

    Private Sub FormatGridColumn(ByVal column As DataGridViewColumn)
        column.SortMode = DataGridViewColumnSortMode.NotSortable
        If column Is videoTitleColumn Then
            column.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        End If
    End Sub

    Private Sub AdjustRowToFitMainTitle(ByVal row As DataGridViewRow)
        row.Height = row.GetPreferredHeight(row.Index, DataGridViewAutoSizeRowMode.AllCells, True)
    End Sub
End Class

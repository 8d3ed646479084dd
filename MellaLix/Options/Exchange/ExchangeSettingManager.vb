Imports ElvaRia.Upload.Components
Imports System
Imports System.ComponentModel.Design
Imports System.IO
Imports System.Xml.Linq
Namespace Options.Exchange


Friend Class ExchangeSettingManager
    Implements IDisposable
    Implements IServiceProvider



#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            Me.services.Dispose()
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Private services As ServiceContainer

    Private settingData As New ExchangeSettingModel
    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        Return Me.services.GetService(serviceType)
    End Function

    Public ReadOnly Property Settings As ExchangeSettingModel
        Get
            Return settingData
        End Get
    End Property

    Public Sub New(parentProvider As IServiceProvider)
        MyBase.New()

        Me.services = New ServiceContainer(parentProvider)
    End Sub

    Public Sub LoadSettings()
        '1.Bind the service method to Interface
        Dim settingView As IExchangeSettingView = Me.GetService(Of IExchangeSettingView)()

        '2.Get the settings 
        settingData = GetSettings()

        '3.Based on the data model set the view property
        settingView.ClkFileDirPath = settingData.ClkFileDirPath

    End Sub

    Public Sub SaveSettings()
        '1.Bind the service method to Interface
        Dim settingView As IExchangeSettingView = Me.GetService(Of IExchangeSettingView)()

        '2.Get the view property value into data model
        settingData.ClkFileDirPath = settingView.ClkFileDirPath

        '3.Save the setting to configuration file
        SetSettings(settingData)

    End Sub

    Private Function GetConfigurateFilePath() As String
        Return Path.GetFullPath("..\ElvaRia Exchange\CyveTix.xsettings")
    End Function

    Private Function GetSettings() As ExchangeSettingModel
        Dim exchangeSetting As New ExchangeSettingModel

        Dim configFilePath As String
        configFilePath = GetConfigurateFilePath()
        configFilePath = Path.GetFullPath(configFilePath)

        '1.Check whether the configuration file exists
        If File.Exists(configFilePath) Then
            '2.Set the filePath directory
            exchangeSetting.ClkFileDirPath = GetClkSavingDirPath(configFilePath)
        End If

        Return exchangeSetting
    End Function

    Private Function GetClkSavingDirPath(configFilePath As String) As String
        Dim xdoc As XDocument = XDocument.Load(configFilePath)
        Dim workingDir As String = Path.GetDirectoryName(configFilePath)
        Dim result As String = String.Empty
        Dim fileSystemSaveElement As XElement = xdoc.Descendants("ExchangeFileSavingPath").FirstOrDefault
        If fileSystemSaveElement IsNot Nothing Then
            result = fileSystemSaveElement.Value
            If Not String.IsNullOrEmpty(result) Then
                result = Path.Combine(workingDir, result)
                result = Path.GetFullPath(result)
            End If
        End If

        Return result
    End Function

    Private Sub SetSettings(newExchangeSettings As ExchangeSettingModel)
        Dim configFilePath As String = GetConfigurateFilePath()

        configFilePath = Path.GetFullPath(configFilePath)

        'Check whether the directory exists 
        Dim jFiledir As String = Path.GetDirectoryName(configFilePath)
        If Not Directory.Exists(jFiledir) Then
            Directory.CreateDirectory(jFiledir)
        End If

        'Save the clk file path for ElvaRia Exchange.
        SetClkSavingDirPath(configFilePath, settingData.ClkFileDirPath)
    End Sub

    Private Sub SetClkSavingDirPath(configFilePath As String, clkDirPath As String)
        If Not String.IsNullOrEmpty(clkDirPath) Then
            clkDirPath = Path.GetFullPath(clkDirPath)
            Dim xdoc As XDocument
            If File.Exists(configFilePath) Then
                xdoc = XDocument.Load(configFilePath)
            Else
                xdoc = New XDocument(New XElement("ExchangeFileSavingPath"))
            End If
            Dim fileSystemSaveElement As XElement = xdoc.Descendants("ExchangeFileSavingPath").FirstOrDefault
            If fileSystemSaveElement IsNot Nothing Then
                If Not Directory.Exists(clkDirPath) Then
                    Directory.CreateDirectory(clkDirPath)
                End If
                fileSystemSaveElement.SetValue(clkDirPath)
            End If
            xdoc.Save(configFilePath)
        End If
    End Sub

End Class

End Namespace

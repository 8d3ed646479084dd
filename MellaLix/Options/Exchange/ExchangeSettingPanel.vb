Imports System
Imports System.IO.Path
Imports System.ComponentModel.Design
Imports ElvaRia.Upload.Components
Imports ElvaRia.CvControls

Namespace Options.Exchange

''' <summary>
''' Options page that acts as the IExchangeSettingView for an ExchangeSettingManager, which reads
''' and writes the CLK folder text box through ClkFileDirPath.
''' </summary>
Friend Class ExchangeSettingPanel
    Inherits ElvaRia.Options.OptionPanelTemplate
    Implements IServiceProvider
    Implements IExchangeSettingView

    Private services As ServiceContainer
    Private settingMgr As ExchangeSettingManager

    Public Sub New()
        ' 此调用是设计器所必需的。
        InitializeComponent()
        services = New ServiceContainer
        ' The view must be registered before the manager is created. The manager's container uses
        ' this panel as its parent provider, so the manager's GetService lookups for the view land
        ' here.
        services.AddService(GetType(IExchangeSettingView), Me)
        settingMgr = New ExchangeSettingManager(Me)
    End Sub

    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        Return Me.services.GetService(serviceType)
    End Function

    Public Overrides Sub LoadParameters(parameters As System.Collections.Generic.Dictionary(Of String, String))
        MyBase.LoadParameters(parameters)

        settingMgr.LoadSettings()
    End Sub

    Public Overrides Sub SaveChanges()
        ' The Exchange settings file is written before the base class runs its own save.
        settingMgr.SaveSettings()
        MyBase.SaveChanges()
    End Sub

    Public Property ClkFileDirPath As String Implements IExchangeSettingView.ClkFileDirPath
        Get
            Return CvUiUtil.GetControlText(Me.txtSaveClkDirPath)
        End Get
        Set(value As String)
            CvUiUtil.UpdateControlText(Me.txtSaveClkDirPath, value)
        End Set
    End Property

    Private Sub btnBrowseClkDirPath_Click(sender As Object, e As EventArgs) Handles btnBrowseClkDirPath.Click
        Using fbd As New FolderBrowserDialog
            ' Any exception from presetting the folder is ignored so the dialog still opens.
            Try
                fbd.SelectedPath = txtSaveClkDirPath.Text
            Catch ex As Exception

            End Try
            fbd.Description = "Select the folder to save the CLK downloaded from ElvaRia Exchange"

            If (fbd.ShowDialog = DialogResult.OK) Then
                ' Only OK updates the text box; the value reaches the settings file only on
                ' SaveChanges.
                Me.txtSaveClkDirPath.Text = fbd.SelectedPath
            End If
        End Using
    End Sub
End Class

End Namespace

' Shows the SSO login URL in a settings panel. On Load, the panel first builds a service container
' chained to a library provider looked up by key. It then asks IOnlineInfoManager for the URL and
' fills the text box and the message label. The message is also attached as a tooltip to the URL
' label and box, and it is shown once below the box.
Imports ElvaRia.Upload.Components
Imports ElvaRia.Library.Components
Imports FenviNor

Partial Friend Class SsoSettingPanel
    Implements IServiceProvider

    Private services As System.ComponentModel.Design.ServiceContainer

    Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService

        If Me.services Is Nothing Then
            Return Nothing
        Else
            Return Me.services.GetService(serviceType)
        End If

    End Function

    ''' <summary>
    ''' Milliseconds the tooltip stays visible after load.
    ''' </summary>
    Private Const DEFAULT_TOOPTIP_DURATION As Integer = 3000
    Private tooltipMgr As ToolTip

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.tooltipMgr = New ToolTip()

    End Sub

    ''' <summary>
    ''' The tooltip is created in code without a container, so it is disposed here when the panel is
    ''' disposed.
    ''' </summary>
    Private Sub ReleaseResources() Handles Me.Disposed
        Try
            If Me.tooltipMgr IsNot Nothing Then
                Me.tooltipMgr.Dispose()
            End If
        Catch

        End Try
    End Sub

    Private Sub SsoSettingPanel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' InitializeSsoUrl resolves IOnlineInfoManager through the container, and GetService
        ' returns Nothing until InitializeServices has created that container.
        Me.InitializeServices()
        Me.InitializeSsoUrl()

    End Sub

    Private Sub InitializeServices()
        Dim parentProvider As IServiceProvider = LibraryServiceProviders.GetServiceProvider("{D1ACA5EE-031C-41FD-99D4-7F83E547BEC1}")
        Me.services = New System.ComponentModel.Design.ServiceContainer(parentProvider)
    End Sub

    Private Sub InitializeSsoUrl()
        Dim ssoLoginUrl As String = Nothing
        Dim errorMessage As String = Nothing

        Dim onlineInfoManager As IOnlineInfoManager = Me.GetService(Of IOnlineInfoManager)()

        Try

            Dim ssoUrl As SsoUrl = onlineInfoManager.GetSsoUrl()

            ' There are three outcomes: no URL gives only an error text, a URL marked Available is
            ' shown with a hint, and a URL that is not Available is still shown but with a
            ' warning.
            If ssoUrl Is Nothing OrElse String.IsNullOrEmpty(ssoUrl.Url) Then
                errorMessage = "SSO login URL is not setup. Please provide the login URL in ElvaRia Online Management Portal."
            ElseIf (Not String.IsNullOrEmpty(ssoUrl.Url)) AndAlso ssoUrl.Available Then
                ssoLoginUrl = ssoUrl.Url
                errorMessage = "You can go to ElvaRia Online Management Portal to update your SSO login URL."
            Else
                ssoLoginUrl = ssoUrl.Url
                errorMessage = "SSO login URL is not available to use. Please update the URL in ElvaRia Online Management Portal."
            End If

        Catch ex As Exception
            ' Any failure, including a null IOnlineInfoManager, lands here and leaves the URL box
            ' empty.
            errorMessage = String.Format("Unable to get login URL from ElvaRia Publisher Service. Error: {0}", ex.Message)
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Unable to retrieve SSO login URL from ElvaRia Publisher Service for Options->ElvaRia Online.", "{9BDE4D54-23E4-49A6-80E6-759267BD9D73}")
        End Try

        Me.txtLoginUrl.Text = ssoLoginUrl
        Me.lblMessage.Text = errorMessage

        If Not String.IsNullOrEmpty(errorMessage) Then
            ' Set tooltip
            Me.tooltipMgr.SetToolTip(Me.lblLoginUrl, errorMessage)
            Me.tooltipMgr.SetToolTip(Me.txtLoginUrl, errorMessage)

            ' The coordinates are relative to the panel, so the tip appears just under the text
            ' box's left edge.
            Me.tooltipMgr.Show(errorMessage, Me, Me.txtLoginUrl.Left, Me.txtLoginUrl.Top + Me.txtLoginUrl.Height, DEFAULT_TOOPTIP_DURATION)
        End If

    End Sub

End Class

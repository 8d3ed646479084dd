Namespace My
    ''' <summary>
    ''' The My.Settings accessor of the service's settings.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.ElvaRia.Upload.Service.My.MySettings
            Get
                Return Global.ElvaRia.Upload.Service.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

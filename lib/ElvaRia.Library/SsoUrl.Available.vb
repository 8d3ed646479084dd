Namespace ElvaRia.Library.Components

    ''' <summary>MellaLix's SsoSettingPanel: whether the SSO login URL set on ElvaRia Online may be used (False: set but disabled).</summary>
    Partial Public Class SsoUrl
        Public Property Available As Boolean
    End Class

End Namespace

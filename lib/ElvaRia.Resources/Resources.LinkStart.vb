Imports System.Configuration

Namespace ElvaRia

    Partial Public Class Resources

        ''' <summary>The WebStart page the library server hands out (command 31) when the registry has no WebStartURL; appSettings "LinkStart", else the product site's webstart page.</summary>
        Public Shared ReadOnly Property LinkStart As String
            Get
                Return If(ConfigurationManager.AppSettings("LinkStart"), String.Format("http://{0}/webstart/", LocalWebSite))
            End Get
        End Property

    End Class

End Namespace

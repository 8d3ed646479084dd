Namespace ElvaRia.Exchange.Components

    ''' <summary>The content of the library's Exchange shared folder.</summary>
    Public Interface IExchangeContentManager
        ''' <summary>The folder that holds the Exchange items.</summary>
        ReadOnly Property ContentDirPath As String
    End Interface

    Public Class ExchangeContentManagerFactory
        ''' <summary>The manager of the Exchange folder under the library's binary data folder of this server.</summary>
        Public Shared Function CreateLocalManager(ByVal services As IServiceProvider, ByVal binaryDirPath As String) As IExchangeContentManager
            Return New LocalExchangeContentManager(System.IO.Path.Combine(If(binaryDirPath, String.Empty), "Exchange"))
        End Function

        Private Class LocalExchangeContentManager
            Implements IExchangeContentManager

            Public Sub New(ByVal contentDirPath As String)
                Me.ContentDirPath = contentDirPath
            End Sub

            Public ReadOnly Property ContentDirPath As String Implements IExchangeContentManager.ContentDirPath
        End Class
    End Class

End Namespace

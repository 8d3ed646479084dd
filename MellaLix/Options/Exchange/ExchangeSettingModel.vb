Imports System
Namespace Options.Exchange

Friend Class ExchangeSettingModel
    Public Property ConfigurationFilePath As String
    ''' <summary>
    ''' Folder for CLK files; an empty value leaves the stored path unchanged.
    ''' </summary>
    Public Property ClkFileDirPath As String
End Class

End Namespace

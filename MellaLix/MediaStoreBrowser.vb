''' <summary>
''' Subclasses the ActiveX web browser control without adding or changing any members.
''' </summary>
Public Class MediaStoreBrowser
    Inherits AxSHDocVw.AxWebBrowser 
End Class

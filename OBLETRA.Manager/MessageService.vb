' Sends text written through the MessageBoxService base to the owning MainForm's Log method; all
' other behaviour comes from the base class.
Imports ElvaRia.Components.MediaEditor
Imports System.Windows.Forms


Public Class MessageService
    Inherits MessageBoxService
    Private _owner As MainForm

    Sub New(ByVal owner As MainForm)
        MyBase.New(owner)
        If owner Is Nothing Then
            Throw New System.ArgumentNullException("owner")
        End If
        _owner = owner
    End Sub

    Public Overrides Sub WriteLine(ByVal text As String)
        _owner.Log(text)
    End Sub
End Class

' Gives thread controllers a service container, either empty or chained to a parent provider, plus
' a typed lookup of services by type.
Imports System.ComponentModel.Design
Imports ElvaRia.Upload.Components.Controller
Friend MustInherit Class CvControllerBase
    Inherits ThreadController

    Public Property Services As ServiceContainer

    Public Sub New()
        Services = New ServiceContainer
    End Sub

    Public Sub New(ByVal serviceSet As IServiceProvider)
        Services = New ServiceContainer(serviceSet)
    End Sub
    Protected Overridable Function GetService(Of T)() As T
        Dim _SvcInstance As T = Nothing
        ' Services is publicly settable and may be Nothing; the lookup then returns T's default
        ' instead of throwing, as it does for an unregistered type.
        If Services IsNot Nothing Then
            _SvcInstance = CType(Services.GetService(GetType(T)), T)
        End If
        Return _SvcInstance
    End Function

End Class

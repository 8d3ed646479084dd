''' <summary>
''' Gives each IService lifecycle hook an empty overridable body, so a derived service overrides
''' only the stages it needs and inherits no-ops for initialize, start, pause, continue, end and
''' uninitialize.
''' </summary>
Public MustInherit Class AbstractService
    Implements IService

    Public Overridable Sub Initialize() Implements IService.Initialize

    End Sub

    Public Overridable Sub OnEnd() Implements IService.OnEnd

    End Sub

    Public Overridable Sub OnPause() Implements IService.OnPause

    End Sub

    Public Overridable Sub OnStart() Implements IService.OnStart

    End Sub

    Public Overridable Sub Uninitialize() Implements IService.Uninitialize

    End Sub

    Public Overridable Sub OnContinue() Implements IService.OnContinue

    End Sub
End Class

''' <summary>
''' Implementers must supply all six members; setup and teardown are separate from the lifecycle
''' callbacks.
''' </summary>
Public Interface IService
    ' Methods
    Sub Initialize()
    Sub Uninitialize()

    Sub OnStart()
    Sub OnEnd()
    Sub OnPause()
    Sub OnContinue()
End Interface

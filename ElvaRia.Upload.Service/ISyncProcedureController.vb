' Procedure controller that also raises ProcedureAborting with CvProcedureAbortingEventArgs to
' subscribers.
Imports ElvaRia.Upload.Components.Controller

Interface ISyncProcedureController
	Inherits IProcedureController
	Event ProcedureAborting As EventHandler(Of CvProcedureAbortingEventArgs)
End Interface

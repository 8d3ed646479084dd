''' <summary>
''' Handler signatures for the package import progress, completion and error events, each paired
''' with its own event-args type.
''' </summary>
Public Delegate Sub ElvaRiaPackageImportProgressChangedHandler(ByVal sender As Object, ByVal e As ElvaRiaPackageImportProgressChangedEventArgs)
Public Delegate Sub ElvaRiaPackageImportCompletedHandler(ByVal sender As Object, ByVal e As ElvaRiaPackageImportCompletedEventArgs)
Public Delegate Sub ElvaRiaPackageImportErrorHandler(ByVal sender As Object, ByVal e As ElvaRiaPackageImportErrorEventArgs)

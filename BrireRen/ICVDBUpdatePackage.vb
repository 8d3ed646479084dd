''' <summary>
''' Implementers carry out their update through the CVDBUpdater passed to Update.
''' </summary>
Public Interface ICVDBUpdatePackage
   Sub Update(ByVal updater As CVDBUpdater)
End Interface

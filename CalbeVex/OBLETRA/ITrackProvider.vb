Namespace OBLETRA
    ''' <summary>
    ''' What TrackManager hands a writer: the Track itself, disposed when the tracked work ends.
    ''' </summary>
    Public Interface ITrackProvider
        Inherits System.IDisposable
    End Interface
End Namespace

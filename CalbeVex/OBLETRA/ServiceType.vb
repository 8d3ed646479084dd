Namespace OBLETRA

    ''' <summary>
    ''' Three service identifiers, numbered 0 to 2 in declaration order.
    ''' </summary>
    Public Enum ServiceType
        CV247RecordingService
        CV247SubtitlePostProcessingService
        CV247TSIndexingService
    End Enum

End Namespace

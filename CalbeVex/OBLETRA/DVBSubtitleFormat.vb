Namespace OBLETRA
    ''' <summary>
    ''' Three subtitle options; Teletext is 0, the default of an unset field.
    ''' </summary>
    Public Enum DVBSubtitleFormat
        Teletext
        Bitmap
        None
    End Enum
End Namespace

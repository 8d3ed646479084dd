Namespace OBLETRA
    ''' <summary>
    ''' Three country codes: AUS is 0, GBR 1 and NZL 2.
    ''' </summary>
    Public Enum SupportedCountry
        AUS
        GBR
        NZL
    End Enum
End Namespace

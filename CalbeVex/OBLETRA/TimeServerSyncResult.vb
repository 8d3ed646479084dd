Namespace OBLETRA
    ''' <summary>
    ''' Four sync outcomes; NO_SYNC_TIME_SERVER is 0, the default of an unset field.
    ''' </summary>
    Public Enum TimeServerSyncResult
        NO_SYNC_TIME_SERVER
        SYNCED_RECENTLY
        SUCCEEDED
        SYNC_ERROR
    End Enum
End Namespace

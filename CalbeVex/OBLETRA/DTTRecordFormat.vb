Namespace OBLETRA
    ''' <summary>
    ''' Two recording formats: DVRMS has value 0 and TS has value 1.
    ''' </summary>
    Public Enum DTTRecordFormat
        DVRMS
        TS
    End Enum
End Namespace

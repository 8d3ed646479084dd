Namespace OBLETRA

    ''' <summary>
    ''' Recording event kinds: Start is 0 (the default), Finish 1, TimeServerSync 2.
    ''' </summary>
    Public Enum RecordEventType
        Start
        Finish
        TimeServerSync
    End Enum

End Namespace

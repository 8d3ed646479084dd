''' <summary>
''' Merge progress states; with no explicit values they number from zero.
''' </summary>
Public Enum MergeStates
    ReadyForMerge
    MergeSuccess
    MergeFailure
End Enum

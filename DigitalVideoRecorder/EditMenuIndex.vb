Option Strict On

''' <summary>
''' Values are explicit and skip 2 and 5, which have no name here.
''' </summary>
Public Enum EditMenuIndex
    EditRecording = 0
    Delete = 1
    PreviewRecording = 3
    SaveVideoAs = 4
    AddExistingDR = 6
    Refresh = 7
    DVDRip = 8
End Enum

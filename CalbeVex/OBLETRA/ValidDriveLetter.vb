Imports CalbeVex

Namespace OBLETRA
    Public Enum ValidDriveLetter
        D
        E
        F
        G
        H
        I
    End Enum
End Namespace

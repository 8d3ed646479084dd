''' <summary>
''' Error numbers shown to the user (as "Error: -number").
''' </summary>
Public Enum CvErrors
    ' Copying a file into the library's file system failed, as for chapters (-1511).
    ClkSaveAttachFailError = 1511
End Enum

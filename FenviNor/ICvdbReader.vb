''' <summary>
''' Reader with binary and cache directory paths that loads one record's information into a
''' ClkPackage.
''' </summary>
Public Interface ICvdbReader
    Property BinaryDirPath() As String
    Property LocalCacheDirPath() As String
    Sub LoadRecordInfo(ByVal id As Integer, ByVal clkPkg As ClkPackage)
End Interface

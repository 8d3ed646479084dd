''' <summary>
''' Describes a chapter entry by record ID, own ID, title and permission.
''' </summary>
Public Interface ICvdbChapter
    Property RecordID() As Integer
    Property [ID]() As Integer
    Property Title() As String
    Property Permission() As Integer
End Interface

''' <summary>
''' What channels and episodes share: the library record ID, the title, the feed or enclosure URL
''' and the description.
''' </summary>
Friend Interface IPodcastContent
    Property ID As Integer
    Property Title As String
    Property URL As String
    Property Description As String
End Interface

''' <summary>
''' The search type
''' </summary>
''' <remarks></remarks>
Enum SearchRequests
    ''' <summary>
    ''' Values equal SVC_REQUEST_SEARCH_CMD (11) and SVC_REQUEST_SEARCH_ADVANCED_CMD (16).
    ''' </summary>
    Normal = 11 'normal search
    AdvanceSearch = 16 'advanced search
End Enum

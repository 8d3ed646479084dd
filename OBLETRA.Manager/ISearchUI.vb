''' <summary>
''' Contract for a screen that runs a search from a term and field restrictions.
''' </summary>
Public Interface ISearchUI
    Sub Search(ByVal searchterm As String, ByVal restrictions As Lucene.cvSearchFieldRestrictions)
End Interface

' Filters a set of work items by keywords across chosen text fields: title, description, chapter
' titles and resource titles. Within one field every keyword must appear, and each keyword pass
' narrows the previous one. Across fields the matches are pooled, so an item found by any selected
' field is kept. The pooled list is then sorted by title and deduplicated, so an item hit by
' several fields appears once.
Imports ElvaRia.Components.CommonFolder

Partial Public Class SearchForm
    Inherits Form
    Implements IServiceProvider

    ''' <summary>
    ''' Keywords are compared against lowercased text but are not lowercased here, so a keyword
    ''' containing capitals never matches. An empty keyword list lets every item through for each
    ''' selected field, and an empty field list returns nothing.
    ''' </summary>
    Private Function SearchWorkingItems(ByVal workingItems As IEnumerable(Of CLK), ByVal searchKeywordList As List(Of String), ByVal searchFieldList As List(Of SearchSQLConverter.CvSearchCriteria)) As IEnumerable(Of CLK)
        Dim filteredWorkingItems As New List(Of CLK)
        ' Each field block restarts from this full input rather than from the results of earlier
        ' fields.
        Dim filteredWorkingItem As IEnumerable(Of CLK) = workingItems

        If searchFieldList.Contains(SearchSQLConverter.CvSearchCriteria.Title) Then
            'Filter by title
            Dim titleMatches As IEnumerable(Of CLK) = filteredWorkingItem
            For Each searchKeyword As String In searchKeywordList
                ' Example: the keywords "intro" and "math" keep the title "Intro to Math" but drop
                ' "Intro Biology", because the second pass also needs "math".
                titleMatches = (From workItem In titleMatches Where Not String.IsNullOrEmpty(workItem.Title) AndAlso workItem.Title.ToLower.Contains(searchKeyword) Select workItem)
            Next
            ' AddRange enumerates the deferred query chain at this point.
            filteredWorkingItems.AddRange(titleMatches)
        End If
        If searchFieldList.Contains(SearchSQLConverter.CvSearchCriteria.Description) Then
            'Filter by description
            Dim descriptionMatches As IEnumerable(Of CLK) = filteredWorkingItem
            For Each searchKeyword As String In searchKeywordList
                descriptionMatches = (From workItem In descriptionMatches Where Not String.IsNullOrEmpty(workItem.Description) AndAlso workItem.Description.ToLower.Contains(searchKeyword) Select workItem)
            Next
            filteredWorkingItems.AddRange(descriptionMatches)
        End If

        If searchFieldList.Contains(SearchSQLConverter.CvSearchCriteria.ChapterTitle) Then
            'Filter by chapters
            Dim chapterMatches As IEnumerable(Of CLK) = filteredWorkingItem
            For Each searchKeyword As String In searchKeywordList
                ' Each keyword must match some chapter title, not necessarily the same one;
                ' Distinct stops an item with several matching chapters from repeating.
                chapterMatches = (From workItem In chapterMatches _
                                  Where workItem.Chapters IsNot Nothing AndAlso workItem.Chapters.Count > 0 _
                                  From workItemChapter In workItem.Chapters _
                                  Where Not String.IsNullOrEmpty(workItemChapter.Title) AndAlso workItemChapter.Title.ToLower.Contains(searchKeyword) _
                                  Select workItem Distinct)
            Next
            filteredWorkingItems.AddRange(chapterMatches)
        End If

        If searchFieldList.Contains(SearchSQLConverter.CvSearchCriteria.ResourceTitle) Then
            'Filter by resource
            Dim resourceMatches As IEnumerable(Of CLK) = filteredWorkingItem
            For Each searchKeyword As String In searchKeywordList
                ' The same rule as for chapters, applied to resource titles.
                resourceMatches = (From workItem In resourceMatches _
                                   Where workItem.Resources IsNot Nothing AndAlso workItem.Resources.Count > 0 _
                                   From workItemResource As CLKFileItem In workItem.Resources _
                                   Where Not String.IsNullOrEmpty(workItemResource.Title) AndAlso workItemResource.Title.ToLower.Contains(searchKeyword) _
                                   Select workItem Distinct)
            Next
            filteredWorkingItems.AddRange(resourceMatches)
        End If

        ' Distinct drops items found by more than one field, using CLK's equality; the identity
        ' Select changes nothing.
        Return filteredWorkingItems.OrderBy(Function(workItem) workItem.Title).Select(Function(workItem) workItem).Distinct()
    End Function

    ''' <summary>
    ''' Members take the values 0 to 4 in declared order.
    ''' </summary>
    Private Enum LibraryType
        Video
        Audio
        Image
        LearningObject
        Podcast
    End Enum
End Class

Imports System.Reflection
Imports System.Runtime.Serialization
Imports ElvaRia.Components.CommonFolder
Imports MellaLix
Imports Xunit

Public Class MellaLixSearchTests

    ' SearchForm's search helpers use no control, so they run on a form whose constructor never ran.
    Private Shared Function CallSearchForm(ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim form As Object = FormatterServices.GetUninitializedObject(GetType(SearchForm))
        Return GetType(SearchForm).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, args)
    End Function

    <Fact>
    Public Sub PhraseSplitsIntoLowercaseWordsAndQuotedPhrasesOnce()
        Dim keywords = CType(CallSearchForm("GetSearchKeywordList", "Red ""Big Cat"" dog red"), List(Of String))
        Assert.Equal({"big cat", "dog", "red"}, keywords.ToArray())
    End Sub

    <Fact>
    Public Sub WorkingItemMatchesWhenOneChosenFieldHoldsEveryKeyword()
        Dim safari As New CLK With {.Title = "Big Cat Safari"}
        Dim show As New CLK With {.Title = "Dogs", .Description = "a big cat show"}
        Dim split As New CLK With {.Title = "Big dog", .Description = "one cat"}
        Dim fields As New List(Of SearchSQLConverter.CvSearchCriteria) From {SearchSQLConverter.CvSearchCriteria.Title, SearchSQLConverter.CvSearchCriteria.Description}
        Dim found = CType(CallSearchForm("SearchWorkingItems", New CLK() {split, show, safari}, New List(Of String) From {"big", "cat"}, fields), IEnumerable(Of CLK))
        Assert.Equal({safari, show}, found.ToArray())
    End Sub

    <Fact>
    Public Sub CriteriaBecomesLikeGroupsJoinedToTheChosenTable()
        Dim converter As New SearchSQLConverter
        Dim fields As New ArrayList From {SearchSQLConverter.CvSearchCriteria.ChapterTitle, SearchSQLConverter.CvSearchCriteria.Title}
        Assert.Equal("SELECT DISTINCT(CV_Videos.ID) as ABC, CV_Videos.*, CV_Categories.CategoryTitle FROM CV_Videos, CV_AudioChapters, CV_Categories " &
                     "WHERE CV_Videos.ID = CV_AudioChapters.AudioID AND CV_Videos.CategoryID = CV_Categories.ID " &
                     "AND ((CV_AudioChapters.ChapterTitle LIKE '%owl%' AND CV_AudioChapters.ChapterTitle LIKE '%s%' )  OR (CV_Videos.VideoTitle LIKE '%owl%' AND CV_Videos.VideoTitle LIKE '%s%' ))",
                     converter.GenerateSqlStatement("owl's", fields, SearchSQLConverter.CvTables.AudioChapters))
        ' A field the table does not hold gives no statement.
        Assert.Equal("", converter.GenerateSqlStatement("owl", New ArrayList From {SearchSQLConverter.CvSearchCriteria.ResourceTitle}, SearchSQLConverter.CvTables.Videos))
    End Sub

End Class

Imports Xunit

Public Class ElvaRiaResourcesTests

    <Fact>
    Public Sub StoredAudienceSumReadsBackAsItsRange()
        ' The edit forms store From.AudienceIndex + To.AudienceIndex; the detail panes show it as a range.
        Dim levels = ElvaRia.Resources.GetAudienceLevelInfo(ElvaRia.Level.RangePosition.Minimum)
        Dim stored As Integer = levels(1).AudienceIndex + levels(3).AudienceIndex
        Assert.Equal({levels(1), levels(3)}, ElvaRia.Resources.GetAudienceRange(stored).ToArray())
        Assert.Equal(levels(1).Title & " - " & levels(3).Title, ElvaRia.AudienceLevelUtils.AudienceStringByIntended(stored))
        Assert.Equal(String.Empty, ElvaRia.AudienceLevelUtils.AudienceStringByIntended(0))
    End Sub

    <Fact>
    Public Sub RatingIdSelectsItsListPositionAndTitle()
        ' EditVideoAdvancedForm selects rating ID n at list position n-1.
        Dim ratings = ElvaRia.Resources.GetRatingsInfo()
        For index As Integer = 0 To ratings.Count - 1
            Assert.Equal(index + 1, ratings(index).ID)
            Assert.Equal(ratings(index).Title, ElvaRia.RatingUtils.RatingStringByID(index + 1))
        Next
        Assert.Equal("PG", ElvaRia.RatingUtils.RatingStringByID(3))
        Assert.Equal(String.Empty, ElvaRia.RatingUtils.RatingStringByID(0))
    End Sub

    <Fact>
    Public Sub OnlineLinkCarriesTheTrackingCodeBack()
        Dim link As String = ElvaRia.OnlineLinkUtil.GetOnlineLink("Ab12Cd")
        Assert.Equal("Ab12Cd", ElvaRia.OnlineLinkUtil.GetTrackingCode(link))
    End Sub

End Class

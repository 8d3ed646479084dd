''' <summary>
''' A ranking of library records over all users, with the users grouped by the records they share
''' (023's usage manager fills it from 044's record rankings).
''' </summary>
Public Class CvRankingInfoSet
    Public Property AffinityGroups As IEnumerable(Of CvAffinityGroup)
    Public Property OverallRankingList As List(Of CvRecordAccessCountInfo)
End Class
Public Class CvAffinityGroup
    Public Property Members As IEnumerable(Of CvAffinityGroupMember)
End Class
Public Class CvAffinityGroupMember
    Public Property Elements As IEnumerable(Of CvRecordAccessCountInfo)
    Public Property Rank As Double
End Class

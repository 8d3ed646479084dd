Imports System.Runtime.CompilerServices

Namespace Global.Utility
    Public Module EnumerableStatistics
        <Extension()>
        Public Function Median(ByVal values As IEnumerable(Of Double)) As Double
            Dim sorted = values.OrderBy(Function(v) v).ToList()
            If sorted.Count = 0 Then Return 0
            Dim middle As Integer = sorted.Count \ 2
            Return If(sorted.Count Mod 2 = 1, sorted(middle), (sorted(middle - 1) + sorted(middle)) / 2)
        End Function
    End Module
End Namespace

Namespace Global.Utility.Grouping
    ''' <summary>
    ''' Groups sources (e.g. users' rankings) that share element keys (e.g. record IDs) into affinity
    ''' groups; each group has one member per key, holding that key's elements from the group's
    ''' sources. An element's key is its first public property of type TKey; a source's elements
    ''' are its Elements, a member's Elements and a group's Members are set.
    ''' </summary>
    Public Class AffinityGroupMaker
        Public Shared Function Group(Of TKey, TElement, TSource, TMember As New, TGroup As New)(ByVal sources As IEnumerable(Of TSource)) As IEnumerable(Of TGroup)
            Dim keyProperty = GetType(TElement).GetProperties().First(Function(p) p.PropertyType Is GetType(TKey))
            Dim sourceList = sources.ToList()
            Dim elementsOf = sourceList.Select(Function(src) CType(CObj(src).Elements, IEnumerable(Of TElement)).ToList()).ToList()
            Dim groupOf(sourceList.Count - 1) As Integer
            For i As Integer = 0 To groupOf.Length - 1
                groupOf(i) = i
            Next
            Dim find As Func(Of Integer, Integer) = Function(i)
                                                        While groupOf(i) <> i
                                                            i = groupOf(i)
                                                        End While
                                                        Return i
                                                    End Function
            Dim firstSourceOfKey As New Dictionary(Of TKey, Integer)
            For i As Integer = 0 To sourceList.Count - 1
                For Each element In elementsOf(i)
                    Dim key = CType(keyProperty.GetValue(element), TKey)
                    If firstSourceOfKey.ContainsKey(key) Then
                        groupOf(find(i)) = find(firstSourceOfKey(key))
                    Else
                        firstSourceOfKey.Add(key, i)
                    End If
                Next
            Next
            Dim result As New List(Of TGroup)
            For Each groupSources In Enumerable.Range(0, sourceList.Count).GroupBy(Function(i) find(i))
                Dim members As New List(Of TMember)
                For Each keyElements In groupSources.SelectMany(Function(i) elementsOf(i)).GroupBy(Function(e) CType(keyProperty.GetValue(e), TKey))
                    Dim member As New TMember
                    CObj(member).Elements = keyElements.ToList()
                    members.Add(member)
                Next
                Dim affinityGroup As New TGroup
                CObj(affinityGroup).Members = members
                result.Add(affinityGroup)
            Next
            Return result
        End Function
    End Class
End Namespace

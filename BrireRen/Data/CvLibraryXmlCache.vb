Imports System.IO

Namespace Data

    ''' <summary>
    ''' Replies of the data commands exactly as SyncServer sends them (the DataSet's XML, XOR-chained
    ''' by SyncServer.Encrypt), kept per command, item, permission, user and search terms until the
    ''' library data source changes (CleanCacheData).
    ''' </summary>
    Friend Class CvLibraryXmlCache

        Private Shared ReadOnly cachedData As New Dictionary(Of String, CvCachedXmlData)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly cacheLock As New Object()

        Public Shared Function GetCachedLibraryXml(ByVal cmd As Integer, ByVal itemId As String, ByVal permission As Integer) As Byte()
            Return GetData(GetKey(cmd, itemId, permission))
        End Function

        Public Shared Sub SetCachedLibraryXml(ByVal cmd As Integer, ByVal itemId As String, ByVal permission As Integer, ByVal destDsLib As DataSet)
            SetData(GetKey(cmd, itemId, permission), destDsLib)
        End Sub

        Public Shared Function GetCachedSearchXml(ByVal cmd As Integer, ByVal permission As Integer, ByVal keywords As List(Of String), ByVal fields As List(Of Search.CvSearchFields)) As Byte()
            Return GetData(GetSearchKey(cmd, permission, Nothing, keywords, fields))
        End Function

        Public Shared Sub SetCachedSearchXml(ByVal cmd As Integer, ByVal permission As Integer, ByVal keywords As List(Of String), ByVal fields As List(Of Search.CvSearchFields), ByVal destDsLib As DataSet)
            SetData(GetSearchKey(cmd, permission, Nothing, keywords, fields), destDsLib)
        End Sub

        Public Shared Function GetIndexSearchXml(ByVal cmd As Integer, ByVal permission As Integer, ByVal keywords As List(Of String), ByVal fields As List(Of Search.CvSearchFields)) As Byte()
            Return GetData(GetSearchKey(cmd, permission, Nothing, keywords, fields))
        End Function

        ''' <summary>
        ''' With ranking on the results are ordered for the user, so each user has entries of his own.
        ''' </summary>
        Public Shared Function GetIndexSearchXml(ByVal cmd As Integer, ByVal permission As Integer, ByVal username As String, ByVal keywords As List(Of String), ByVal fields As List(Of Search.CvSearchFields)) As Byte()
            Return GetData(GetSearchKey(cmd, permission, username, keywords, fields))
        End Function

        Public Shared Sub SetIndexSearchXml(ByVal cmd As Integer, ByVal permission As Integer, ByVal keywords As List(Of String), ByVal fields As List(Of Search.CvSearchFields), ByVal destDsLib As DataSet)
            SetData(GetSearchKey(cmd, permission, Nothing, keywords, fields), destDsLib)
        End Sub

        Public Shared Sub SetIndexSearchXml(ByVal cmd As Integer, ByVal permission As Integer, ByVal username As String, ByVal keywords As List(Of String), ByVal fields As List(Of Search.CvSearchFields), ByVal destDsLib As DataSet)
            SetData(GetSearchKey(cmd, permission, username, keywords, fields), destDsLib)
        End Sub

        Public Shared Sub CleanCacheData()
            SyncLock cacheLock
                cachedData.Clear()
            End SyncLock
        End Sub

        Private Shared Function GetKey(ByVal cmd As Integer, ByVal itemId As String, ByVal permission As Integer) As String
            Return String.Format("{0}_{1}_{2}.xml", cmd, itemId, permission)
        End Function

        Private Shared Function GetSearchKey(ByVal cmd As Integer, ByVal permission As Integer, ByVal username As String, ByVal keywords As List(Of String), ByVal fields As List(Of Search.CvSearchFields)) As String
            Dim fieldValue As Integer = 0
            For Each field In fields
                fieldValue = fieldValue Or field
            Next
            Return String.Format("{0}_{1}_{2}_{3}_{4}.xml", cmd, permission, username, fieldValue, String.Join("+", keywords.Select(Function(k) k.ToLower())))
        End Function

        Private Shared Function GetData(ByVal key As String) As Byte()
            SyncLock cacheLock
                Dim entry As CvCachedXmlData = Nothing
                If cachedData.TryGetValue(key, entry) Then
                    entry.LastAccessTime = DateTime.Now
                    Return entry.Data
                End If
            End SyncLock
            Return Nothing
        End Function

        Private Shared Sub SetData(ByVal key As String, ByVal destDsLib As DataSet)
            Using stream As New MemoryStream()
                destDsLib.WriteXml(stream)
                Dim entry As New CvCachedXmlData With {.FilePath = key, .LastAccessTime = DateTime.Now, .Data = SyncServer.Encrypt(stream.ToArray())}
                SyncLock cacheLock
                    cachedData(key) = entry
                End SyncLock
            End Using
        End Sub

    End Class

End Namespace

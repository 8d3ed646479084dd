Imports System.IO
Imports LiteDB

Namespace ElvaRia.Publisher.LiteDataStore

    ''' <summary>
    ''' The publisher's small data store of a shared-folder item: a LiteDB file (CvLiteDataStore.db)
    ''' in the item's folder whose "assets" collection holds the item's assets by asset ID.
    ''' </summary>
    Public Class CvLiteDataStore
        Public Const FileName As String = "CvLiteDataStore.db"
        Public Const AssetCollectionName As String = "assets"

        Private ReadOnly filePath As String

        Public Sub New(ByVal folderPath As String)
            filePath = Path.Combine(folderPath, FileName)
        End Sub

        ''' <summary>Removes the asset; False when the store or the asset is not there.</summary>
        Public Function DeleteAsset(ByVal assetId As ULong) As Boolean
            If Not File.Exists(filePath) Then Return False
            Using db As New LiteDatabase(New ConnectionString With {.Filename = filePath, .Connection = ConnectionType.Shared})
                Return db.GetCollection(AssetCollectionName).Delete(New BsonValue(CLng(assetId)))
            End Using
        End Function
    End Class

End Namespace

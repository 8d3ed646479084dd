Imports System.IO
Imports LiteDB
Imports ElvaRia.Upload.Components.DataStore.Models

Namespace ElvaRia.Upload.Components.DataStore.Models

    ''' <summary>
    ''' Which part of the service owns the stored values; each context is its own collection.
    ''' </summary>
    Public Enum DataStoreContext As Integer
        Home = 0
        SyncProcess = 1
    End Enum

    ''' <summary>
    ''' The last library structure stamp sent to the Home service.
    ''' </summary>
    Public Class StructureSyncMetadata
        Public Const StructureSyncKey As String = "StructureSync"
        Public Property Checksum As String
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.DataStore

    ''' <summary>
    ''' Named values kept across runs.
    ''' </summary>
    Public Interface IDataStore
        Function [Get](Of T)(ByVal key As String) As T
        Sub [Set](Of T)(ByVal key As String, ByVal value As T)
    End Interface

    Public Interface ILiteDbRepositoryFactory
        Function CreateDatabase() As LiteDatabase
    End Interface

    ''' <summary>
    ''' Opens the LiteDB file &lt;directory&gt;\&lt;file name&gt; (shared connection, so several
    ''' stores of the process can use it).
    ''' </summary>
    Public Class LiteDbRepositoryFactory
        Implements ILiteDbRepositoryFactory

        Private ReadOnly connectionString As ConnectionString

        Public Sub New(ByVal directoryPath As String, ByVal fileName As String)
            connectionString = New ConnectionString() With {.Filename = Path.Combine(directoryPath, fileName), .Connection = ConnectionType.Shared}
        End Sub

        Public Function CreateDatabase() As LiteDatabase Implements ILiteDbRepositoryFactory.CreateDatabase
            Return New LiteDatabase(connectionString)
        End Function
    End Class

    ''' <summary>
    ''' IDataStore over one LiteDB collection per context: documents {_id: key, Value: value}.
    ''' </summary>
    Public Class LiteDbDataStore
        Implements IDataStore

        Private ReadOnly factory As ILiteDbRepositoryFactory
        Private ReadOnly collectionName As String

        Public Sub New(ByVal factory As ILiteDbRepositoryFactory, ByVal context As DataStoreContext)
            Me.factory = factory
            collectionName = context.ToString()
        End Sub

        Public Function [Get](Of T)(ByVal key As String) As T Implements IDataStore.Get
            Using db = factory.CreateDatabase()
                Dim doc = db.GetCollection(collectionName).FindById(key)
                If doc Is Nothing Then Return Nothing
                Return BsonMapper.Global.Deserialize(Of T)(doc("Value"))
            End Using
        End Function

        Public Sub [Set](Of T)(ByVal key As String, ByVal value As T) Implements IDataStore.Set
            Using db = factory.CreateDatabase()
                Dim doc As New BsonDocument()
                doc("_id") = key
                doc("Value") = BsonMapper.Global.Serialize(Of T)(value)
                db.GetCollection(collectionName).Upsert(doc)
            End Using
        End Sub
    End Class

End Namespace

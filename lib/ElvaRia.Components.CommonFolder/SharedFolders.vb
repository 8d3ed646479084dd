Imports System.IO

Namespace ElvaRia.Components.CommonFolder

    ''' <summary>
    ''' One of the library share's shared (working) folders. The library tree keeps the folder
    ''' itself as its node's Tag and reads the folder's number from it with CInt (IConvertible).
    ''' </summary>
    Public MustInherit Class SharedFolder
        Implements IFolder, IConvertible

        Protected MustOverride ReadOnly Property FolderId As Integer
        Protected MustOverride ReadOnly Property FolderName As String
        ''' <summary>The folder below the share's "Shared" directory.</summary>
        Protected MustOverride ReadOnly Property FolderPath As String

        Public ReadOnly Property Id As Integer
            Get
                Return FolderId
            End Get
        End Property

        Private ReadOnly Property IFolder_Name As String Implements IFolder.Name
            Get
                Return FolderName
            End Get
        End Property

        Private ReadOnly Property IFolder_Path As String Implements IFolder.Path
            Get
                Return FolderPath
            End Get
        End Property

        Public Overridable ReadOnly Property IsEnabled As Boolean Implements IFolder.IsEnabled
            Get
                Return True
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return FolderName
        End Function

#Region "IConvertible (the folder number)"
        ' Int32, so Visual Basic's CInt(Object) reads the number through ToInt32.
        Private Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
            Return TypeCode.Int32
        End Function
        Private Function ToInt32(provider As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return FolderId
        End Function
        Private Function ToInt64(provider As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return FolderId
        End Function
        Private Function ToInt16(provider As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return CShort(FolderId)
        End Function
        Private Function ToDouble(provider As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return FolderId
        End Function
        Private Function ToDecimal(provider As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return FolderId
        End Function
        Private Function ToSingle(provider As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return FolderId
        End Function
        Private Function IConvertible_ToString(provider As IFormatProvider) As String Implements IConvertible.ToString
            Return FolderName
        End Function
        Private Function ToBoolean(provider As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            Throw New InvalidCastException()
        End Function
        Private Function ToByte(provider As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return CByte(FolderId)
        End Function
        Private Function ToChar(provider As IFormatProvider) As Char Implements IConvertible.ToChar
            Throw New InvalidCastException()
        End Function
        Private Function ToDateTime(provider As IFormatProvider) As Date Implements IConvertible.ToDateTime
            Throw New InvalidCastException()
        End Function
        Private Function ToSByte(provider As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return CSByte(FolderId)
        End Function
        Private Function ToUInt16(provider As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return CUShort(FolderId)
        End Function
        Private Function ToUInt32(provider As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return CUInt(FolderId)
        End Function
        Private Function ToUInt64(provider As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return CULng(FolderId)
        End Function
        Private Function ToType(conversionType As Type, provider As IFormatProvider) As Object Implements IConvertible.ToType
            Return Convert.ChangeType(FolderId, conversionType, provider)
        End Function
#End Region

    End Class

    ''' <summary>The node above all shared folders (number 0, no folder of its own).</summary>
    Public NotInheritable Class RootFolder
        Inherits SharedFolder
        Public Shared ReadOnly Instance As New RootFolder()
        Private Sub New()
        End Sub
        Protected Overrides ReadOnly Property FolderId As Integer = 0
        Protected Overrides ReadOnly Property FolderName As String = "Shared Folders"
        Protected Overrides ReadOnly Property FolderPath As String = String.Empty
        Public ReadOnly Property Name As String
            Get
                Return FolderName
            End Get
        End Property
    End Class

    Public NotInheritable Class _247Folder
        Inherits SharedFolder
        Public Shared ReadOnly Instance As New _247Folder()
        Private Sub New()
        End Sub
        Protected Overrides ReadOnly Property FolderId As Integer = 1
        Protected Overrides ReadOnly Property FolderName As String = "24-7 Recordings"
        Protected Overrides ReadOnly Property FolderPath As String = "24-7"
    End Class

    Public NotInheritable Class ExchangeFolder
        Inherits SharedFolder
        Public Shared ReadOnly Instance As New ExchangeFolder()
        Private Sub New()
        End Sub
        Protected Overrides ReadOnly Property FolderId As Integer = 2
        Protected Overrides ReadOnly Property FolderName As String = "Exchange"
        Protected Overrides ReadOnly Property FolderPath As String = "Exchange"
    End Class

    Public NotInheritable Class WorkspaceFolder
        Inherits SharedFolder
        Public Shared ReadOnly Instance As New WorkspaceFolder()
        Private Sub New()
        End Sub
        Protected Overrides ReadOnly Property FolderId As Integer = 3
        Protected Overrides ReadOnly Property FolderName As String = "Workspace"
        Protected Overrides ReadOnly Property FolderPath As String = "Workspace"
    End Class

    Public NotInheritable Class DVRFolder
        Inherits SharedFolder
        Public Shared ReadOnly Instance As New DVRFolder()
        Private Sub New()
        End Sub
        Protected Overrides ReadOnly Property FolderId As Integer = 4
        Protected Overrides ReadOnly Property FolderName As String = "DVR Recordings"
        Protected Overrides ReadOnly Property FolderPath As String = "DVR"
    End Class

    Partial Public NotInheritable Class MediaStoreFolder
        Inherits SharedFolder
        Protected Overrides ReadOnly Property FolderId As Integer = 5
        Protected Overrides ReadOnly Property FolderName As String = "Media Store"
        Protected Overrides ReadOnly Property FolderPath As String
            Get
                Return Path
            End Get
        End Property
    End Class

    ''' <summary>The Media Store's sub folder of downloaded items that are still to be merged.</summary>
    Public NotInheritable Class MediaStoreSubFolder
        Inherits SharedFolder
        Public Shared ReadOnly Instance As New MediaStoreSubFolder()
        Private Sub New()
        End Sub
        Protected Overrides ReadOnly Property FolderId As Integer = 6
        Protected Overrides ReadOnly Property FolderName As String = "Media Store Downloads"
        Protected Overrides ReadOnly Property FolderPath As String = "MediaStore\Downloads"
    End Class

    ''' <summary>
    ''' Tells the library window when a package appears in one of the shared folders below
    ''' SharedDirPath (the share's "Shared" directory): its catalogue "&lt;name&gt;.xml" (CLK.Save) beside
    ''' the folder "&lt;name&gt;" of its files, as the writers save them. Added carries the folder's
    ''' number and the catalogue's path relative to that folder.
    ''' </summary>
    Public NotInheritable Class RemoteService
        Public Shared ReadOnly Instance As New RemoteService()

        Public Event Added As EventHandler(Of CLKAddedEventArgs)

        Private watcher As FileSystemWatcher
        Private ReadOnly folders As SharedFolder() = {_247Folder.Instance, ExchangeFolder.Instance, WorkspaceFolder.Instance, DVRFolder.Instance, MediaStoreFolder.Instance}

        Private Sub New()
        End Sub

        Public Property SharedDirPath As String

        ''' <summary>True for a package's catalogue: an XML file with the folder of its files beside it, of the same name.</summary>
        Public Shared Function IsCatalogue(ByVal xmlPath As String) As Boolean
            Return Directory.Exists(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(xmlPath), System.IO.Path.GetFileNameWithoutExtension(xmlPath)))
        End Function

        Public Sub InitializeService()
            UninitializeService()
            If String.IsNullOrEmpty(SharedDirPath) OrElse Not Directory.Exists(SharedDirPath) Then Return
            watcher = New FileSystemWatcher(SharedDirPath, "*.xml") With {.IncludeSubdirectories = True}
            AddHandler watcher.Created, AddressOf OnCreated
            watcher.EnableRaisingEvents = True
        End Sub

        Public Sub UninitializeService()
            If watcher Is Nothing Then Return
            watcher.EnableRaisingEvents = False
            watcher.Dispose()
            watcher = Nothing
        End Sub

        Private Sub OnCreated(ByVal sender As Object, ByVal e As FileSystemEventArgs)
            If Not IsCatalogue(e.FullPath) Then Return
            ' The writer is still saving the catalogue it just created: wait until it reads whole.
            For attempt As Integer = 1 To 50
                Try
                    System.Xml.Linq.XDocument.Load(e.FullPath)
                    Exit For
                Catch ex As Exception When TypeOf ex Is System.Xml.XmlException OrElse TypeOf ex Is IOException
                    Threading.Thread.Sleep(100)
                End Try
            Next
            Dim relative As String = e.FullPath.Substring(SharedDirPath.TrimEnd(System.IO.Path.DirectorySeparatorChar).Length).TrimStart(System.IO.Path.DirectorySeparatorChar)
            For Each folder In folders.OrderByDescending(Function(f) DirectCast(f, IFolder).Path.Length)
                Dim folderPath As String = DirectCast(folder, IFolder).Path
                If relative.StartsWith(folderPath & System.IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
                    RaiseEvent Added(Me, New CLKAddedEventArgs(folder.Id, relative.Substring(folderPath.Length + 1)))
                    Return
                End If
            Next
        End Sub
    End Class

End Namespace

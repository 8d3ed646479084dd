' Stand-in for the ComponentOne C1.C1Zip component (C1ZipFile, C1ZipEntryCollection, C1ZipEntry):
' only the members the product calls, handing on to System.IO.Compression.
Imports System.IO
Imports System.IO.Compression

Namespace C1.C1Zip

    Public Class C1ZipFile

        Private _archive As ZipArchive
        Private _entries As C1ZipEntryCollection

        ''' <summary>
        ''' Opens an existing zip file for reading its entries.
        ''' </summary>
        Public Sub Open(ByVal fileName As String)
            _archive = ZipFile.OpenRead(fileName)
            _entries = New C1ZipEntryCollection(_archive)
        End Sub

        Public ReadOnly Property Entries() As C1ZipEntryCollection
            Get
                Return _entries
            End Get
        End Property

    End Class

    Public Class C1ZipEntryCollection
        Implements IEnumerable

        Private ReadOnly _archive As ZipArchive

        Friend Sub New(ByVal archive As ZipArchive)
            _archive = archive
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _archive.Entries.Select(Function(e) New C1ZipEntry(e)).GetEnumerator()
        End Function

        ''' <summary>
        ''' Writes the entry of that name to destFileName, replacing an existing file.
        ''' </summary>
        Public Sub Extract(ByVal entryName As String, ByVal destFileName As String)
            Dim entry As ZipArchiveEntry = _archive.GetEntry(entryName)
            If entry Is Nothing Then
                Throw New ArgumentException("The zip file has no entry " & entryName & ".", "entryName")
            End If
            entry.ExtractToFile(destFileName, True)
        End Sub

    End Class

    Public Class C1ZipEntry

        Private ReadOnly _entry As ZipArchiveEntry

        Friend Sub New(ByVal entry As ZipArchiveEntry)
            _entry = entry
        End Sub

        ''' <summary>
        ''' The entry's path inside the zip, with "/" separators.
        ''' </summary>
        Public ReadOnly Property FileName() As String
            Get
                Return _entry.FullName
            End Get
        End Property

        Public ReadOnly Property SizeCompressed() As Long
            Get
                Return _entry.CompressedLength
            End Get
        End Property

    End Class

End Namespace

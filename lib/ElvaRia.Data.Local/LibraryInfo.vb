Namespace ElvaRia.Data.Local

    ''' <summary>
    ''' Where the library keeps its data, read once from the library registry key through CvNetEx;
    ''' each value may be set (e.g. after relocating). BinaryDirPath ends with "\".
    ''' </summary>
    Public Class LibraryInfo
        Private Shared _binaryDirPath As String
        Private Shared _databaseFilePath As String
        Private Shared _localCacheDirPath As String

        Public Shared Property BinaryDirPath As String
            Get
                If _binaryDirPath Is Nothing Then
                    Using net As New FenviNor.CvNetEx
                        Dim value As String = net.GetLibraryServerDataPath()
                        _binaryDirPath = If(String.IsNullOrEmpty(value) OrElse value.EndsWith("\") OrElse value.EndsWith("/"), value, value & "\")
                    End Using
                End If
                Return _binaryDirPath
            End Get
            Set(ByVal value As String)
                _binaryDirPath = value
            End Set
        End Property

        Public Shared Property DatabaseFilePath As String
            Get
                If _databaseFilePath Is Nothing Then
                    Using net As New FenviNor.CvNetEx
                        _databaseFilePath = net.GetLibraryServerDatabasePath()
                    End Using
                End If
                Return _databaseFilePath
            End Get
            Set(ByVal value As String)
                _databaseFilePath = value
            End Set
        End Property

        Public Shared Property LocalCacheDirPath As String
            Get
                If _localCacheDirPath Is Nothing Then
                    Using net As New FenviNor.CvNetEx
                        _localCacheDirPath = net.GetLibraryServerLocalCachePath()
                    End Using
                End If
                Return _localCacheDirPath
            End Get
            Set(ByVal value As String)
                _localCacheDirPath = value
            End Set
        End Property
    End Class

End Namespace

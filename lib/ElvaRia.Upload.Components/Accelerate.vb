Imports System.IO
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Database

Namespace ElvaRia.Upload.Accelerate

    ''' <summary>
    ''' Where the accelerator library writes its log lines.
    ''' </summary>
    Public Interface ILogWriter
        Sub WriteError(ByVal ex As Exception, ByVal message As String, ByVal traceCode As String)
        Sub WriteLine(ByVal format As String, ByVal ParamArray args() As Object)
    End Interface

    ''' <summary>
    ''' Stores converted media in the local cache.
    ''' </summary>
    Public Interface ICacheDataManager
        Sub SaveCacheData(ByVal source As Stream, ByVal length As Long, ByVal id As Guid, ByVal location As DataLocations)
    End Interface

End Namespace

Namespace ElvaRia.Upload.Accelerate.Services.Controllers

    Public Class CacheDataManagerFactory
        Public Shared Function CreateLocalCacheDataManager(ByVal provider As IServiceProvider, ByVal cacheDirPath As String) As ICacheDataManager
            Return New LocalCacheDataManager(provider, cacheDirPath)
        End Function
    End Class

    ''' <summary>
    ''' Copies media into the cache file of its checksum and location (FilePathFinder's path),
    ''' through a temporary file so a half-written copy never stands under the final name.
    ''' </summary>
    Friend Class LocalCacheDataManager
        Implements ICacheDataManager

        Private ReadOnly services As IServiceProvider
        Private ReadOnly cacheDirPath As String

        Public Sub New(ByVal provider As IServiceProvider, ByVal cacheDirPath As String)
            services = provider
            Me.cacheDirPath = cacheDirPath
        End Sub

        Public Sub SaveCacheData(ByVal source As Stream, ByVal length As Long, ByVal id As Guid, ByVal location As DataLocations) Implements ICacheDataManager.SaveCacheData
            Dim target = Components.Data.FilePathFinder.GetCachedFilePath(cacheDirPath, id.ToString("N").ToUpperInvariant(), location)
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            Dim temp = target & ".tmp"
            Using output = File.Create(temp)
                Dim buffer(81919) As Byte
                Dim remaining = length
                While remaining > 0
                    Dim read = source.Read(buffer, 0, CInt(Math.Min(buffer.Length, remaining)))
                    If read <= 0 Then Throw New EndOfStreamException("The source ended before its stated length.")
                    output.Write(buffer, 0, read)
                    remaining -= read
                End While
            End Using
            If File.Exists(target) Then File.Delete(target)
            File.Move(temp, target)
            services.GetService(Of ILogWriter)()?.WriteLine("Cached {0} for {1}.", id, location)
        End Sub
    End Class

End Namespace

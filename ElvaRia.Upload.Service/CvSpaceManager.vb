' Reports the free bytes on the drive holding the sync cache and on the drive holding the temp
' directory. Each path is reduced to a drive root, which is then queried through WMI's
' Win32_LogicalDisk. Any failure comes back as -1, and it is logged when an exception caused it.
' Dispose does nothing.
Imports System.IO
Imports System.Management
Imports ElvaRia.Upload.Service.Log

Class CvSpaceManager
    Implements IDisposable

    Public Sub New()

    End Sub

    ' IDisposable
    Protected Sub Dispose(ByVal disposing As Boolean)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    Public Function GetFreeCacheSpace() As Long
        Dim strDriverRoot As String = String.Empty
        Dim syncLibraryInfo = CvSyncState.LibraryInfo

        Try
            strDriverRoot = Path.GetPathRoot(syncLibraryInfo.LocalCacheDataPath)
            ' Path.GetPathRoot yields a root such as D:\ while WMI's DeviceID has the form D:, so
            ' the trailing separator is trimmed.
            strDriverRoot = strDriverRoot.TrimEnd(Path.DirectorySeparatorChar)
            Return GetFreeSpace(strDriverRoot)
        Catch ex As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurred while checking how much space left in cache drive.", "{4D1F6D4C-9EFE-4ecd-B7BB-442F0908323D}")
            Return -1
        End Try
    End Function

    Public Function GetFreeTempSpace() As Long
        Dim strDriverRoot As String = Nothing

        Try
            strDriverRoot = Path.GetPathRoot(Path.GetTempPath)
            strDriverRoot = strDriverRoot.TrimEnd(Path.DirectorySeparatorChar)
            Return GetFreeSpace(strDriverRoot)
        Catch ex As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurred while checking how much space left in temp drive.", "{DE907393-BF5F-4612-9435-9F0749E0A573}")
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' A network share root begins with a separator, fails this check and yields -1 without any WMI
    ''' query.
    ''' </summary>
    Private Function IsValidDriveRoot(ByVal driverRoot As String) As Boolean
        If String.IsNullOrEmpty(driverRoot) = False Then
            Return Char.IsLetter(driverRoot, 0)
        End If

        Return False
    End Function

    Private Function GetFreeSpace(ByVal driverRoot As String) As Long
        Try
            If IsValidDriveRoot(driverRoot) Then
                Using mDisk As New ManagementObject(String.Format("win32_logicaldisk.deviceid='{0}'", driverRoot))

                    mDisk.Get()

                    ' FreeSpace is converted to text and then implicitly to Long; a missing value
                    ' becomes an empty string, whose conversion throws and ends as -1.
                    Return Convert.ToString(mDisk("FreeSpace"))
                End Using
            Else
                Return -1
            End If
        Catch ex As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, String.Format("Error occurred while trying to get the free space from {0}.", driverRoot), "{2D47FFA3-33FE-44e7-A920-A684A1224AEF}")
            Return -1
        End Try
    End Function

End Class

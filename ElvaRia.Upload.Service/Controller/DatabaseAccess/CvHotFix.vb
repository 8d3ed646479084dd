Imports System.IO
Imports FenviNor
Imports ElvaRia.Upload.Service.Log

Namespace Controller.DatabaseAccess
    ''' <summary>
    ''' Repairs chapter checksums that an earlier version stored wrongly: a checksum that is
    ''' empty, not 32 hexadecimal digits, or the MD5 of an empty file is recalculated from the
    ''' chapter file. IsInBadChecksumList tells converters to skip such chapters.
    ''' </summary>
    Friend Class CvHotFix
        Implements IDisposable

        ''' <summary>MD5 of zero bytes: what a chapter whose file was missing was given.</summary>
        Private Const EMPTY_FILE_CHECKSUM As String = "D41D8CD98F00B204E9800998ECF8427E"

        ''' <summary>
        ''' The database is opened by the hot fix itself, so a database that cannot be opened is
        ''' one of the failures it logs.
        ''' </summary>
        Public Sub New(ByVal parentProvider As IServiceProvider)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Public Function IsInBadChecksumList(ByVal checksum As String) As Boolean
            If String.IsNullOrEmpty(checksum) Then Return True
            If checksum.Equals(EMPTY_FILE_CHECKSUM, StringComparison.OrdinalIgnoreCase) Then Return True
            Return Not System.Text.RegularExpressions.Regex.IsMatch(checksum, "^[0-9A-Fa-f]{32}$")
        End Function

        ''' <summary>
        ''' Runs every hot fix of this version.
        ''' </summary>
        Public Sub ProcessHotFix()
            ProcessChecksumHotFix()
        End Sub

        ''' <summary>
        ''' Recalculates bad chapter checksums. Failures are logged: the service goes on with the
        ''' data as it is.
        ''' </summary>
        Public Sub ProcessChecksumHotFix()
            Try
                Dim libInfo = CvSyncState.LibraryInfo
                Using hdlDbConn As New FenviNor.Database() With {.IsReadOnly = False, .DataSource = libInfo.DatabasePath}, ds As New ElvaRiaVideo()
                    ds.EnforceConstraints = False
                    hdlDbConn.Fill(ds, ds.CV_VideoChapters.TableName, "SELECT * FROM CV_VideoChapters")
                    Dim fixedCount As Integer = 0
                    Using calculator As New CvCalculator()
                        For Each chapter In ds.CV_VideoChapters.Where(Function(c) IsInBadChecksumList(c.Checksum))
                            Dim filePath = Path.Combine(libInfo.BinaryDataPath, "Files\", String.Format("{0}{1}", chapter.ID, chapter.FileExtension))
                            If Not File.Exists(filePath) OrElse New FileInfo(filePath).Length = 0 Then Continue For
                            chapter.Checksum = calculator.MD5CalcFile(filePath).ToUpperInvariant()
                            fixedCount += 1
                        Next
                    End Using
                    If fixedCount > 0 Then hdlDbConn.Update(ds, ds.CV_VideoChapters.TableName)
                    ServiceLog.RecordMessage(Nothing, String.Format("{0} chapter checksum(s) repaired.", fixedCount), "{B3E1C7A2-5F4D-4A98-9E0B-7C2D6F1A8E53}")
                End Using
            Catch ex As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Chapter checksum hot fix could not run.", "{E4A92C6B-1D7F-4F35-8B0E-5A3C9D2F7E61}")
            End Try
        End Sub
    End Class
End Namespace

' Opens a zip archive when constructed and extracts its entries into a target folder, creating
' folders as needed. Unzip walks the entries of the archive held in lo_Zip. Entries with a
' compressed size of zero become directories and all others become files. Each target path is
' checked by IsWithinFolder, and entries that resolve outside the target folder are skipped. An
' error shows a message box and stops extraction with False.
Imports C1.C1Zip
Imports System.IO
Public Class LearningObject

    Private lo_Zip As C1.C1Zip.C1ZipFile

    Public Sub New(ByVal filename As String)
        Try
            lo_Zip = New C1.C1Zip.C1ZipFile
            lo_Zip.Open(filename)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Both paths are made full and stripped of trailing separators. The candidate passes if it
    ''' equals the base or starts with the base plus a separator, ignoring case. So "C:\out\x"
    ''' passes and "C:\output\x" fails.
    ''' </summary>
    Private Shared Function IsWithinFolder(ByVal baseFolder As String, ByVal candidate As String) As Boolean
        Dim basePath As String = Path.GetFullPath(baseFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        Dim fullPath As String = Path.GetFullPath(candidate).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        If String.Equals(fullPath, basePath, StringComparison.OrdinalIgnoreCase) Then Return True
        Return fullPath.StartsWith(basePath & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function Unzip(ByVal targetFolder As String) As Boolean
        Dim zipEntry As C1.C1Zip.C1ZipEntry
        For Each zipEntry In lo_Zip.Entries
            ' The check runs inside the loop, so an archive with no entries creates nothing and
            ' still returns True.
            If Not Directory.Exists(targetFolder) Then
                Try
                    Directory.CreateDirectory(targetFolder)
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Return False
                End Try
            End If
            ' An empty file also has a compressed size of zero, so it is handled as a directory.
            If zipEntry.SizeCompressed > 0 Then

                'Files
                Try
                    ' The entry name is appended directly, so targetFolder must end with a
                    ' separator: "C:\out\" plus "a/b.txt" gives "C:\out\a\b.txt" (the separator of the system).
                    Dim targetFileName As String = (targetFolder + zipEntry.FileName).Replace("/"c, Path.DirectorySeparatorChar)
                    ' An entry such as "..\x" resolves outside the target folder and is skipped
                    ' without an error.
                    If Not IsWithinFolder(targetFolder, targetFileName) Then Continue For
                    Dim targetDirectory As String = Path.GetDirectoryName(targetFileName)
                    If Not Directory.Exists(targetDirectory) Then Directory.CreateDirectory(targetDirectory)
                    lo_Zip.Entries.Extract(zipEntry.FileName, targetFileName)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Content Library")
                    Return False
                End Try
            Else

                'Directory
                Try
                    If Not IsWithinFolder(targetFolder, targetFolder & zipEntry.FileName) Then Continue For
                    If Not Directory.Exists(targetFolder & zipEntry.FileName) Then Directory.CreateDirectory(targetFolder & zipEntry.FileName)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Content Library")
                    Return False
                End Try
            End If
        Next
        ' True means each entry was either extracted or skipped.
        Return True
    End Function
End Class

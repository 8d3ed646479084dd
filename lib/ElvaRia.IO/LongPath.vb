Imports System.IO
Imports System.Text

Namespace ElvaRia.IO

    ''' <summary>
    ''' Path helpers for paths that may pass the old 260-character limit. The framework and Mono
    ''' handle long paths themselves here, so these hand on to System.IO.
    ''' </summary>
    Public NotInheritable Class LongPath

        Private Sub New()
        End Sub

        Public Shared Function Combine(ByVal ParamArray paths As String()) As String
            Return Path.Combine(paths)
        End Function

        Public Shared Function GetExtension(ByVal filePath As String) As String
            Return Path.GetExtension(filePath)
        End Function

        Public Shared Function GetFileName(ByVal filePath As String) As String
            Return Path.GetFileName(filePath)
        End Function

        Public Shared Function GetFileNameWithoutExtension(ByVal filePath As String) As String
            Return Path.GetFileNameWithoutExtension(filePath)
        End Function

        ''' <summary>
        ''' Replaces each character not allowed in a file name with replacement; with trim set,
        ''' leading and trailing blanks and dots are removed as well.
        ''' </summary>
        Public Shared Function EscapeFileName(ByVal fileName As String, ByVal replacement As String, ByVal trim As Boolean) As String
            Dim invalid As Char() = Path.GetInvalidFileNameChars().Union({"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}).ToArray()
            Dim escaped As New StringBuilder()
            For Each c As Char In If(fileName, String.Empty)
                If invalid.Contains(c) Then
                    escaped.Append(replacement)
                Else
                    escaped.Append(c)
                End If
            Next
            Dim result As String = escaped.ToString()
            If trim Then
                result = result.Trim().Trim("."c).Trim()
            End If
            Return result
        End Function

    End Class

    Public NotInheritable Class LongPathFile

        Private Sub New()
        End Sub

        Public Shared Function Exists(ByVal filePath As String) As Boolean
            Return File.Exists(filePath)
        End Function

        Public Shared Function Open(ByVal filePath As String, ByVal mode As FileMode, ByVal access As FileAccess, ByVal share As FileShare) As FileStream
            Return New FileStream(filePath, mode, access, share)
        End Function

        ''' <summary>
        ''' Moves a file; an existing target is replaced only when overwrite is set. progress, when
        ''' given, is told the fraction done (a move within one volume is one step).
        ''' </summary>
        Public Shared Sub Move(ByVal sourcePath As String, ByVal targetPath As String, ByVal overwrite As Boolean, ByVal progress As Action(Of Double))
            If overwrite AndAlso File.Exists(targetPath) Then
                File.Delete(targetPath)
            End If
            File.Move(sourcePath, targetPath)
            If progress IsNot Nothing Then
                progress(1.0)
            End If
        End Sub

    End Class

    Public NotInheritable Class LongPathDirectory

        Private Sub New()
        End Sub

        Public Shared Function Exists(ByVal dirPath As String) As Boolean
            Return Directory.Exists(dirPath)
        End Function

        Public Shared Sub Create(ByVal dirPath As String)
            Directory.CreateDirectory(dirPath)
        End Sub

    End Class

End Namespace

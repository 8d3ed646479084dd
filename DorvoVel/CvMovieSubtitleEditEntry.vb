' Holds a video path and its subtitle path. Both setters normalise their value, and both getters
' replace a Nothing field with an empty string, so callers always receive a string.
#Region " Imports "

Imports System.IO

#End Region

Friend Class CvMovieSubtitleEditEntry

#Region " Class Member Declarations "

    Private strFilePath As String
    Private strSubtitleFilePath As String

#End Region

#Region " Class Property Declarations "

    Friend Property SourceVideoPath() As String
        Get
            If strFilePath Is Nothing Then
                strFilePath = String.Empty
            End If
            Return strFilePath
        End Get
        Set(ByVal value As String)
            ' Nothing and whitespace-only values become empty. Anything else is made absolute with
            ' Path.GetFullPath against the current directory, which throws for malformed paths, so
            ' assigning such a path throws from the setter.
            If value Is Nothing Then
                strFilePath = String.Empty
            ElseIf value.Trim().Length = 0 Then
                strFilePath = String.Empty
            Else
                strFilePath = Path.GetFullPath(value)
            End If
        End Set
    End Property

    Friend Property SourceSubtitleFilePath() As String
        Get
            If strSubtitleFilePath Is Nothing Then
                strSubtitleFilePath = String.Empty
            End If
            Return strSubtitleFilePath
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                strSubtitleFilePath = String.Empty
            ElseIf value.Trim().Length = 0 Then
                strSubtitleFilePath = String.Empty
            Else
                strSubtitleFilePath = Path.GetFullPath(value)
            End If
        End Set
    End Property

#End Region

#Region " Constructors "

    Friend Sub New()
        MyBase.New()
        strFilePath = String.Empty
        strSubtitleFilePath = String.Empty
    End Sub

#End Region

End Class

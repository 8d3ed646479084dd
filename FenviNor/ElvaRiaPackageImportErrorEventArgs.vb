''' <summary>
''' Carries details of a failed package import: the file involved, a caller-supplied message and the
''' exception caught. Each property simply stores its backing field, so any of them may be Nothing.
''' </summary>
Public Class ElvaRiaPackageImportErrorEventArgs

    Private m_strFilename As String
    Private m_strCustomMessage As String
    Private m_exException As Exception

    Public Property Filename As String
        Get
            Return m_strFilename
        End Get
        Set(ByVal value As String)
            m_strFilename = value
        End Set
    End Property

    Public Property CustomMessage As String
        Get
            Return m_strCustomMessage
        End Get
        Set(ByVal value As String)
            m_strCustomMessage = value
        End Set
    End Property

    Public Property Exception As Exception
        Get
            Return m_exException
        End Get
        Set(ByVal value As Exception)
            m_exException = value
        End Set
    End Property
End Class

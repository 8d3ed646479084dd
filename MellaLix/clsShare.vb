''' <summary>
''' Holds a share's name and comment; the constructor sets both and either can be changed later.
''' ProcessEntry creates one for each share entry, from its remote name and comment.
''' </summary>
Public Class clsShare
    Private m_strName As String
    Private m_strComment As String

    Public Property ShareName() As String
        Get
            Return m_strName
        End Get
        Set(ByVal value As String)
            m_strName = value
        End Set
    End Property

    Public Property Comment() As String
        Get
            Return m_strComment
        End Get
        Set(ByVal value As String)
            m_strComment = value
        End Set
    End Property

    Public Sub New(ByVal strMachineName As String, ByVal strComment As String)
        m_strName = strMachineName
        m_strComment = strComment
    End Sub
End Class

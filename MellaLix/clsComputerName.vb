' Holds a machine name and a comment, both set by the constructor and replaceable afterwards
' through the two properties.
#Region "Imports"

Imports System
#End Region
Public Class clsComputerName

#Region "Variables"

    Private m_strName As String
    Private m_strComment As String
#End Region

#Region "Properties"

    Public Property MachineName() As String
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

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Neither argument is checked, so Nothing or empty strings are stored as given.
    ''' </summary>
    Public Sub New(ByVal strMachineName As String, ByVal strComment As String)

        m_strName = strMachineName
        m_strComment = strComment

    End Sub

#End Region

End Class

''' <summary>
''' Describes one file stored inside a package: its type string, its name, where it starts
''' (Position) and how many bytes it occupies (Length), with both offsets held as Long so they can
''' describe content larger than 2 GB. The class is a plain holder with no validation, so callers
''' must supply consistent values.
''' </summary>
Public Class CVPackagedFileInfo

#Region "Properties"

#Region "File Type"

    Private fileType As String
    Public Property Type() As String
        Get
            Return fileType
        End Get
        Set(ByVal value As String)
            fileType = value
        End Set
    End Property

#End Region

#Region "File Positon"

    Private filePosition As Long
    Public Property Position() As Long
        Get
            Return filePosition
        End Get
        Set(ByVal value As Long)
            filePosition = value
        End Set
    End Property

#End Region

#Region "File Name"

    Private fileName As String
    Public Property Name() As String
        Get
            Return fileName
        End Get
        Set(ByVal value As String)
            fileName = value
        End Set
    End Property

#End Region

#Region "File Length"

    Private fileLength As Long
    Public Property Length() As Long
        Get
            Return fileLength
        End Get
        Set(ByVal value As Long)
            fileLength = value
        End Set
    End Property

#End Region

#End Region

End Class

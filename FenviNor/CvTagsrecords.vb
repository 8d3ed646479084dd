' Defines two small holders, one for a series and one for a tag, each pairing an integer ID with a
' trimmed name. Both follow the same pattern, and Dispose only clears the name.
Imports System
Public Class CvSeries
    Implements IDisposable

    Private intSeriesId As Integer
    Private strSerialName As String

    Public Property ID() As Integer
        Get
            Return intSeriesId
        End Get
        Set(ByVal value As Integer)
            intSeriesId = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return strSerialName
        End Get
        Set(ByVal value As String)
            ' Nothing becomes an empty string and surrounding spaces are removed, so "  Maths  "
            ' is stored as "Maths", and Name never returns Nothing until Dispose runs.
            If value Is Nothing Then
                value = String.Empty
            End If
            strSerialName = value.Trim
        End Set
    End Property
    Public Sub New()
        Me.intSeriesId = 0
        Me.strSerialName = String.Empty
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.strSerialName = Nothing

    End Sub
End Class

Public Class CvTag
    Implements IDisposable

    Private intId As Integer
    Private strName As String

    Public Property ID() As Integer
        Get
            Return Me.intId
        End Get
        Set(ByVal value As Integer)
            Me.intId = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return Me.strName
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                value = String.Empty
            End If
            Me.strName = value.Trim
        End Set
    End Property
    Public Sub New()
        Me.intId = 0
        Me.strName = String.Empty
    End Sub
    ''' <summary>
    ''' After Dispose the name is Nothing, while ID keeps its value.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.strName = Nothing
    End Sub
End Class

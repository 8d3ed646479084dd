''' <summary>
''' Holds a rectangle as an integer position, X and Y, and a size, Width and Height, in four
''' read-write properties. The setters store values without any checks, so negative or zero sizes
''' are kept as given.
''' </summary>
Friend Class Dimension

    Private _X As Integer
    Private _Y As Integer
    Private _Width As Integer
    Private _Height As Integer

    Public Property X() As Integer
        Get
            Return _X
        End Get
        Set(ByVal Value As Integer)
            _X = Value
        End Set
    End Property

    Public Property Y() As Integer
        Get
            Return _Y
        End Get
        Set(ByVal Value As Integer)
            _Y = Value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return _Width
        End Get
        Set(ByVal Value As Integer)
            _Width = Value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return _Height
        End Get
        Set(ByVal Value As Integer)
            _Height = Value
        End Set
    End Property

End Class

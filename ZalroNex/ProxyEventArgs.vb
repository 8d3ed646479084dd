' Event data holding an exception and an HTTP status code, each exposed as a settable property
' with no validation, so handlers read exactly what the raiser assigned.
#Region "Using directives"
Imports System
Imports System.Net
Imports System.Net.Sockets
#End Region

Public Class ProxyEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Stays Nothing unless the raiser sets it.
    ''' </summary>
    Private _Exception As Exception

    Public Property Exception() As Exception
        Get
            Return _Exception
        End Get
        Set(ByVal value As Exception)
            _Exception = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to zero when never assigned, a value with no named HttpStatusCode member.
    ''' </summary>
    Private _ConnectionStatus As HttpStatusCode

    Public Property ConnectionStatus() As HttpStatusCode
        Get
            Return _ConnectionStatus
        End Get
        Set(ByVal value As HttpStatusCode)
            _ConnectionStatus = value
        End Set
    End Property

End Class

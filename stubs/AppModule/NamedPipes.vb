' Stand-in for the AppModule.InterProcessComm and AppModule.NamedPipes libraries (a named pipe
' connection that writes one message and reads the answer). Written on System.IO.Pipes; a message
' is one line of text.
Imports System.IO
Imports System.IO.Pipes
Imports System.Text
Imports System.Threading

Namespace AppModule.InterProcessComm
    Public Interface IInterProcessConnection
        Inherits IDisposable
        Sub Connect()
        Sub Write(ByVal text As String)
        Function Read() As String
        Sub Close()
    End Interface
End Namespace

Namespace AppModule.NamedPipes

    ''' <summary>
    ''' The client end of a named pipe on a server ("." for this machine).
    ''' </summary>
    Public Class ClientPipeConnection
        Implements InterProcessComm.IInterProcessConnection

        Private Const CONNECT_TIMEOUT As Integer = 5000

        Private ReadOnly _pipe As NamedPipeClientStream
        Private _reader As StreamReader
        Private _writer As StreamWriter

        Public Sub New(ByVal pipeName As String, ByVal serverName As String)
            _pipe = New NamedPipeClientStream(serverName, pipeName, PipeDirection.InOut)
        End Sub

        Public Sub Connect() Implements InterProcessComm.IInterProcessConnection.Connect
            _pipe.Connect(CONNECT_TIMEOUT)
            _reader = New StreamReader(_pipe, New UTF8Encoding(False))
            _writer = New StreamWriter(_pipe, New UTF8Encoding(False)) With {.AutoFlush = True}
        End Sub

        Public Sub Write(ByVal text As String) Implements InterProcessComm.IInterProcessConnection.Write
            _writer.WriteLine(text)
        End Sub

        Public Function Read() As String Implements InterProcessComm.IInterProcessConnection.Read
            Return _reader.ReadLine()
        End Function

        Public Sub Close() Implements InterProcessComm.IInterProcessConnection.Close
            _pipe.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _pipe.Dispose()
        End Sub
    End Class

End Namespace

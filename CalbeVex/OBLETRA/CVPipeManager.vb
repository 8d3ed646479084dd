' The pipe server of the 24-7 programs: raises each message it receives. Written on System.IO.Pipes;
' a message is one line of text.
Imports System.IO
Imports System.IO.Pipes
Imports System.Text
Imports System.Threading

Namespace OBLETRA

    ''' <summary>
    ''' Listens on a named pipe and raises IPCMsgReceivedEvent for every message, answering each
    ''' with "OK". Received messages are logged to &lt;pipe name&gt;.log in LogDirectory.
    ''' </summary>
    Public Class CVPipeManager
        Implements IDisposable

        Public Event IPCMsgReceivedEvent(ByVal msg As String)

        Private ReadOnly _pipeName As String
        Private _listener As Thread
        Private _stopping As Boolean
        Private ReadOnly _logLock As New Object()

        Public Property LogDirectory As DirectoryInfo

        Public Sub New(ByVal pipeName As String)
            _pipeName = pipeName
        End Sub

        Public ReadOnly Property PipeName As String
            Get
                Return _pipeName
            End Get
        End Property

        Public Sub Initialize()
            _stopping = False
            _listener = New Thread(AddressOf Listen) With {.IsBackground = True, .Name = "Pipe " & _pipeName}
            _listener.Start()
        End Sub

        ''' <summary>
        ''' Each connection is answered on its own thread while the next pipe instance already
        ''' listens, so a client never meets a closing instance.
        ''' </summary>
        Private Sub Listen()
            While Not _stopping
                Try
                    Dim server As New NamedPipeServerStream(_pipeName, PipeDirection.InOut, NamedPipeServerStream.MaxAllowedServerInstances)
                    server.WaitForConnection()
                    If _stopping Then
                        server.Dispose()
                        Exit While
                    End If
                    Dim handler As New Thread(AddressOf Answer) With {.IsBackground = True}
                    handler.Start(server)
                Catch ex As Exception
                    Log("Pipe error: " & ex.Message)
                    If Not _stopping Then Thread.Sleep(100)
                End Try
            End While
        End Sub

        Private Sub Answer(ByVal state As Object)
            Dim msg As String = Nothing
            Try
                Using server As NamedPipeServerStream = DirectCast(state, NamedPipeServerStream)
                    Dim reader As New StreamReader(server, New UTF8Encoding(False))
                    Dim writer As New StreamWriter(server, New UTF8Encoding(False)) With {.AutoFlush = True}
                    msg = reader.ReadLine()
                    writer.WriteLine("OK")
                End Using
            Catch ex As Exception
                Log("Pipe error: " & ex.Message)
            End Try
            Log("Received: " & msg)
            If msg IsNot Nothing AndAlso Not _stopping Then RaiseEvent IPCMsgReceivedEvent(msg)
        End Sub

        ''' <summary>
        ''' Ends the listener: it is woken by a connection of its own.
        ''' </summary>
        Public Sub [Stop]()
            If _listener Is Nothing Then Return
            _stopping = True
            Try
                Using wake As New NamedPipeClientStream(".", _pipeName, PipeDirection.InOut)
                    wake.Connect(1000)
                End Using
            Catch ex As Exception
            End Try
            If Thread.CurrentThread IsNot _listener Then _listener.Join(2000)
            _listener = Nothing
        End Sub

        Private Sub Log(ByVal msg As String)
            If LogDirectory Is Nothing Then Return
            SyncLock _logLock
                Try
                    If Not LogDirectory.Exists Then LogDirectory.Create()
                    File.AppendAllText(Path.Combine(LogDirectory.FullName, _pipeName & ".log"), DateTime.Now.ToString("s") & " " & msg & Environment.NewLine)
                Catch ex As IOException
                End Try
            End SyncLock
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
        End Sub
    End Class

End Namespace

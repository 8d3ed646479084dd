' Progress displayer that AzureUploadProcessor installs. It turns each change of message or
' progress into a file-state broadcast tagged with the processor's FileId. Both setters ignore a
' value equal to the current one, so repeated reports send nothing.
Imports ElvaRia.Upload.Components

Namespace Files
    Friend Class AzureUploadDisplayer
        Implements IProgressDisplayer

        Private msg As String = Nothing
        Private percentageDbl As Double = 0

        Public Property AzureUploader() As AzureUploadProcessor

        Public Property Message() As String Implements ElvaRia.Upload.Components.IProgressDisplayer.Message
            Get
                Return msg
            End Get
            Set(ByVal value As String)
                ' VB string equality treats Nothing and "" as equal, so switching between them
                ' does not broadcast.
                If (msg = value) Then Return
                msg = value

                SendMessageOut()
            End Set
        End Property

        Public Property Progress() As Double Implements ElvaRia.Upload.Components.IProgressDisplayer.Progress
            Get
                Return percentageDbl
            End Get
            Set(ByVal value As Double)
                If (percentageDbl = value) Then Return
                percentageDbl = value

                SendMessageOut()
            End Set
        End Property

        ''' <summary>
        ''' The status is "Uploaded" only when progress is exactly 1, so 0.99 still sends
        ''' "Uploading". The message text itself is never broadcast. Thread aborts are rethrown
        ''' without logging. Other errors, such as an unset AzureUploader, are logged and swallowed
        ''' so that progress reporting cannot fail the upload.
        ''' </summary>
        Private Sub SendMessageOut()
            Dim fileId As Integer = 0

            Try
                fileId = AzureUploader.FileId

                If percentageDbl = 1 Then
                    ServiceIPC.FileStateBroadcaster.SendFileState(fileId, percentageDbl, "Uploaded")
                Else
                    ServiceIPC.FileStateBroadcaster.SendFileState(fileId, percentageDbl, "Uploading")
                End If
            Catch tx As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                Log.ServiceLog.RecordMessage(ex, Nothing, "{0ABB269C-C6B0-4A48-89A7-0FE24D3667AF}")
            End Try

        End Sub

    End Class
End Namespace

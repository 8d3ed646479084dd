Option Strict On
Option Explicit On

Imports System.Text

Partial Public Class SharedFolderCheckForm
    Inherits System.Windows.Forms.Form

    Private msgBuilder As New StringBuilder("")

    Public Sub New()
        MyBase.New()
        '
        'Required by the Windows Form Designer
        '
        InitializeComponent()
        '
        'NOTE: The Close method closes a Form and releases all resources
        'associated with it. As soon as all references to a Form are released,
        'the garbage collector disposes the form and frees the memory allocated
        'to it.
        '
        'The default instance will always be disposed when the application terminates.
        statusRichTextBox.Focus()
    End Sub

#Region "Handlers"
    Private Delegate Sub AppendMessageDelegate(ByVal message As String)


#End Region
#Region "Public Functions"


    ''' <summary>
    ''' Appends a text message to the statusRichTextBox
    ''' </summary>
    Public Sub AppendMsg(ByVal message As String)
        Dim args(0) As Object
        ' Reading Handle creates the window handle if needed, and Invoke requires one.
        Dim handleCreated As IntPtr = Me.Handle
        ' Invoke the UpdateMessage method via delegate in a thread-safe way.
        args(0) = message

        Try
            statusRichTextBox.Invoke(New AppendMessageDelegate(AddressOf Me.UpdateMessage), args)
        Catch ex As Exception
            ' Failures are only logged, so callers never get an exception from here.
            Log("Occured an exception in AppendMsg" & vbCrLf & ex.ToString())
        End Try
    End Sub

    Private Sub UpdateMessage(ByVal message As String)
        ' msgBuilder keeps every message, so the whole text is rewritten each time.
        msgBuilder.Append(message + vbCrLf)
        statusRichTextBox.Text = msgBuilder.ToString()
        ' The caret moves to the end and scrolls so the newest line is visible.
        statusRichTextBox.SelectionStart = statusRichTextBox.TextLength
        statusRichTextBox.SelectionLength = 0
        statusRichTextBox.ScrollToCaret()
    End Sub

#End Region

#Region "Handlers"

    Private Sub okBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okBtn.Click
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub Log(ByVal msg As String)
        CaptureAndConvert.Utilities.Logger.Log(msg)
    End Sub

#End Region

End Class

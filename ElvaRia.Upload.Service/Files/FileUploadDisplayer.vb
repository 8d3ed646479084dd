' Progress displayer used by FileUploadProcessor. It writes each new message to the service log
' and only stores progress values without reporting them. Both setters skip a value equal to the
' current one, so the same message twice in a row is logged once.
Imports ElvaRia.Upload.Components

Namespace Files
    Public Class FileUploadDisplayer
        Implements IProgressDisplayer

        Private _msg As String = Nothing
        Private _percentage As Double = 0

        Public Property Message() As String Implements ElvaRia.Upload.Components.IProgressDisplayer.Message
            Get
                Return _msg
            End Get
            Set(ByVal value As String)
                ' VB string equality treats Nothing and "" as equal, so moving between them is not
                ' logged.
                If (_msg = value) Then Return
                _msg = value

                Log.ServiceLog.RecordMessage(Message:=_msg)
            End Set
        End Property

        Public Property Progress() As Double Implements ElvaRia.Upload.Components.IProgressDisplayer.Progress
            Get
                Return _percentage
            End Get
            Set(ByVal value As Double)
                If (_percentage = value) Then Return
                _percentage = value
            End Set
        End Property

        Public Sub New()
            _msg = Nothing
            _percentage = 0
        End Sub
    End Class
End Namespace

' A form exposes the member names of a media player control: FileName, AutoStart, Duration,
' ShowStatusBar, ErrorDescription, Open, Play and two events typed with AxMediaPlayer argument
' classes. The properties only keep and return what is assigned, and Open and Play have no effect.
Option Strict On
Public Class MockMediaPlayer

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  Dim mFileName As String
  Public Property FileName() As String
    Get
      Return mFileName
    End Get
    Set(ByVal Value As String)
      mFileName = Value
    End Set
  End Property

  Dim mAutoStart As Boolean
  Public Property AutoStart() As Boolean
    Get
      Return mAutoStart
    End Get
    Set(ByVal Value As Boolean)
      mAutoStart = Value
    End Set
  End Property

  ' Duration to set video length
  Dim mDuration As String
  ''' <summary>
  ''' The value is kept as text without parsing or checking, so any string set is returned
  ''' unchanged.
  ''' </summary>
  Public Property Duration() As String
    Get
      Return mDuration
    End Get
    Set(ByVal Value As String)
      mDuration = Value
    End Set
  End Property

  Dim mShowStatusBar As Boolean
  Public Property ShowStatusBar() As Boolean
    Get
      Return mShowStatusBar
    End Get
    Set(ByVal Value As Boolean)
      mShowStatusBar = Value
    End Set
  End Property

  Dim mErrorDescription As String
  Public Property ErrorDescription() As String
    Get
      Return mErrorDescription
    End Get
    Set(ByVal Value As String)
      mErrorDescription = Value
    End Set
  End Property

  ''' <summary>
  ''' The argument is ignored and does not update FileName.
  ''' </summary>
  Public Sub Open(ByVal stub As String)

  End Sub

  Public Sub Play()

  End Sub

#Region "OpenStateChange"
  ''' <summary>
  ''' Using the AxMediaPlayer event argument types lets handlers written for that control's
  ''' signatures attach here unchanged.
  ''' </summary>
  Public Event OpenStateChange(ByVal sender As Object, ByVal e As AxMediaPlayer._MediaPlayerEvents_OpenStateChangeEvent)

#End Region

#Region "PlayStateChange"
  Public Event PlayStateChange(ByVal sender As Object, ByVal e As AxMediaPlayer._MediaPlayerEvents_PlayStateChangeEvent)

#End Region

End Class

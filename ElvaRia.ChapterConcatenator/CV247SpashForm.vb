' Shows status messages in a single shared splash window whose label holds the text and which
' follows the main window when it moves. Instance creates the window lazily and returns the same
' one after that. Showing, hiding, text and z-order changes go through CalbeVex.Instance helpers.
' ParentForm must be set before the main form moves, since its setter records the offset that
' OnMainFormLocationChanged reapplies, and RegisterEvent must be called to subscribe.
Imports System.Windows.Forms
Imports CalbeVex
Imports System.Drawing

Public Class CV247SpashForm

#Region "Declarations"


    Private Shared _default As CV247SpashForm
    ''' <summary>
    ''' While False, every ShowSplash call does nothing.
    ''' </summary>
    Private Shared _showSplash As Boolean = True
#End Region

#Region "Initialization and Destruction"
    ''' <summary>
    ''' Private so Instance is the only way to create the window.
    ''' </summary>
    Private Sub New()
        InitializeComponent()

    End Sub

    Public Sub RegisterEvent()
        AddHandler MainForm.EventMovePosition, AddressOf OnMainFormLocationChanged
    End Sub

    Private _frm As Form
    Public Property ParentForm() As Form
        Get
            Return _frm
        End Get
        Set(ByVal value As Form)
            _frm = value
            ' Example: splash at (300,200), parent at (100,50) gives offsets (200,150); when the
            ' parent moves to (120,60) the splash moves to (320,210).
            Me.startOffsetX = Me.Location.X - _frm.Location.X
            Me.startOffsetY = Me.Location.Y - _frm.Location.Y
        End Set
    End Property

    Private Property startOffsetX As Integer = 0
    Private Property startOffsetY As Integer = 0

    Public Overrides Property Text() As String
        Get
            ' Label1 is Nothing until InitializeComponent has created it; the getter then returns
            ' an empty string.
            If Me.Label1 IsNot Nothing Then
                Return Me.Label1.Text
            End If

            Return String.Empty
        End Get
        Set(ByVal value As String)
            Me.Label1.Text = value
        End Set
    End Property

#End Region

#Region "Methods"
    Public Shared Function Instance() As CV247SpashForm

        If IsNothing(_default) Then
            _default = New CV247SpashForm
        End If
        Return _default

    End Function

    Public Sub OnMainFormLocationChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.Visible Then
            Me.Location = New Point(Me.ParentForm.Location.X + Me.startOffsetX, Me.ParentForm.Location.Y + Me.startOffsetY)
        End If
    End Sub

    Public Sub ShowSplash(ByVal text As String, ByVal newWidth As Integer, ByVal newHeight As Integer, ByVal displayTimeMilliSeconds As Integer)
        If _showSplash Then

            ' _default and Me are the same object here, since only Instance can construct the
            ' form.
            CalbeVex.Instance.UpdateComponentBringToFront(_default)
            CalbeVex.Instance.UpdateComponentText(Me.Label1, text)

            If Not _default.Visible Then
                CalbeVex.Instance.UpdateComponentShow(_default)
                _default.Invalidate()
                ' Lets the form paint before the thread sleeps, so the message is visible during
                ' the wait.
                System.Windows.Forms.Application.DoEvents()
            End If
            ' Blocks the calling thread for the whole display time.
            Threading.Thread.Sleep(displayTimeMilliSeconds)
        End If
    End Sub

    Public Sub ShowSplash(ByVal text As String)
        ShowSplash(text, 0, 0, 100)
    End Sub

    Public Sub ShowSplash(ByVal text As String, ByVal displayTimeMilliSeconds As Integer)
        ShowSplash(text, 0, 0, displayTimeMilliSeconds)
    End Sub

    Public Sub HideSplash()
        If _default.Visible Then
            CalbeVex.Instance.UpdateComponentHide(_default)
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    Private Sub CVBasicLoadScreen_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        CalbeVex.Instance.UpdateComponentOpacityFadeOut(Me)
    End Sub

    Public Overloads Sub Close()
        If Me.InvokeRequired Then
            ' Re-invokes itself on the form's thread when called from another thread.
            Me.Invoke(New MethodInvoker(AddressOf Close))
        Else
            MyBase.Close()
        End If

    End Sub

    Private Sub Label1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Label1.Paint
        MyBase.OnPaint(e)

        Dim rc As Rectangle = Me.ClientRectangle
        ' DrawRectangle's outline reaches one pixel past the given size, so shrinking by one keeps
        ' the right and bottom edges visible.
        rc.Width -= 1
        rc.Height -= 1
        Using borderPen As New Pen(Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer)))
            e.Graphics.DrawRectangle(borderPen, rc)
        End Using
    End Sub

#End Region
End Class

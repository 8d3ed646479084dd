' Shows the progress of a batch video import and is driven by the importing code through the
' Update methods. Each update calls Application.DoEvents, so the form repaints and handles Cancel
' clicks while the caller's loop holds the UI thread. Cancel only sets ImportCancelled, which the
' caller has to poll. UpdateUI swaps Cancel for OK when the import ends, and OK closes the form.
Imports ElvaRia.Upload.Components

Public Class frmVideoImportProgress

    Public Property ImportCancelled As Boolean = False

    ''' <summary>
    ''' Default of 1 covers the designer constructor. The other constructor needs a positive total
    ''' for UpdateProgress to produce a usable percentage.
    ''' </summary>
    Private _totalVideoCount As Integer = 1

    ''' <summary>
    ''' For design purpose.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal totalVideoCount As Integer, ByVal srcFolderName As String, ByVal desFolderName As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        _totalVideoCount = totalVideoCount

        ' The title starts at item 1, and UpdateFormTitleText replaces the count as items advance.
        Me.Text = String.Format("Importing Videos... (1/{0})", totalVideoCount)

        Me.lblMessage.Text = String.Format("Importing videos from {0} to {1}", srcFolderName, desFolderName)

        Me.btnOk.Visible = False
        Me.btnOk.Enabled = False
        Me.btnCancel.Visible = True
        Me.btnCancel.Enabled = True

    End Sub

    Public Sub UpdateStatus(ByVal msg As String)
        Me.lblStatus.Text = msg
        Application.DoEvents()
    End Sub

    Public Sub UpdateFormTitleText(ByVal currentCount As Integer)

        Me.Text = String.Format("Importing Videos... ({0}/{1})", currentCount, _totalVideoCount)

        Application.DoEvents()

    End Sub

    Public Sub UpdateVideoTitle(ByVal title As String)
        Me.lblVideoTitle.Text = title
        Application.DoEvents()
    End Sub

    Public Sub UpdateProgress(ByVal currentCount As Double)
        Dim percent As Integer

        ' Rounds up: 1 of 3 videos gives ceiling(33.3) = 34, and 3 of 3 gives 100.
        percent = CInt(Math.Ceiling((currentCount * 100) / _totalVideoCount))

        Me.prgProgress.Value = percent

        Application.DoEvents()
    End Sub

    Public Sub UpdateUI()
        btnCancel.Visible = False
        btnCancel.Enabled = False
        btnOk.Visible = True
        btnOk.Enabled = True
    End Sub

#Region "UI Events"
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        ' Disabled at once so the request is not repeated. The import stops only when the caller
        ' next reads ImportCancelled.
        btnCancel.Enabled = False
        ImportCancelled = True
        Me.lblStatus.Text = "The cancellation of importing operation is in progess. Please wait..."

    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Me.Close()
    End Sub
#End Region

End Class

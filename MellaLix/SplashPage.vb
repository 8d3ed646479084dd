Imports System.Windows.Forms
Imports Microsoft.Win32

Public Class SplashPage
#Region "Constructor"
    Private Const CS_DROPSHADOW As Integer = &H20000

    Protected Overloads Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' The drop-shadow class style is read only when the window handle is created, so it
            ' has to be added here rather than set later.
            cp.ClassStyle = cp.ClassStyle Or CS_DROPSHADOW
            Return cp
        End Get
    End Property

    ''' <summary>
    ''' Constructs a splash page according the description from specified parameters
    ''' </summary>
    ''' <param name="isParentLibraryServer">True if the splashing form is a child of 
    ''' the Library Server. False otherwise.</param>
    ''' <remarks></remarks>
    Sub New(ByVal isParentLibraryServer As Boolean)
        ' Initialise.
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Field initialisers run before this body, so clrBorder already holds grey 119,119,119
        ' here; the form then grows 2 pixels in width and height beyond its designer size.
        Me.BackColor = clrBorder
        Me.Size = New Size(Me.Size.Width + 2, Me.Size.Height + 2)

        isLibraryServer = isParentLibraryServer

        ' Centring uses Me.Width, which by now includes the 2-pixel growth, so the labels are
        ' centred on the enlarged form.
        Me.LoadProductInfo()
        Me.LoadLicenseInfo()
        Me.LoadLibraryVersionInfo()
        Me.LoadCopyrightInfo()
    End Sub


    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)
    End Sub

    ''' <summary>
    ''' The timer fires once after 15000 ms because its period is Infinite; holding it in
    ''' closeScreenTimer keeps it referenced until it fires.
    ''' </summary>
    Private Sub SplashPage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '' auto-close the splash screen after 15sec
        closeScreenTimer = New System.Threading.Timer(New Threading.TimerCallback(AddressOf CloseSplashScreen), New Object, 15000, System.Threading.Timeout.Infinite)
    End Sub

    Private Sub SplashPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click
        Try
            ' Close is queued on the message loop rather than run inside the Click handler itself;
            ' any exception from queuing is ignored.
            BeginInvoke(New Action(AddressOf Close))
        Catch ex As Exception

        End Try
    End Sub

    Dim isLibraryServer As Boolean = True
    Private closeScreenTimer As System.Threading.Timer
    Private clrBorder As Color = Color.FromArgb(119, 119, 119)
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Loads the product name of the specified library instance
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadProductInfo()
        Text = LibraryInfoReader.GetProductName
    End Sub


    ''' <summary>
    ''' Loads the copyright information
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadCopyrightInfo()
        Try
            Dim cpStr As String = LibraryInfoReader.GetCopyrightInfo

            If Not String.IsNullOrEmpty(cpStr) Then
                Me.lblCopyright.Text = cpStr
                CenterControl(Me, Me.lblCopyright)
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the library version of the specified library instace
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadLibraryVersionInfo()
        Try
            Dim version As String = LibraryInfoReader.GetLibraryVersion.ToString(3)

            If Not String.IsNullOrEmpty(version) Then
                Me.lblProductVersion.Text = String.Format("Version {0}", version)
                CenterControl(Me, Me.lblProductVersion)
            Else
                Me.lblProductVersion.Text = String.Empty
            End If

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub


    Private Sub LoadLicenseInfo()
        Dim schoolName As String = Nothing
        Dim cvLicense As FenviNor.CvLicense = Nothing
        Try
            cvLicense = New FenviNor.CvLicense
            ' An empty or missing licence name leaves schoolName as Nothing, which selects the
            ' "not registered" text below.
            If cvLicense IsNot Nothing AndAlso Not String.IsNullOrEmpty(cvLicense.Name) Then
                schoolName = cvLicense.Name
            End If

            If String.IsNullOrEmpty(schoolName) Then
                Me.lblSchoolName.Text = "(This product is not registered)"
            Else
                Me.lblSchoolName.Text = String.Format("This Product is Licenced To: {0}", schoolName)
            End If

            CenterControl(Me, Me.lblSchoolName)
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Runs on a thread-pool thread from the timer, so Close is marshalled to the UI thread; if the
    ''' form's handle is already gone, BeginInvoke throws and the exception is only logged.
    ''' </summary>
    Private Sub CloseSplashScreen(ByVal state As Object)
        Try
            BeginInvoke(New Action(AddressOf Close))
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub CenterControl(ByVal parentControl As Control, ByVal childControl As Control)
        ' Integer division truncates, e.g. parent width 402 and child width 201 give Left = 100.
        childControl.Left = (parentControl.Width - childControl.Width) \ 2
    End Sub
#End Region

#Region "Public Methods"

    Public Delegate Sub SetTextCallback(ByVal [text] As String)

    ''' <summary>
    ''' From another thread the method re-enters itself through a synchronous Invoke, so the caller
    ''' blocks until the label is updated; on the UI thread DoEvents lets the new text repaint even
    ''' while startup work keeps that thread busy.
    ''' </summary>
    Public Sub SetStartupInfo(ByVal message As String)

        If Me.lblStartup.InvokeRequired Then
            Dim d As New SetTextCallback(AddressOf SetStartupInfo)
            Me.Invoke(d, New Object() {message})
        Else
            lblStartup.Text = message
            Application.DoEvents()
        End If

    End Sub

#End Region

End Class

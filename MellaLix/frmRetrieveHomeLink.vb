' Shows one library recording's title, direct home link and embedded HTML link in a dialog. On
' Load the form resolves a DirectLibraryDataSource through its own service container and hands it
' to LoadMediaInfo, which reads the record for RecordID with ClkPackage, either from that data
' source or, when none is found, from the library database and data paths. The copy buttons select
' and copy a text box, Go opens the direct link with the shell, and the mouse handlers swap button
' images from two image lists to draw a pressed state. RecordID has to be set before the form is
' shown, because Load reads it.
Imports ElvaRia.Data
Imports ElvaRia.Upload.Components

Friend Class frmRetrieveHomeLink
    ' frmRetrieveHomeLink displays a ElvaRia recording's home links
    ' Can be used to retrieve home links for producing lists
    Implements IServiceProvider

    ' frmRetrieveHomeLink has 1 par:
    ' RecordID - Recording ID to retrieve

    Private services As System.ComponentModel.Design.ServiceContainer

    ''' <summary>
    ''' Lookups fall through to the parent provider given to the constructor. The Nothing guard
    ''' covers calls made before the constructor creates the container, for example during
    ''' InitializeComponent.
    ''' </summary>
    Public Function GetService(ByVal serviceType As Type) As Object Implements System.IServiceProvider.GetService
        If services Is Nothing Then Return Nothing
        Return services.GetService(serviceType)
    End Function

    ''' <summary>
    ''' Chaining with Nothing gives a container with no parent, so the data source lookup finds
    ''' nothing unless a service is added, and LoadMediaInfo uses the database path instead.
    ''' </summary>
    Public Sub New()

        ' Initialize the form without a parent service provider.

        MyClass.New(Nothing)

    End Sub

    Public Sub New(ByVal parentProvider As IServiceProvider)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        ' Initialize the service container using the parent provider.

        Me.services = New System.ComponentModel.Design.ServiceContainer(parentProvider)

        'Initialize the RecordID with a valid value
        Me.RecordID = 0

    End Sub 'New

    ''' <summary>
    ''' Defaults to 0 from the constructor; set it to the wanted recording ID between construction
    ''' and Show.
    ''' </summary>
    Public Property RecordID() As Integer

    Private Sub frmRetrieveHomeLink_Load(ByVal sender As System.Object, _
                                         ByVal e As System.EventArgs) Handles MyBase.Load
        ' Every exception except ThreadAbortException is swallowed here, and LoadMediaInfo's
        ' Boolean result is ignored, so a failed load still shows the form with whatever the
        ' designer put in the controls.
        Try
            ' Resolve the DirectLibraryDataSource Service.
            Dim datasource As Local.DirectLibraryDataSource = Me.GetService(Of Local.DirectLibraryDataSource)()

            ' Load media information
            LoadMediaInfo(datasource)
        Catch exReThrow As Threading.ThreadAbortException
            ' Mark as rethrow exception
            Throw exReThrow
        Catch
        End Try
    End Sub

#Region "Display content for selected text box"

    Private Sub txtDirectLink_Click(ByVal sender As Object, ByVal e As EventArgs) Handles txtDirectLink.Click
        txtDirectLink.SelectAll()
    End Sub

    Private Sub txtHtmlLink_Click(ByVal sender As Object, ByVal e As EventArgs) Handles txtHtmlLink.Click
        txtHtmlLink.SelectAll()
    End Sub

#End Region

#Region "Bottom buttons"

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Try
            ' The shell opens the link text with its default handler; an empty or malformed link
            ' throws, and the error only goes to the console.
            Process.Start(txtDirectLink.Text)
        Catch ex As Exception
            Console.WriteLine("Error ID: {D824BF47-F0DD-47df-99CE-CB4DFE7B001D}" & vbCrLf & ex.ToString)
        End Try
    End Sub

    Private Sub btnGo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnGo.MouseDown
        Try
            ' lstSmallButton holds the small button faces: index 0/1 are Go up/down, 2/3 are the
            ' copy buttons up/down. An out-of-range index is silently ignored by the empty Catch.
            btnGo.BackgroundImage = lstSmallButton.Images(1)
        Catch
        End Try
    End Sub

    Private Sub btnGo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnGo.MouseUp
        Try
            btnGo.BackgroundImage = lstSmallButton.Images(0)
        Catch
        End Try
    End Sub

    Private Sub btnGo_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGo.MouseLeave
        ' MouseLeave restores the up image as well as MouseUp, so the button does not stay drawn
        ' as pressed when the pointer is dragged off while held.
        Try
            btnGo.BackgroundImage = lstSmallButton.Images(0)
        Catch
        End Try
    End Sub

#End Region

#Region "Copy Direct Link"

    Private Sub btnCopyDirectLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyDirectLink.Click
        Try
            ' TextBox.Copy copies only the current selection, so the whole text is selected first;
            ' otherwise a partial or empty selection would be copied.
            txtDirectLink.SelectAll()
            txtDirectLink.Copy()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub btnCopyDirectLink_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnCopyDirectLink.MouseDown
        Try
            btnCopyDirectLink.BackgroundImage = lstSmallButton.Images(3)
        Catch
        End Try
    End Sub

    Private Sub btnCopyDirectLink_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnCopyDirectLink.MouseUp
        Try
            btnCopyDirectLink.BackgroundImage = lstSmallButton.Images(2)
        Catch
        End Try
    End Sub

    Private Sub btnCopyDirectLink_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopyDirectLink.MouseLeave
        Try
            btnCopyDirectLink.BackgroundImage = lstSmallButton.Images(2)
        Catch
        End Try
    End Sub

#End Region

#Region "Copy Embedded Link"

    Private Sub btnCopyEmbeddedLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyEmbeddedLink.Click
        Try
            txtHtmlLink.SelectAll()
            txtHtmlLink.Copy()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub btnCopyEmbeddedLink_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnCopyEmbeddedLink.MouseDown
        Try
            btnCopyEmbeddedLink.BackgroundImage = lstSmallButton.Images(3)
        Catch
        End Try
    End Sub

    Private Sub btnCopyEmbeddedLink_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnCopyEmbeddedLink.MouseUp
        Try
            btnCopyEmbeddedLink.BackgroundImage = lstSmallButton.Images(2)
        Catch
        End Try
    End Sub

    Private Sub btnCopyEmbeddedLink_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopyEmbeddedLink.MouseLeave
        Try
            btnCopyEmbeddedLink.BackgroundImage = lstSmallButton.Images(2)
        Catch
        End Try
    End Sub

#End Region

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub btnOK_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnOK.MouseDown
        Try
            ' Unlike the small buttons, the OK handlers check the image count before indexing, so
            ' an image list with too few images leaves the image unchanged without relying on the
            ' Catch.
            If lstButton.Images.Count > 1 Then
                btnOK.BackgroundImage = lstButton.Images(1)
            End If
        Catch
        End Try
    End Sub

    Private Sub btnOK_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnOK.MouseUp
        Try
            If lstButton.Images.Count > 0 Then
                btnOK.BackgroundImage = lstButton.Images(0)
            End If
        Catch
        End Try
    End Sub

    Private Sub btnOK_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.MouseLeave
        Try
            If lstButton.Images.Count > 0 Then
                btnOK.BackgroundImage = lstButton.Images(0)
            End If
        Catch
        End Try
    End Sub

#Region "Load media info form DataSource"

    ''' <summary>
    ''' Returns True once title and both links are copied into the form, False on any failure other
    ''' than a thread abort. The package is disposed after its values are copied into the controls.
    ''' </summary>
    Private Function LoadMediaInfo(ByVal datasource As FenviNor.ICvdbReader) As Boolean
        ' Here datasource can be null
        Try
            Using clkPkg As New FenviNor.ClkPackage
                ' Read record content from datasource if is set
                If (datasource Is Nothing) Then
                    ' No data source was resolved, so the record is read from LibraryMain's
                    ' database and data paths.
                    clkPkg.ReadLibraryRecord(False, Me.RecordID, _
                        LibraryMain.LibraryDatabasePath, LibraryMain.DataPath)
                Else
                    clkPkg.ReadLibraryRecord(Me.RecordID, datasource)
                End If

                ' Load Encoding Information into Form
                Me.Text = clkPkg.Title
                txtDirectLink.Text = clkPkg.HomeDirectLink
                txtHtmlLink.Text = clkPkg.HomeHtmlLink
            End Using

            ' Successfully loaded record
            Return True
        Catch exReThrow As Threading.ThreadAbortException
            ' Mark as rethrow exception
            Throw exReThrow
        Catch
            ' Failure
            Return False
        End Try
    End Function

#End Region

End Class

Friend NotInheritable Class frmAbout

  Public Sub New()
    ' This call is required by the Windows Form Designer.
    Me.InitializeComponent()
  End Sub

#Region "Form Event Handlers"
  Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    ' Set the title of the form.
    Dim str_application_title As String = String.Empty

    ' Falls back to the assembly name without its extension when no title is set.
    If My.Application.Info.Title <> "" Then
      str_application_title = My.Application.Info.Title
    Else
      str_application_title = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
    End If
    Me.Text = String.Format("About {0}", str_application_title)
    ' Initialize all of the text displayed on the About Box.
    Me.lbllProductName.Text = My.Application.Info.ProductName
    Me.lblVersion.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
    Me.lblCopyright.Text = My.Application.Info.Copyright
    Me.lblCompanyName.Text = My.Application.Info.CompanyName
    Me.txtDescription.Text = My.Application.Info.Description
    Return
  End Sub

  Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
    ' btnOk is also the CancelButton with DialogResult Cancel, so Esc closes the dialog. Close
    ' also covers a modeless Show.
    Me.Close()
  End Sub
#End Region

End Class

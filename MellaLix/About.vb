Imports System.IO

Public Class About

#Region "NativeMethods"

    Private Const CS_DROPSHADOW As Integer = &H20000

#End Region

#Region "Properties"

    ''' <summary>
    ''' Startup folder with a trailing backslash, so file names can be appended directly.
    ''' </summary>
    Private appPath As String = Application.StartupPath & "\"

    Protected Overloads Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams

            If About.IsWindowsXPOrAbove Then
                ' CreateParams is read when the window handle is created, so the shadow class
                ' style is in place before the window exists.
                cp.ClassStyle = cp.ClassStyle Or About.CS_DROPSHADOW
            End If

            Return cp
        End Get
    End Property

    Public Shared ReadOnly Property IsWindowsXPOrAbove() As Boolean
        Get
            Dim os As OperatingSystem = Environment.OSVersion
            ' Version 5.1 on the NT platform marks Windows XP; for example 6.1 compares greater
            ' and passes, while 5.0 fails.
            Return (os.Platform = PlatformID.Win32NT) And (os.Version.CompareTo(New Version(5, 1, 0, 0)) >= 0)
        End Get
    End Property


#End Region


#Region "Constructors"
    ''' <summary>
    ''' The labels are created by InitializeComponent, so filling them has to come after it.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitializeLibraryInfoControls()
    End Sub

#End Region

    Private Sub About_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub About_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        Me.Close()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub


    Private Sub lnkEula_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkEula.LinkClicked
        Try
            ' The file is marked read-only before it is opened; a missing file makes this throw,
            ' and the catch uses File.Exists to pick the message.
            File.SetAttributes(appPath & "ElvaRiaUserLicense.rtf", IO.FileAttributes.ReadOnly)
            System.Diagnostics.Process.Start(appPath & "ElvaRiaUserLicense.rtf")
        Catch ex As Exception
            If System.IO.File.Exists(appPath & "ElvaRiaUserLicense.rtf") = True Then
                ' The version label text doubles as the message box caption.
                MsgBox("The End-User Licence Agreement could not be opened.", MsgBoxStyle.Information, lblVersionNumber.Text)
            Else
                MsgBox("The End-User Licence Agreement could not be located.", MsgBoxStyle.Information, lblVersionNumber.Text)
            End If
        End Try
    End Sub

#Region "public Methods"
    Private Sub InitializeLibraryInfoControls()

        If ElvaRia.Components.Configuration.CConfig.Library.ShowFullVersionNumber Then
            Me.Text = String.Format("About {0} ({1})", LibraryInfoReader.GetProductName, ElvaRia.Resources.LocalWebSite)
        Else
            Me.Text = String.Format("About {0}", LibraryInfoReader.GetProductName)
        End If

        lblCopyrightInfo.Text = LibraryInfoReader.GetCopyrightInfo
        lblVersionNumber.Text = String.Format("Version {0}", LibraryInfoReader.GetLibraryVersion.ToString(4))

        Dim myClkLicense As New FenviNor.CvLicense

        ' A license with an empty name counts as unregistered, and the title label explains why
        ' depending on whether this is a library server.
        If myClkLicense Is Nothing OrElse String.IsNullOrEmpty(myClkLicense.Name) Then

            If LibraryInfoReader.IsLibraryServer Then
                lblLicenseNameTitle.Text = "(ElvaRia Publisher is not registered)"
                lblLicenseName.Text = String.Empty
            Else
                lblLicenseNameTitle.Text = "(Not connected to ElvaRia Publisher Service)"
                lblLicenseName.Text = String.Empty
            End If
        Else
            lblLicenseName.Text = myClkLicense.Name
            ' The expiry label is only filled for a named license; otherwise it keeps its designer
            ' text.
            lblExpiryDate.Text = String.Format("Expiry: {0}", myClkLicense.ExpiryDate.ToShortDateString)
        End If
    End Sub
#End Region

End Class

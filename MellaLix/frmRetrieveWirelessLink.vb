' Builds two shareable links for one media record: a direct URL and an HTML script tag. Each is
' made by putting a cache server address read from the registry and the record's MediaID into
' placeholder templates. On Load, LoadMediaInfo fills the two text boxes only when the address and
' each link are non-empty, then reads the library record to set the window caption. MediaID and
' DatabasePath must be set before the form loads, since Load reads both. The buttons copy a link,
' open the direct link or close the form, and swap images from two image lists to show a pressed
' state.
Imports FenviNor
Imports Microsoft.Win32

Friend Class frmRetrieveWirelessLink


    Private Const CACHE_URL As String = "http://{93618D1C-71E3-4119-8AF7-4F62B78DF099}:9053/Player.htm?{A1778BA9-72A9-4a71-85BC-7F16F52BD470}"
    ''' <summary>
    ''' Uses the same two placeholders inside a script tag pointing at e.js, so this result is meant
    ''' to be pasted into a web page rather than opened.
    ''' </summary>
    Private Const EMBEDDED_CACHE_URL As String = "<script src=""http://{93618D1C-71E3-4119-8AF7-4F62B78DF099}:9053/e.js?{A1778BA9-72A9-4a71-85BC-7F16F52BD470}""></script>"
    ''' <summary>
    ''' String.Replace matches ordinally, so these must match the text inside both templates
    ''' exactly, character for character.
    ''' </summary>
    Private Const CACHE_URL_PARA_HOST As String = "{93618D1C-71E3-4119-8AF7-4F62B78DF099}"
    Private Const CACHE_URL_PARA_RECORD_ID As String = "{A1778BA9-72A9-4a71-85BC-7F16F52BD470}"


    ''' <summary>
    ''' Stays 0 if no caller sets MediaID before Load, and then flows into both links and into
    ''' ReadLibraryRecord.
    ''' </summary>
    Private intMediaID As Integer = 0
    Public Property MediaID() As Integer
        Get
            Return intMediaID
        End Get
        Set(ByVal value As Integer)
            intMediaID = value
        End Set
    End Property

    Private strDbPath As String = String.Empty
    Public Property DatabasePath() As String
        Get
            Return strDbPath
        End Get
        Set(ByVal value As String)
            ' The path is resolved against the working directory at assignment time, so later
            ' directory changes do not affect it. GetFullPath throws on Nothing or an empty
            ' string.
            strDbPath = System.IO.Path.GetFullPath(value)
        End Set
    End Property

    Private Sub frmRetrieveWirelessLink_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any failure is swallowed so the form still opens. This can leave partial results, such
        ' as links shown but the caption not set when reading the record fails.
        Try
            Call LoadMediaInfo()
        Catch ex As Exception
            'NOP
        End Try
    End Sub

    Private Sub txtDirectLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDirectLink.Click
        ' Selecting everything on click lets the user copy the whole link with one shortcut.
        txtDirectLink.SelectAll()
    End Sub

    Private Sub txtHtmlLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHtmlLink.Click
        txtHtmlLink.SelectAll()
    End Sub

    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Try
            ' The URL is handed to the shell's default handler. When no server address was found
            ' the box holds no link, so Start throws and the error only goes to the console.
            System.Diagnostics.Process.Start(txtDirectLink.Text)
        Catch ex As Exception
            Console.WriteLine("Error ID: {D824BF47-F0DD-47df-99CE-CB4DFE7B001D}" + vbCrLf + ex.ToString)
        End Try
    End Sub

    Private Sub btnGo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnGo.MouseDown
        Try
            ' In lstSmallButton, index 1 is the pressed image for Go and 0 the normal one.
            ' MouseLeave also restores 0, so dragging off while held does not leave the button
            ' looking pressed.
            btnGo.BackgroundImage = lstSmallButton.Images(1)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnGo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnGo.MouseUp
        Try
            btnGo.BackgroundImage = lstSmallButton.Images(0)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnGo_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGo.MouseLeave
        Try
            btnGo.BackgroundImage = lstSmallButton.Images(0)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnCopyDirectLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopyDirectLink.Click
        Try
            ' Copy takes only the current selection, so SelectAll must run first.
            txtDirectLink.SelectAll()
            txtDirectLink.Copy()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub btnCopyDirectLink_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnCopyDirectLink.MouseDown
        Try
            ' The copy buttons share lstSmallButton but use index 3 for pressed and 2 for normal.
            btnCopyDirectLink.BackgroundImage = lstSmallButton.Images(3)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnCopyDirectLink_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnCopyDirectLink.MouseUp
        Try
            btnCopyDirectLink.BackgroundImage = lstSmallButton.Images(2)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnCopyDirectLink_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopyDirectLink.MouseLeave
        Try
            btnCopyDirectLink.BackgroundImage = lstSmallButton.Images(2)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnCopyEmbeddedLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopyEmbeddedLink.Click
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
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnCopyEmbeddedLink_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnCopyEmbeddedLink.MouseUp
        Try
            btnCopyEmbeddedLink.BackgroundImage = lstSmallButton.Images(2)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnCopyEmbeddedLink_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopyEmbeddedLink.MouseLeave
        Try
            btnCopyEmbeddedLink.BackgroundImage = lstSmallButton.Images(2)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Call Me.Close()
    End Sub

    Private Sub btnOK_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnOK.MouseDown
        Try
            ' The OK button uses the separate lstButton list, with 1 for pressed and 0 for normal.
            btnOK.BackgroundImage = lstButton.Images(1)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnOK_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnOK.MouseUp
        Try
            btnOK.BackgroundImage = lstButton.Images(0)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnOK_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.MouseLeave
        Try
            btnOK.BackgroundImage = lstButton.Images(0)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LoadMediaInfo()
        Dim strServerAddress As String = String.Empty
        Dim strDirectLink As String = String.Empty
        Dim strEmbeddedLink As String = String.Empty

        strServerAddress = GetServerAddress()

        ' Without an address, neither text box is changed and both keep their existing text.
        If strServerAddress.Length > 0 Then
            strDirectLink = GetWirelessLink(strServerAddress)
            If strDirectLink.Length > 0 Then
                txtDirectLink.Text = strDirectLink
            End If

            strEmbeddedLink = GetEmbeddedWirelessLink(strServerAddress)
            If strEmbeddedLink.Length > 0 Then
                txtHtmlLink.Text = strEmbeddedLink
            End If
        End If

        ' Using disposes the package even if ReadLibraryRecord throws. That exception then reaches
        ' the empty handler in Load.
        Using package As New ClkPackage
            package.ReadLibraryRecord(Me.MediaID, strDbPath)
            Me.Text = package.Title
        End Using
    End Sub

    Private Function GetServerAddress() As String
        Dim strMacAddress As String = String.Empty
        Dim keyCvWireless As RegistryKey = Nothing
        Try
            ' The key is opened read-only. A missing key gives Nothing, and a missing value falls
            ' back to String.Empty, so both cases produce an empty address.
            keyCvWireless = Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Home", False)
            If keyCvWireless IsNot Nothing Then
                strMacAddress = CStr(keyCvWireless.GetValue("CacheServerAddress", String.Empty))
            End If
            Return strMacAddress
        Catch exThread As Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            Return String.Empty
        Finally
            ' Finally runs after the Return too, so the key is closed on every path.
            If keyCvWireless IsNot Nothing Then
                keyCvWireless.Close()
            End If
        End Try
    End Function

    Private Function GetWirelessLink(ByVal lpStrSvrAddress As String) As String
        Try
            Return CACHE_URL.Replace(CACHE_URL_PARA_HOST, lpStrSvrAddress).Replace(CACHE_URL_PARA_RECORD_ID, intMediaID.ToString)
        Catch exThread As Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Private Function GetEmbeddedWirelessLink(ByVal lpStrSvrAddress As String) As String
        Try
            ' The same substitution runs on the script-tag template, so both links always carry
            ' the same host and ID.
            Return EMBEDDED_CACHE_URL.Replace(CACHE_URL_PARA_HOST, lpStrSvrAddress).Replace(CACHE_URL_PARA_RECORD_ID, intMediaID.ToString)
        Catch exThread As Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function


End Class

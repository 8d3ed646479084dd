' Finds the ElvaRia 24-7 share and then launches TalmeNexManager.exe from the application folder.
' Load reads the server name from the 24-7 registry key and turns it into a UNC path in the hidden
' text box. It then queues DirectPathCheck on a thread-pool thread. If that path holds a TalmeNex
' folder, the OK handler runs at once; otherwise HandleSearchComplete reveals the text box for
' manual entry. A visible Locating247Label marks manual mode, in which okButton_Click rechecks the
' folder and saves the path as 247Server under the ElvaRia Library key before launching.
' SearchNetwork runs a network search whose events reach the same handlers, with Found247Server
' shared between them.
Imports Microsoft.Win32
Partial Public Class Locate247Form

    ''' <summary>
    ''' Set by HandleFound247; once True, progress messages stop and the search-complete handler
    ''' skips bringing the manual inputs to the front.
    ''' </summary>
    Private Found247Server As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Private Sub Locate247Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Kept hidden at the start so the OK handler treats the path as found automatically until
        ' a failed check reveals them.
        Locating247Label.Visible = False
        Location247TxtBox.Visible = False

        ' The parent is opened writable so the 24-7 subkey can be created under Software\ElvaRia
        ' when it is absent.
        Dim key As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\ElvaRia\ElvaRia 24-7", False)
        If (IsNothing(key)) Then
            Dim parentKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\ElvaRia", True)
            key = parentKey.CreateSubKey("ElvaRia 24-7")
            parentKey.Close()
        End If

        Dim sPath247 As String
        ' "null" is the default for a missing Name value. A missing, "null" or blank Name all
        ' fall back to \\TALMENEX.
        If key.GetValue("Name", "null").ToString.Trim() = "null" Or key.GetValue("Name", "null").ToString.Trim() = "" Then
            sPath247 = "\\TALMENEX"
        Else
            sPath247 = key.GetValue("Name", "null").ToString.Trim()
        End If
        key.Close()
        ' Ensures a UNC prefix, so a stored Name of SERVER01 becomes \\SERVER01.
        If Not sPath247.StartsWith("\\") Then
            sPath247 = sPath247.Insert(0, "\\")
        End If

        Location247TxtBox.Text = sPath247

        ' The text box is filled first because DirectPathCheck reads its path from the worker
        ' thread.
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Me.DirectPathCheck)
    End Sub
    ''' <summary>
    ''' Runs on the thread-pool thread queued by Load; any exception is only written to the console
    ''' and leaves the form unchanged.
    ''' </summary>
    Public Sub DirectPathCheck(ByVal state As Object)
        Try
            StatusLabel.Text = "Checking direct path : " + Location247TxtBox.Text
            ' The server counts as found only when the TalmeNex folder exists, e.g.
            ' \\TALMENEX\TalmeNex.
            If System.IO.Directory.Exists(Location247TxtBox.Text + "\TalmeNex") Then

                StatusLabel.Text = "Path : " + Location247TxtBox.Text + "  was found"
                okButton.Enabled = True
                ' Called while the manual inputs are still hidden, so the handler skips the
                ' registry save and goes straight to launching the manager.
                Me.okButton_Click(Me, New EventArgs())

            Else
                StatusLabel.Text = "Path not found..attempting to search network.."
                ' Passing Nothing reuses the search-complete handler to switch to manual entry
                ' without a network search.
                HandleSearchComplete(Nothing)
                Application.DoEvents()
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs Initialise on its own thread. Results arrive through the three handlers attached
    ''' below.
    ''' </summary>
    Public Sub SearchNetwork()
        Dim network As New clsNetwork()

        AddHandler network.Found247Server, AddressOf HandleFound247
        AddHandler network.FoundNetworkMachine, AddressOf HandleFoundNetworkComputer
        AddHandler network.NetworkSearchComplete, AddressOf HandleSearchComplete

        Dim thread As New System.Threading.Thread(AddressOf network.Initialise)
        thread.Start()

    End Sub


    ''' <summary>
    ''' Records the find so later network events stop updating the status. It then runs the OK
    ''' handler, which saves the path only if manual mode is already showing.
    ''' </summary>
    Public Sub HandleFound247(ByVal sender As Object)
        StatusLabel.Text = "24-7 Machine found"
        Found247Server = True
        okButton.Enabled = True
        Me.okButton_Click(Me, New EventArgs())
    End Sub

    Public Sub HandleFoundNetworkComputer(ByVal sender As Object, ByVal eventArgs As Object)
        If Not Found247Server Then
            StatusLabel.Text = "Path not found..attempting to search network.. " + vbCrLf + eventArgs.ToString()
        End If
    End Sub

    Public Sub HandleSearchComplete(ByVal sender As Object)

        ' With no server found, the inputs are also brought in front of other controls; the steps
        ' after this block run either way.
        If Not Found247Server Then
            Locating247Label.Visible = True
            Location247TxtBox.Visible = True
            Locating247Label.BringToFront()
            Location247TxtBox.BringToFront()

        End If
        Application.DoEvents()
        Locating247Label.Visible = True
        Location247TxtBox.Visible = True
        StatusLabel.Text = "Could not locate ElvaRia 24-7. Please enter the location manually."
        okButton.Enabled = True

    End Sub

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        Try

            '*************************************************************
            '	Save the 247 location to the registry if the user has manually provided us with it
            If (Locating247Label.Visible) Then

                Me.Cursor = Cursors.WaitCursor
                StatusLabel.Text = "Checking direct path : " + Location247TxtBox.Text
                Application.DoEvents()
                If Not System.IO.Directory.Exists(Location247TxtBox.Text + "\TalmeNex") Then
                    StatusLabel.Text = "ElvaRia Publisher could not find ElvaRia 24-7 at " + Location247TxtBox.Text + " please try again"
                    Application.DoEvents()
                    Me.Cursor = Cursors.Default
                    ' Returns with the form still open so the user can correct the path and press
                    ' OK again.
                    Return

                End If

                ' A missing ElvaRia Library key is raised so the catch below reports it, and
                ' the manager is not started.
                Dim localMachineKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\ElvaRia\ElvaRia Library", True)
                If IsNothing(localMachineKey) Then
                    Throw New ApplicationException("Could not detect the registry key: ElvaRia Library.")
                End If

                localMachineKey.SetValue("247Server", Location247TxtBox.Text)
                localMachineKey.Close()

            End If

            '*************************************************************
            '	Start the 24-7 Server Program
            Me.Cursor = Cursors.Default

            ' The manager must sit in the same folder as this executable; the form closes whether
            ' or not it is found.
            If System.IO.File.Exists(Application.StartupPath + "\TalmeNexManager.exe") Then
                System.Diagnostics.Process.Start(Application.StartupPath + "\TalmeNexManager.exe")

                Me.Close()
            Else
                MsgBox("ElvaRia Publisher was unable to locate the ElvaRia 24-7 Manager application.", MsgBoxStyle.Critical, "ElvaRia Publisher")
                Me.Close()
                Return

            End If

        Catch ex As Exception
            MsgBox("ElvaRia Publisher encountered an error : " + ex.Message, MsgBoxStyle.OkOnly, "ElvaRia Publisher")
        End Try
    End Sub

    Private Sub Locate247Form_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter acts like the OK button, including the manual-mode path check and save.
            okButton_Click(Me, e)
        End If
    End Sub

    Private Sub Location247TxtBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Location247TxtBox.KeyDown
        If e.KeyCode = Keys.Enter Then
            okButton_Click(Me, e)
        End If
    End Sub

    Private Sub btnCancel_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Disposing closes the form without saving or launching anything.
        Me.Dispose()
    End Sub

End Class

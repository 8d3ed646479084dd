' Reads the data feed settings from a machine-wide registry key when the form loads, lets the user
' switch the feed on or off and pick a target folder, and writes the settings back on Apply or OK.
' Two fields link the handlers. DatafeedTextPath holds only the chosen folder, while the text box
' shows that folder plus the feed file name. changesMade records whether anything was edited, so
' that saving asks once for a service restart.
Imports Microsoft.Win32

Public Class DataExporterOptionsForm
    Dim changesMade As Boolean = False
    Dim DatafeedTextPath As String

    ''' <summary>
    ''' Toggling counts as an edit, so Apply becomes available and the next save shows the restart
    ''' prompt.
    ''' </summary>
    Private Sub DatafeedCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DatafeedCheckbox.CheckedChanged
        DatafeedTextBox.Enabled = DatafeedCheckbox.Checked
        XmlBrowseButton.Enabled = DatafeedCheckbox.Checked
        applyButton.Enabled = True
        changesMade = True
    End Sub

    Private Sub DataExporterOptionsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim myKey As RegistryKey
        Try
            ' If the key cannot be opened or created, the form keeps its designer defaults.
            myKey = Registry.LocalMachine.CreateSubKey("Software\\ElvaRia\\ElvaRia Library")
        Catch ex As Exception
            Return
        End Try

        ' A missing value reads as an empty string, so the feed counts as on unless the value is
        ' exactly "0".
        If CStr(myKey.GetValue("FeedXML")) = "0" Then
            DatafeedCheckbox.Checked = False
        Else
            DatafeedCheckbox.Checked = True
        End If

        ' Defaults to the database folder. The trailing-backslash test keeps one separator:
        ' "C:\Data" gives "C:\Data\ElvaRiaDataFeed.xml".
        If CStr(myKey.GetValue("FeedXMLPath", IO.Path.GetDirectoryName(LibraryMain.LibraryDatabasePath))).EndsWith("\") Then
            DatafeedTextBox.Text = CStr(myKey.GetValue("FeedXMLPath", IO.Path.GetDirectoryName(LibraryMain.LibraryDatabasePath))) & "ElvaRiaDataFeed.xml"
            ' Only the folder is kept. SaveSettings writes this field, not the text box contents.
            DatafeedTextPath = CStr(myKey.GetValue("FeedXMLPath", IO.Path.GetDirectoryName(LibraryMain.LibraryDatabasePath)))
        Else
            DatafeedTextBox.Text = CStr(myKey.GetValue("FeedXMLPath", IO.Path.GetDirectoryName(LibraryMain.LibraryDatabasePath))) & "\ElvaRiaDataFeed.xml"
            DatafeedTextPath = CStr(myKey.GetValue("FeedXMLPath", IO.Path.GetDirectoryName(LibraryMain.LibraryDatabasePath)))
        End If

        myKey.Close()

        DatafeedTextBox.Enabled = DatafeedCheckbox.Checked
        XmlBrowseButton.Enabled = DatafeedCheckbox.Checked

    End Sub

    Private Sub applyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles applyButton.Click
        SaveSettings()
        applyButton.Enabled = False
    End Sub

    Private Sub cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles closeButton.Click
        Me.Close()
    End Sub

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        SaveSettings()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Both Apply and OK call this. Any registry or message error is swallowed, so a failed save
    ''' shows nothing.
    ''' </summary>
    Private Sub SaveSettings()
        Try
            Dim myKey As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\\ElvaRia\\ElvaRia Library")

            If DatafeedCheckbox.Checked Then
                myKey.SetValue("FeedXML", "1")
                myKey.SetValue("FeedXMLPath", DatafeedTextPath)
            Else
                ' When the feed is off, the stored path is left as it was.
                myKey.SetValue("FeedXML", "0")
            End If
            myKey.Close()

            If changesMade Then
                MsgBox("Please restart ElvaRia Publisher Service to initialise these changes", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                ' Reset so the restart prompt appears once per batch of edits, not on every later
                ' save.
                changesMade = False
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub XmlBrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XmlBrowseButton.Click
        Dim myFolderBrowser As New FolderBrowserDialog
        myFolderBrowser.Description = "Please select a target path for the ElvaRia Publisher XML Data Feed"

        ' Cancelling the dialog leaves the path, the text box and the edit flag unchanged.
        If myFolderBrowser.ShowDialog() = DialogResult.OK Then
            ' Same separator rule as on load: "D:\" gives "D:\ElvaRiaDataFeed.xml".
            If myFolderBrowser.SelectedPath.EndsWith("\") Then
                DatafeedTextBox.Text = myFolderBrowser.SelectedPath & "ElvaRiaDataFeed.xml"
            Else
                DatafeedTextBox.Text = myFolderBrowser.SelectedPath & "\ElvaRiaDataFeed.xml"
            End If
            DatafeedTextPath = myFolderBrowser.SelectedPath
            applyButton.Enabled = True
            changesMade = True
        End If
    End Sub
End Class

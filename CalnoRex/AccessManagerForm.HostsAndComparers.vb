' Manages the list of LDAP hosts through a small set of modes selected by button captions: Add
' LDAP Host and Save Host Info, Edit Host and Save, and Remove Host and Cancel. The non-remove
' branch of RemoveHost_Click is the shared path that puts the idle layout back. Host records live
' in an XML file. AccessManagerConfigurationManager reads and writes them, except during removal,
' which edits the file directly as a DataSet. After every change the combo box is reloaded, and
' selecting an address fills the credential boxes from the file. Other handlers write settings to
' the local machine registry, manage tooltips and set tree node images, and helpers find a free
' power-of-two access value, patch a SID, map ratings and order chapter and resource nodes.
Imports System.Runtime.InteropServices

Imports ElvaRia.UserAuthentication
Imports System.IO
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System.DirectoryServices
Imports ElvaRia.CvControls
Imports TreeViewMS
Imports FenviNor
Imports ElvaRia.CvControls.CoverFlow

Partial Public Class AccessManagerForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Delegate types whose signatures take a progress increment, a node to refresh, a target
    ''' collection with a node to insert, and a tree view to select in.
    ''' </summary>
    Private Delegate Sub IncrementProgressBarDelegate(ByVal increment As Integer)
    Private Delegate Sub RefreshTree(ByVal nodes As TreeNode)
    Private Delegate Sub addNodeDelegate(ByVal nodeCollection As TreeNodeCollection, ByVal insertNode As TreeNode)
    Private Delegate Sub selectNodeDelegate(ByVal sourceTreeView As TreeView)

    'This could be used to convert a DN string to a CN string as a long distinguished name of 'CN=John,OU=This,Ou=That' represents a user John in groups 'That' and 'This'.


    Private Sub RemoveHost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveHostButton.Click

        ' Captured before anything changes, because the cancel branch below reloads the items and
        ' needs this index to restore the selection afterwards.
        Dim currentSelectedHostComboBoxIndex As Int32 = HostComboBox.SelectedIndex

        Try


            ' The caption decides the mode. While adding or editing, this button reads Cancel, so
            ' the same handler either deletes a host or leaves the current mode.
            If RemoveHostButton.Text = "Remove Host" Then

                If MsgBoxResult.No = MsgBox("Are you sure you want to remove : " & vbCrLf & vbCrLf & HostComboBox.SelectedItem, MsgBoxStyle.YesNo, Me.Text) Then
                    Exit Sub
                End If

                Dim datasetLDAP As DataSet = Nothing
                Dim datatableLDAP As DataTable = Nothing
                Try
                    ' The DataSet is created before ReadXml, so if the file is missing the catch
                    ' can still add an empty LDAPHost table and write a fresh file. A file that
                    ' fails to parse is left as it is and the error is passed on.
                    datasetLDAP = New DataSet("LDAPHosts")
                    datasetLDAP.ReadXml(CvLibraryServerInfo.HostConfigurationFilePath)
                Catch ex As Exception
                    If File.Exists(CvLibraryServerInfo.HostConfigurationFilePath) Then Throw
                    datasetLDAP.Tables.Add("LDAPHost")
                    datatableLDAP = datasetLDAP.Tables("LDAPHost")
                    datatableLDAP.Columns.Add("LDAPHostAddress")
                    datatableLDAP.Columns.Add("Username")
                    datatableLDAP.Columns.Add("Password")
                    datasetLDAP.WriteXml(CvLibraryServerInfo.HostConfigurationFilePath)
                End Try

                Dim rowToRemove As DataRow = Nothing

                ' The row to delete is found by comparing the selected address with each
                ' LDAPHostAddress. If several rows share that address, the last one seen is kept.
                If datasetLDAP.Tables.Contains("LDAPHost") Then
                    datatableLDAP = datasetLDAP.Tables("LDAPHost")
                    Dim rowLDAP As DataRow
                    For Each rowLDAP In datatableLDAP.Rows

                        If HostComboBox.SelectedItem = rowLDAP("LDAPHostAddress") Then
                            rowToRemove = rowLDAP
                        End If

                    Next
                End If

                datatableLDAP.Rows.Remove(rowToRemove)

                ' The whole DataSet is written back, replacing the file's contents with the
                ' remaining rows.
                datasetLDAP.WriteXml(CvLibraryServerInfo.HostConfigurationFilePath)

                ' The cleared boxes stop the removed host's credentials from staying on screen
                ' until the list reload selects something else.
                userNameTextBox.Text = ""
                passwordTextBox.Text = ""

                RefreshHostList()
            Else

                ' Restores the idle layout after an add or an edit. It re-enables the buttons,
                ' locks the credential boxes and makes the combo box a non-editable drop-down list
                ' again.
                RemoveHostButton.Text = "Remove Host"
                refreshButton.Enabled = True
                AddHostButton.Enabled = True
                EditHostButton.Text = "Edit Host"
                EditHostButton.Enabled = True
                userNameTextBox.Enabled = False
                passwordTextBox.Enabled = False
                HostComboBox.DropDownStyle = ComboBoxStyle.DropDownList
                ' Only the add mode changes this caption. Cancelling an edit leaves the Add
                ' button's caption as it is.
                If AddHostButton.Text = "Save Host Info" Then
                    AddHostButton.Text = "Add LDAP Host"
                End If
                RemoveHostButton.Location = New Point(608, 64)
                EditHostButton.Location = New Point(608, 40)
                RemoveHostButton.Location = New Point(608, 64)
                refreshButton.Visible = True
                EditHostButton.Visible = True

                RefreshHostList()
                ' The saved index is reapplied only while it still fits the reloaded list. For
                ' example, with index 3 and three items, Count - 1 is 2, so no item is selected.
                If HostComboBox.Items.Count - 1 >= currentSelectedHostComboBoxIndex Then
                    HostComboBox.SelectedIndex = currentSelectedHostComboBoxIndex
                End If
            End If

        Catch ex As Exception
            ' Any failure, including an unreadable hosts file, is shown to the user and logged
            ' under this handler's fixed identifier string.
            MsgBox("Access Manager encountered an error " + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{4940FE07-C4CA-4376-8AA6-3263148AF260}")
        End Try

    End Sub

    ''' <summary>
    ''' Starts and saves a new host, depending on its caption, the way EditHostBtn_Click edits one.
    ''' While adding, Remove Host acts as Cancel; after saving, its cancel branch puts the buttons
    ''' back and reloads the list, and the new host is selected.
    ''' </summary>
    Private Sub AddHostButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddHostButton.Click
        ' The first click makes the combo box editable, so a new address can be typed. It also
        ' clears the fields and hides Edit and Refresh while the new host is being entered.
        If AddHostButton.Text = "Add LDAP Host" Then
            HostComboBox.DropDownStyle = ComboBoxStyle.Simple
            HostComboBox.Text = ""
            userNameTextBox.Text = ""
            passwordTextBox.Text = ""
            userNameTextBox.Enabled = True
            passwordTextBox.Enabled = True
            AddHostButton.Text = "Save Host Info"
            RemoveHostButton.Text = "Cancel"
            RemoveHostButton.Enabled = True
            RemoveHostButton.Location = New Point(608, 40)
            EditHostButton.Visible = False
            refreshButton.Enabled = False
            refreshButton.Visible = False
        Else
            ' Address and credentials are trimmed before saving. If the save fails, Exit Sub skips
            ' the restore steps, so the form stays in add mode with the typed values for another
            ' try.
            Dim newLdapHostInfo As New LdapHostInfo
            newLdapHostInfo.Address = HostComboBox.Text.Trim
            newLdapHostInfo.UserName = userNameTextBox.Text.Trim
            newLdapHostInfo.Password = passwordTextBox.Text.Trim

            Try
                AccessManagerConfigurationManager.AddLdapHostToXml(newLdapHostInfo)
            Catch ex As Exception
                MsgBox("Access Manager encountered an error " + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Critical, Me.Text)
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{5B0E2F4C-8D7A-4E19-9C3B-2A6F1D8E4C70}")
                Exit Sub
            End Try

            RemoveHost_Click(RemoveHostButton, e)
            ' Setting SelectedIndex raises SelectedIndexChanged, which loads that host's
            ' credentials from the file into the text boxes.
            HostComboBox.SelectedIndex = HostComboBox.Items.Count - 1
            RemoveHostButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Reloads HostComboBox with the addresses stored in hosts.xml; the caller picks the selection.
    ''' </summary>
    Private Sub RefreshHostList()
        ' The items are cleared first, so the list always mirrors the file. Whatever was selected
        ' is lost and must be set again by the caller.
        HostComboBox.Items.Clear()
        For Each hostInfo As LdapHostInfo In AccessManagerConfigurationManager.ReadLDAPHostsListFromXML()
            HostComboBox.Items.Add(hostInfo.Address)
        Next
    End Sub

    Private Sub HostComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HostComboBox.SelectedIndexChanged
        Try
            ' The file is read again on each selection change, and credentials are matched by
            ' address text. With duplicate addresses, the last match wins. Read errors are only
            ' traced, not shown.
            Dim hostInfoList As List(Of LdapHostInfo) = AccessManagerConfigurationManager.ReadLDAPHostsListFromXML()
            For Each hostinfo As LdapHostInfo In hostInfoList
                If HostComboBox.Text = hostinfo.Address Then

                    userNameTextBox.Text = hostinfo.UserName
                    passwordTextBox.Text = hostinfo.Password

                End If
            Next
            ' With no hosts left, the credential boxes are blanked, so no values from a removed
            ' host remain.
            If HostComboBox.Items.Count = 0 Then
                userNameTextBox.Text = ""
                passwordTextBox.Text = ""

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.Message + ex.StackTrace)
        End Try

    End Sub

    Private Sub InitialiseHostInfo()
        RefreshHostList()
        If HostComboBox.Items.Count > 0 Then
            ' Selecting the first item already raises SelectedIndexChanged. The loop below then
            ' repeats the same address lookup to fill the credentials.
            HostComboBox.SelectedIndex = 0
            Dim hostInfoList As List(Of LdapHostInfo) = AccessManagerConfigurationManager.ReadLDAPHostsListFromXML()
            For Each hostinfo As LdapHostInfo In hostInfoList
                If HostComboBox.Text = hostinfo.Address Then

                    userNameTextBox.Text = hostinfo.UserName
                    passwordTextBox.Text = hostinfo.Password

                End If
            Next
        End If
    End Sub


    Private Sub HostComboBox_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles HostComboBox.MouseHover

    End Sub

    Private Sub HostComboBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles HostComboBox.MouseEnter

        'If tooptip is useful Show the tooltip. Useful only if the combobox is editable. (Dropdown style = simple)
        If HostComboBox.DropDownStyle = ComboBoxStyle.Simple Then
            tooltip1.Style = CBalloonToolTip.ttStyleEnum.TTBalloon 'The choices are Balloon and Default
            tooltip1.Icon = CBalloonToolTip.ttIconType.TTIconInfo 'The other choices are Info, No Icon and warning
            tooltip1.Title = "LDAP Host"
            tooltip1.TipText = "Eg. LDAP://intranet.school.edu.au:389/DC=schoolname,DC=edu."
            tooltip1.PopupOnDemand = True

            ' The balloon is attached to the combo box's window handle and shown near its
            ' lower-right corner. MouseLeave destroys it, so each entry builds a fresh one.
            tooltip1.CreateToolTip(HostComboBox.Handle.ToInt32)
            tooltip1.Show(HostComboBox.Width - 5, HostComboBox.Height - 1, HostComboBox.Handle.ToInt32)
        End If
    End Sub

    Private Sub HostComboBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles HostComboBox.MouseLeave
        ' tooltip1 is also destroyed when the pointer leaves the groups tree, so both controls
        ' share this one tooltip object.
        tooltip1.Destroy()
    End Sub

    Private Sub diagnosticsBox_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles diagnosticsBox.Enter

    End Sub

    Private Sub EditHostBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditHostButton.Click
        If EditHostButton.Text = "Edit Host" Then

            ' The index and the original host values are stored in fields before editing starts.
            ' The Save click passes the stored values as the record to replace and returns to this
            ' index.
            m_CurrentSelectedHostComboBoxIndex = HostComboBox.SelectedIndex

            If m_CurrentLdapHostInfo Is Nothing Then
                m_CurrentLdapHostInfo = New LdapHostInfo
            End If

            ' SelectedItem must be set here. The address is trimmed the same way as the new
            ' values, so the old and new records compare on equal terms.
            m_CurrentLdapHostInfo.Address = HostComboBox.SelectedItem.ToString.Trim
            m_CurrentLdapHostInfo.UserName = userNameTextBox.Text.Trim
            m_CurrentLdapHostInfo.Password = passwordTextBox.Text.Trim

            HostComboBox.DropDownStyle = ComboBoxStyle.Simple
            AddHostButton.Enabled = False
            RemoveHostButton.Text = "Cancel"
            EditHostButton.Text = "Save"
            refreshButton.Enabled = False
            userNameTextBox.Enabled = True
            passwordTextBox.Enabled = True

            EditHostButton.Location = New Point(608, 16)
            RemoveHostButton.Location = New Point(608, 40)

            refreshButton.Visible = False

        Else

            ' This is the snapshot taken on the first click, not the current screen values, which
            ' may already hold the edited address.
            Dim oldLdapHostInfo As LdapHostInfo = m_CurrentLdapHostInfo

            Dim newLdapHostInfo As New LdapHostInfo
            newLdapHostInfo.Address = HostComboBox.Text.Trim
            newLdapHostInfo.UserName = userNameTextBox.Text.Trim
            newLdapHostInfo.Password = passwordTextBox.Text.Trim

            Try
                ' If the update fails, the handler exits before the layout is restored, leaving
                ' the form in edit mode with the user's changes in place.
                AccessManagerConfigurationManager.UpdateLdapHostFromXml(oldLdapHostInfo, newLdapHostInfo)
            Catch ex As Exception
                MsgBox("Access Manager encountered an error " + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Critical, Me.Text)
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{A3C7D91E-6F24-4B58-B0E2-7D1C5F9A3E86}")
                Exit Sub
            End Try

            HostComboBox.DropDownStyle = ComboBoxStyle.DropDownList
            AddHostButton.Enabled = True
            RemoveHostButton.Text = "Remove Host"
            EditHostButton.Text = "Edit Host"
            refreshButton.Enabled = True
            userNameTextBox.Enabled = False
            passwordTextBox.Enabled = False

            EditHostButton.Location = New Point(608, 40)
            RemoveHostButton.Location = New Point(608, 64)

            refreshButton.Visible = True

            RefreshHostList()
            ' Reselects the host by its position before editing. This assumes the update keeps the
            ' host's place in the file order.
            HostComboBox.SelectedIndex = m_CurrentSelectedHostComboBoxIndex

        End If
    End Sub

    Private Sub elvaRiaGroupsTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles elvaRiaGroupsTreeView.AfterSelect

    End Sub

    Private Sub elvaRiaGroupsTreeView_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles elvaRiaGroupsTreeView.MouseHover

    End Sub

    Private Sub elvaRiaGroupsTreeView_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles elvaRiaGroupsTreeView.MouseLeave
        tooltip1.Destroy()

    End Sub

    Private Sub elvaRiaGroupsTreeView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles elvaRiaGroupsTreeView.MouseMove


        Dim selectedNode As TreeNode = elvaRiaGroupsTreeView.GetNodeAt(e.X, e.Y)
        Try
            Dim item As TreeNode = elvaRiaGroupsTreeView.GetNodeAt(e.X, e.Y)
            ' HoveredItem holds the last node under the pointer. The tip text is only reset when
            ' the pointer moves to a different node or to empty space, not on every mouse move.
            If item IsNot HoveredItem Then
                HoveredItem = item
                If item Is Nothing Then
                    tooltip2.SetToolTip(Me.elvaRiaGroupsTreeView, "")
                Else
                    ' The hovered node's Tag is shown as its tooltip text.
                    tooltip2.SetToolTip(Me.elvaRiaGroupsTreeView, CStr(selectedNode.Tag))
                End If
            End If


        Catch ex As Exception

            Trace.WriteLine(ex.Message + ex.StackTrace)
        End Try

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Function convertDNtoCN(ByVal DN As String) As String
        ' Keeps the text before the first comma. For example, "CN=John,OU=This" gives "CN=John",
        ' and a string with no comma is returned whole.
        Return DN.Split(",")(0)
    End Function

    Private Sub LDAPTools_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LDAPTools.Click

    End Sub


    Private Sub LDAPEnableBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LDAPEnableBtn.Click
        Try

            Dim regkey As Microsoft.Win32.RegistryKey
            regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Elvaria\ElvaRia Library", True)
            ' A missing value compares equal to "" here, so it is created as "0". From then on,
            ' each click swaps "0" and "1" and sets the caption to match. Other values leave the
            ' key unchanged.
            If regkey.GetValue("LDAPEnabled") = "" Then
                regkey.SetValue("LDAPEnabled", "0")
                LDAPEnableBtn.Text = "Enable Access Manager"
            ElseIf regkey.GetValue("LDAPEnabled") = "1" Then
                regkey.SetValue("LDAPEnabled", "0")
                LDAPEnableBtn.Text = "Enable Access Manager"
            ElseIf regkey.GetValue("LDAPEnabled") = "0" Then
                regkey.SetValue("LDAPEnabled", "1")
                LDAPEnableBtn.Text = "Disable Access Manager"
            End If
            ' Any failure is logged without a message box, and the caption stays unchanged.
            regkey.Close()

        Catch ex As Exception
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{824953EC-CB96-4597-AC7C-9DC58610AC06}")
        End Try

    End Sub

    Private Sub ActiveDirectoryRadioBtn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActiveDirectoryRadioBtn.CheckedChanged

        Try
            Try
                Dim regkey As Microsoft.Win32.RegistryKey
                ' Registry failures are caught and logged in this inner block, so the label and
                ' profile settings below are still updated.
                regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Elvaria\ElvaRia Library", True)

                regkey.SetValue("LDAP_Profile", "Active Directory")
                regkey.Close()

            Catch ex As Exception
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{D6D14109-3724-4C64-87EA-398C2946ED26}")
            End Try

            ' The label shows the profileBox selection, not the radio button's own text.
            currentProfileUsedLabel.Text = profileBox.SelectedItem

            SetProfileVariables()
        Catch ex As Exception
            MsgBox("Access Manager encountered an error " + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{82D96000-7035-4163-A32F-120163BD0F55}")

        End Try
    End Sub

    Private Sub eDirectoryRadioBtn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles eDirectoryRadioBtn.CheckedChanged
        Try
            Try
                Dim regkey As Microsoft.Win32.RegistryKey
                regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Elvaria\ElvaRia Library", True)

                regkey.SetValue("LDAP_Profile", "eDirectory")
                regkey.Close()


            Catch ex As Exception
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{CD506E8F-9352-42E7-B702-50F244DCE33E}")
            End Try

            currentProfileUsedLabel.Text = profileBox.SelectedItem

            SetProfileVariables()
        Catch ex As Exception
            MsgBox("Access Manager encountered an error " + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{3D811996-090B-4819-9A64-7D9CEEA45E9B}")

        End Try
    End Sub

    Private Function CreatePrimaryGroupSID(ByVal userSid As Byte(), ByVal primaryGroupID As Integer) As Byte()
        ' Writes the group ID's bytes, in BitConverter order, over the last bytes of the SID. The
        ' caller's array is changed in place and also returned.
        Dim byteGroup As Byte() = BitConverter.GetBytes(primaryGroupID)
        For i As Integer = 0 To byteGroup.Length - 1
            ' For a 28-byte SID and a 4-byte integer, i = 0 goes to index 28 - (4 - 0) = 24, and i
            ' = 3 goes to index 27.
            userSid.SetValue(byteGroup(i), userSid.Length - (byteGroup.Length - i))
        Next
        Return userSid
    End Function

    Private Function ConvertNZRatingToAURating(ByVal rating As String) As String
        ' Each listed New Zealand code is mapped to the Australian code one step lower on the
        ' list. Any other string is returned unchanged.
        Select Case rating
            Case "G"   ' NZ General
                Return "E" 'AU Exempt
            Case "PG"  ' NZ Parental Guidance
                Return "G" 'AU G
            Case "M"   ' NZ Mature Audience
                Return "PG" 'AU PG
            Case "R13" ' NZ Restricted - 13 years and over
                Return "M" 'AU M
            Case "R16" ' NZ Restricted - 16 years and over
                Return "MA" 'AU MA
            Case "R18" ' NZ Restricted - 18 years and over
                Return "R" 'AU R
            Case Else
                Return rating
        End Select
    End Function

    Public Function GetNextAvailableAccessValue() As Integer
        ' The values are single bits, and 2^29 is the highest allowed. Once doubling goes past it,
        ' no bit is free and -1 is returned.
        Dim maxAccessValue As Integer = &H20000000 '536870912
        Dim minAccessValue As Integer = 1
        Dim strSQL As String = "SELECT AccessValue FROM CV_AccessGroup ORDER BY AccessValue"
        Dim dbConnection As OleDb.OleDbConnection = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + CvLibraryServerInfo.DatabaseFilePath + ";Persist Security Info=False")
        Dim dbCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand(strSQL, dbConnection)
        Dim dbDataReader As OleDb.OleDbDataReader = Nothing
        Dim currentAccessValue As Long

        currentAccessValue = minAccessValue
        Try
            dbConnection.Open()
            ' CloseConnection closes the connection when the reader closes, and the explicit close
            ' after it is also harmless.
            dbDataReader = dbCommand.ExecuteReader(CommandBehavior.CloseConnection)

            While dbDataReader.Read()

                ' Rows come in ascending order, and the value doubles for each row that holds the
                ' current bit. Reading stops at the first gap. With rows 1, 2, 4, 16, the value
                ' goes 1, 2, 4, 8, then 16 differs from 8, so 8 is returned. An empty table
                ' returns 1.
                If dbDataReader.GetInt32(0) = currentAccessValue Then
                    currentAccessValue = currentAccessValue * 2
                    If currentAccessValue > maxAccessValue Then
                        currentAccessValue = -1
                        Exit While
                    End If
                Else
                    Exit While
                End If
            End While
            dbDataReader.Close()
            dbConnection.Close()
        Catch ex As Exception
            If dbDataReader IsNot Nothing Then dbDataReader.Close()
            dbConnection.Close()
            ' A database error returns -1, the same result as having no free bit, so callers see
            ' both as no value available.
            currentAccessValue = -1
        End Try

        Return currentAccessValue
    End Function

    Private Sub LessonTreeView_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles LessonTreeView.BeforeCollapse

        ' Nodes using image 2 are left alone. Every other node shows image 0 when collapsing and
        ' image 3 when expanding, both normally and when selected.
        If e.Node.ImageIndex <> 2 Then
            e.Node.ImageIndex = 0

            e.Node.SelectedImageIndex = 0

        End If
    End Sub

    Private Sub LessonTreeView_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles LessonTreeView.BeforeExpand
        If e.Node.ImageIndex <> 2 Then
            e.Node.ImageIndex = 3

            e.Node.SelectedImageIndex = 3

        End If
    End Sub

End Class


''' <summary>
''' Used as an IComparer for LibraryObjectChapterNode items. Both arguments must be of that type, or
''' the cast fails inside the Try.
''' </summary>
Friend Class chapterComparer
    Implements System.Collections.IComparer

    ''' <summary>
    ''' Orders by ChapterID, then by ParentVideoID. Zero is returned only when both match.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Try
            ' For example, with ChapterID 3 against 3 and ParentVideoID 5 against 7, no branch
            ' matches, so -1 is returned and x sorts first.
            If CType(x, LibraryObjectChapterNode).ChapterID > CType(y, LibraryObjectChapterNode).ChapterID Then
                Return 1
            ElseIf CType(x, LibraryObjectChapterNode).ChapterID = CType(y, LibraryObjectChapterNode).ChapterID And CType(x, LibraryObjectChapterNode).ParentVideoID = CType(y, LibraryObjectChapterNode).ParentVideoID Then
                Return 0
            ElseIf CType(x, LibraryObjectChapterNode).ChapterID = CType(y, LibraryObjectChapterNode).ChapterID And CType(x, LibraryObjectChapterNode).ParentVideoID > CType(y, LibraryObjectChapterNode).ParentVideoID Then
                Return 1
            End If
            Return -1
        Catch ex As Exception
            Trace.WriteLine(ex.Message + ex.StackTrace)
        End Try

    End Function
End Class

''' <summary>
''' The same ordering as chapterComparer, applied to LibraryObjectResourceNode items with ResourceID
''' as the first key.
''' </summary>
Friend Class resourceComparer
    Implements System.Collections.IComparer
    ''' <summary>
    ''' Orders by ResourceID, then by ParentVideoID. Zero is returned only when both match.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Try
            ' For example, ResourceID 2 against 9 fails every test and gives -1, while 9 against 2
            ' gives 1 from this first test.
            If CType(x, LibraryObjectResourceNode).ResourceID > CType(y, LibraryObjectResourceNode).ResourceID Then
                Return 1
            ElseIf CType(x, LibraryObjectResourceNode).ResourceID = CType(y, LibraryObjectResourceNode).ResourceID And CType(x, LibraryObjectResourceNode).ParentVideoID = CType(y, LibraryObjectResourceNode).ParentVideoID Then
                Return 0
            ElseIf CType(x, LibraryObjectResourceNode).ResourceID = CType(y, LibraryObjectResourceNode).ResourceID And CType(x, LibraryObjectResourceNode).ParentVideoID > CType(y, LibraryObjectResourceNode).ParentVideoID Then
                Return 1
            End If
            Return -1
        Catch ex As Exception
            Trace.WriteLine(ex.Message + ex.StackTrace)
        End Try

    End Function
End Class

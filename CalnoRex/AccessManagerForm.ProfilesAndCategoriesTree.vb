' Lets an administrator link directory groups to access groups, manage attribute-mapping profiles
' and browse the library's category tree. Dropping selected LDAP tree nodes onto an access-group
' node inserts one CV_AccessGroupEntity row per new DN, then PopulateElvaRiaGroups rebuilds that
' tree, and the duplicate checks read its child nodes. Profiles live in mappingDataset, which is
' loaded from and written back to the profile configuration file. New and Edit open the editor,
' isEditingProfile tells Save whether to add or update a row, and Save, Delete and Cancel all end
' in cancelButton_Click, which reloads the file and restores view mode. RefreshCategoriesTree
' reloads the dataset and rebuilds categories, library objects, chapters and resources through
' Invoke, keeping selection and expansion across the rebuild.
Imports ElvaRia.CvControls
Imports TreeViewMS
Imports System.IO
Imports System.Text
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports FenviNor
Imports System.Security.AccessControl
Imports System.Data.Odbc
Imports System.ServiceProcess
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading


Partial Public Class AccessManagerForm
    Inherits System.Windows.Forms.Form

    Private Sub ElvaRiaGroupsTreeView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles elvaRiaGroupsTreeView.DragDrop
        Try
            ' Apply is enabled before any insert, so it stays on even when every dropped group was
            ' already assigned or an insert fails.
            saveButton.Enabled = True
            ' The rows come from the whole multi-selection of the LDAP tree, not only from the
            ' single node DragOver checked, so each node is tested again below.
            Dim ldapNodes As ArrayList = ldapGroupsTreeView.SelectedNodes 'ArrayList of LDAPGroupNodes
            Dim ldapNode As New LDAPGroupNode

            Dim targetNode As AccessGroupNode
            Dim targetPoint As Point
            Dim sourceTreeView As TreeView = CType(sender, TreeView)
            ' Drop coordinates arrive in screen space and PointToClient converts them before
            ' hit-testing. GetNodeAt returns Nothing over empty space, and DragOver allows a drop
            ' only over an AccessGroupNode.
            targetPoint = sourceTreeView.PointToClient(New Point(e.X, e.Y))
            targetNode = elvaRiaGroupsTreeView.GetNodeAt(targetPoint)

            For Each ldapNode In ldapNodes
                ' Skips groups whose DN already sits under the target, so dropping the same
                ' selection twice adds no duplicate rows.
                If Not CheckIfExistsInElvaRiaGroup(ldapNode.getDN(), targetNode) Then
                    ' OleDb binds parameters by position, so the three Add calls below must keep
                    ' the order of the VALUES list.
                    Using addGroupAssignmentStmt As New OleDbCommand("INSERT INTO CV_AccessGroupEntity (DNIdentifier,Name,AccessGroupID) VALUES (@DNIdentifier,@Name,@AccessGroupID)", dbConn.DataConnection)
                        Try
                            ' The shared connection is opened and closed around each single
                            ' insert. Finally closes it even when the insert throws, and the
                            ' exception then reaches the outer Catch, ending the loop with earlier
                            ' rows already written.
                            dbConn.DataConnection.Open()
                            addGroupAssignmentStmt.Parameters.Add(New OleDbParameter("@DNIdentifier", OleDbType.LongVarChar))
                            addGroupAssignmentStmt.Parameters.Add(New OleDbParameter("@Name", OleDbType.LongVarChar))
                            addGroupAssignmentStmt.Parameters.Add(New OleDbParameter("@AccessGroupID", OleDbType.Integer))

                            addGroupAssignmentStmt.Parameters("@DNIdentifier").Value = ldapNode.getDN()
                            addGroupAssignmentStmt.Parameters("@Name").Value = ldapNode.Text
                            addGroupAssignmentStmt.Parameters("@AccessGroupID").Value = targetNode.ID

                            addGroupAssignmentStmt.ExecuteNonQuery()
                        Finally
                            dbConn.DataConnection.Close()
                        End Try
                    End Using
                End If
            Next

            ' Rebuilds the access-group tree from the database so new assignments appear as child
            ' nodes, which CheckIfExistsInElvaRiaGroup reads on the next drag.
            PopulateElvaRiaGroups()
        Catch ex As Exception
            MsgBox("Access Manager was unable to assign an LDAP group" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{5B6D2428-FC73-41C6-8A63-04FBCDEF736C}")
        End Try

    End Sub

    ''' <summary>
    ''' Tells whether a DN is already assigned by scanning only the direct children of the
    ''' access-group node. For Each casts every child to AssignedLDAPGroupNode, so a child of
    ''' another type throws. The DN match uses plain string equality.
    ''' </summary>
    Private Function CheckIfExistsInElvaRiaGroup(ByVal dn As String, ByVal targetNode As AccessGroupNode) As Boolean

        Dim group As AssignedLDAPGroupNode
        For Each group In targetNode.Nodes
            If group.getDN() = dn Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Splits value into the powers of two whose bits are set. For example, 13 gives 1, 4, 8 as
    ''' Double values from the ^ operator, and the loop stops at 16, the first power above 13. Zero
    ''' or a negative value returns an empty list.
    ''' </summary>
    Private Function ReturnFactorsOfValue(ByVal value As Integer) As ArrayList
        Dim index As Integer
        Dim allowedGroups As New ArrayList

        index = 0
        While ((2 ^ index) <= value)
            ' CLng turns the Double power into an integer for the bitwise And, and a non-zero
            ' result counts as True.
            If (CLng(2 ^ index) And value) Then
                allowedGroups.Add(2 ^ index)
            End If
            index += 1
        End While

        Return allowedGroups

    End Function

    ''' <summary>
    ''' Maps each set bit of number to the AccessGroup rows whose AccessValue equals that power. For
    ''' example, 6 filters AccessValue='2' and then AccessValue='4', and the rows are appended in
    ''' ascending bit order. Any error shows a message and returns an empty list.
    ''' </summary>
    Private Function ReturnAccessibleGroups2(ByVal number As Integer) As ArrayList
        Try
            Dim i As Integer
            Dim result As New ArrayList
            Dim parentArray As New ArrayList
            Dim agRows As DataRow
            Dim bitValue As String = Nothing
            Dim ageArray As New ArrayList

            i = 0

            While ((2 ^ i) <= number)
                If (CLng(2 ^ i) And number) Then

                    bitValue += (2 ^ i).ToString & "+"

                    ' Rows come from the in-memory globalDataset rather than the database, so they
                    ' reflect its last load.
                    For Each agRows In globalDataset.Tables("AccessGroup").Select("AccessValue='" & 2 ^ i & "'")
                        result.Add(agRows)
                    Next
                End If
                i += 1
            End While

            Return result

        Catch ex As Exception
            MsgBox("Access Manager encountered an error" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{9BBC5FB8-DE3F-4194-9390-FFBB98F535CB}")
            Return New ArrayList
        End Try
    End Function

    ''' <summary>
    ''' returns an array of directory entries that contain the user according to the LDAPAddress supplied
    ''' </summary>
    ''' <param name="dn">userDN to verify against</param>
    ''' <param name="username">username of the LDAP user</param>
    ''' <param name="password">password of the LDAP user</param>
    ''' <returns>list of distinguished names that contain the user(dn)</returns>
    Private Function GetParentList(ByVal dn As String, ByVal al As ArrayList, ByVal ldapAddress As String, ByVal username As String, ByVal password As String) As ArrayList
        ' Recursively gathers into al every group that has dn as a member, then the groups that
        ' contain those groups. al is both input and output. Checking al.Contains before recursing
        ' keeps each DN once and stops loops where groups contain each other.
        Try
            Using rootObj As New DirectoryEntry(ldapAddress)
            Using groupSearch As DirectorySearcher = New DirectorySearcher(rootObj)
            ' Bind type and credentials are set after the entry is created but before FindAll runs
            ' the search.
            rootObj.AuthenticationType = AuthenticationTypes.None
            rootObj.Username = username
            rootObj.Password = password
            ' The DN is escaped so characters such as parentheses in a name cannot change the
            ' structure of the filter.
            groupSearch.Filter = "(member=" & EscapeLdapFilterValue(dn) & ")"
            Using groupResults As SearchResultCollection = groupSearch.FindAll

            ' Example: a user in Staff, with Staff inside AllUsers. al gains Staff, the nested
            ' call adds AllUsers, and the search for members of AllUsers finds nothing further.
            For Each groupEntry As SearchResult In groupResults
                If al.Contains(groupEntry.Properties("distinguishedName")(0)) Then Continue For
                al.Add(groupEntry.Properties("distinguishedName")(0))

                ' The nested call returns the same list it was given, so reassigning al keeps one
                ' shared list through the whole recursion.
                al = GetParentList(groupEntry.Properties("distinguishedName")(0), al, ldapAddress, username, password)

            Next

            End Using
            End Using
            End Using

            Return al

        Catch ex As Exception
            MsgBox("Access Manager was unable to update the database " & vbCrLf & vbCrLf & ex.Message & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{A4151C14-0236-4BD1-96CB-9089ED374BDE}")
            ' This returns al, so a failure in a nested call keeps everything the caller had
            ' gathered so far.
            Return al
        End Try
    End Function

    ''' <summary>
    ''' Escapes backslash, asterisk, parentheses and NUL as a backslash plus two hex digits for use
    ''' inside an LDAP filter value. For example, "CN=Smith (J)" becomes "CN=Smith \28J\29". Nothing
    ''' in gives Nothing out, and every other character passes through unchanged.
    ''' </summary>
    Private Shared Function EscapeLdapFilterValue(ByVal value As String) As String
        If value Is Nothing Then Return Nothing
        Dim escaped As New StringBuilder
        For Each ch As Char In value
            Select Case ch
                ' Replacements go into the builder and the input is read one character at a time,
                ' so the backslash of an earlier replacement is never escaped a second time.
                Case "\"c
                    escaped.Append("\5c")
                Case "*"c
                    escaped.Append("\2a")
                Case "("c
                    escaped.Append("\28")
                Case ")"c
                    escaped.Append("\29")
                Case ChrW(0)
                    escaped.Append("\00")
                Case Else
                    escaped.Append(ch)
            End Select
        Next
        Return escaped.ToString()
    End Function

    ''' <summary>
    ''' Stops the background LDAP-loading thread if it is still running when the form closes. Errors
    ''' here are only traced, so closing goes on.
    ''' </summary>
    Private Sub AccessManagerForm_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Try
            If Not getLDAPGroupThread Is Nothing Then
                If getLDAPGroupThread.IsAlive Then
                    getLDAPGroupThread.Abort()
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.Message + ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' With exactly one node selected, a mouse press moves the selection to the node under the
    ''' pointer (Nothing over empty space) so a drag starts from that node. With several nodes
    ''' selected, the selection is left intact so the whole set can be dragged.
    ''' </summary>
    Private Sub LdapGroupsTreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ldapGroupsTreeView.MouseDown
        If ldapGroupsTreeView.SelectedNodes.Count = 1 Then
            Dim node As TreeNode = ldapGroupsTreeView.GetNodeAt(e.X, e.Y)
            ldapGroupsTreeView.SelectedNode = node
        End If
    End Sub

    ''' <summary>
    ''' Sets the drag effect to Move only over an AccessGroupNode that does not already hold the
    ''' dragged group. Other data, other targets and existing assignments get None.
    ''' </summary>
    Private Sub ElvaRiaGroupsTreeView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles elvaRiaGroupsTreeView.DragOver
        Try
            Dim sourceTreeView As TreeView = CType(sender, TreeView)

            ' The True argument lets GetDataPresent accept data that can be converted to this
            ' format name.
            If Not e.Data.GetDataPresent("CalnoRex.LDAPGroupNode", True) Then
                e.Effect = DragDropEffects.None
                Exit Sub
            End If

            ' Only this one node's DN is checked here, and DragDrop checks every selected node
            ' again.
            Dim ldapNode As LDAPGroupNode = CType(e.Data.GetData("CalnoRex.LDAPGroupNode"), LDAPGroupNode)

            Dim targetNode As TreeNode
            Dim targetPoint As Point
            targetPoint = sourceTreeView.PointToClient(New Point(e.X, e.Y))
            targetNode = sourceTreeView.GetNodeAt(targetPoint)

            If TypeOf (targetNode) Is AccessGroupNode Then
                If CheckIfExistsInElvaRiaGroup(ldapNode.getDN(), targetNode) Then
                    e.Effect = DragDropEffects.None
                Else
                    e.Effect = DragDropEffects.Move
                End If
            Else
                e.Effect = DragDropEffects.None

            End If

        Catch ex As Exception
            ' Errors are only logged, and e.Effect keeps whatever value it had been given so far.
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{EE7162F1-B256-4B01-8B04-2FC243AD5B2B}")
        End Try

    End Sub

    ''' <summary>
    ''' Builds a balloon tooltip for the user-name box on each hover. userNameTextBox_MouseLeave
    ''' destroys it, so each hover creates a fresh one.
    ''' </summary>
    Private Sub userNameTextBox_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles userNameTextBox.MouseHover

        tooltip1.Style = CBalloonToolTip.ttStyleEnum.TTBalloon
        tooltip1.Icon = CBalloonToolTip.ttIconType.TTIconInfo
        tooltip1.Title = "User DN"
        tooltip1.TipText = "Enter the user name of user that has read access to the LDAP tree. On Windows XP/2003 please use the distinguished name e.g. CN=Teacher, CN=School, CN=Edu, CN=Au; for other systems use the short format e.g. dc\Teacher."

        tooltip1.PopupOnDemand = True
        tooltip1.CreateToolTip(userNameTextBox.Handle.ToInt32)
        ' The tip is placed relative to the text box: the combo box width minus 5 across and the
        ' text box height minus 1 down.
        tooltip1.Show(HostComboBox.Width - 5, userNameTextBox.Height - 1, userNameTextBox.Handle.ToInt32)
    End Sub

    Private Sub ldapServerText_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        tooltip1.Destroy()
    End Sub

    Private Sub userNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles userNameTextBox.TextChanged
        ' Apply turns on only when the text differs from userNameTextCheck, and typing the old
        ' value back does not turn it off again.
        If Not userNameTextBox.Text = userNameTextCheck Then
            saveButton.Enabled = True
        End If
    End Sub

    Private Sub userNameTextBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles userNameTextBox.MouseLeave
        tooltip1.Destroy()
    End Sub


    Private Sub accessAllowedListView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles accessAllowedListView.KeyDown
        ' In Visual Basic the = comparison binds tighter than And, so this reads as "Control is
        ' held and the key is A".
        If e.Control And e.KeyCode = Keys.A Then
            Dim lvi As ListViewItem
            For Each lvi In accessAllowedListView.Items
                lvi.Selected = True
            Next

        End If

    End Sub

    Private Sub accessDeniedListView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles accessDeniedListView.KeyDown
        If e.Control And e.KeyCode = Keys.A Then
            Dim lvi As ListViewItem
            For Each lvi In accessDeniedListView.Items
                lvi.Selected = True
            Next
        End If
    End Sub


    ''' <summary>
    ''' Returns the profile panel to view mode, and save and delete reuse it after they write the
    ''' file.
    ''' </summary>
    Private Sub cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelProfileButton.Click

        member_mapped_textbox.ReadOnly = True
        memberOf_mapped_textbox.ReadOnly = True
        cn_mapped_textbox.ReadOnly = True
        samAccountName_mapped_textbox.ReadOnly = True
        profileTextBox.ReadOnly = False
        groupFilterStringTextBox.ReadOnly = True
        userFilterStringBox.ReadOnly = True

        isEditingProfile = False
        ' Reloading from the file drops any unsaved row changes in mappingDataset.
        RefreshProfiles()
        ' Selects the last profile, and with no profiles Count - 1 is -1, which clears the
        ' selection. Setting the index runs profileBox_SelectedIndexChanged, which fills the text
        ' boxes.
        profileBox.SelectedIndex = profileBox.Items.Count - 1
        newProfileButton.Enabled = True
        setDefaultButton.Enabled = True
        profileBox.Enabled = True
        deleteButton.Visible = True
        deleteButton.Enabled = True
        editButton.Visible = True
        editButton.Enabled = True

        editButton.BringToFront()

        profileTextBox.ReadOnly = True
        ' 232 is the view-mode position, and OpenProfileEditor moves Save to 152.
        saveProfileButton.Left = 232
        saveProfileButton.Enabled = False

        saveProfileButton.SendToBack()
        cancelProfileButton.SendToBack()

        ' The built-in Active Directory profile stays read-only, which overrides the enabling just
        ' above.
        If profileBox.SelectedItem = "Active Directory" Then
            editButton.Enabled = False
            deleteButton.Enabled = False
            cancelProfileButton.Enabled = False
        Else
            editButton.Enabled = True
            deleteButton.Enabled = True
            cancelProfileButton.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Reloads profiles.xml into mappingDataset and the profile names into profileBox.
    ''' </summary>
    Private Sub RefreshProfiles()
        ' A new DataSet each time keeps rows from an earlier read from mixing with the file's
        ' current content. A missing Mapping table leaves profileBox empty.
        mappingDataset = New DataSet("Mappings")
        mappingDataset.ReadXml(CvLibraryServerInfo.ProfileConfigurationFilePath)
        profileBox.Items.Clear()
        If mappingDataset.Tables.Contains("Mapping") Then
            For Each mappingRow As DataRow In mappingDataset.Tables("Mapping").Rows
                profileBox.Items.Add(mappingRow("ProfileName"))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shows the mappings of the selected profile. The Active Directory profile cannot be edited or
    ''' deleted.
    ''' </summary>
    Private Sub profileBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles profileBox.SelectedIndexChanged
        ' Returns early before the first load, or when the file had no Mapping table.
        If mappingDataset Is Nothing OrElse Not mappingDataset.Tables.Contains("Mapping") Then Return
        For Each mappingRow As DataRow In mappingDataset.Tables("Mapping").Rows
            ' Rows are matched by name, so if two rows share a name the later row's values end up
            ' in the boxes.
            If mappingRow("ProfileName") = profileBox.SelectedItem Then
                profileTextBox.Text = CStr(mappingRow("ProfileName"))
                member_mapped_textbox.Text = CStr(mappingRow("Mapped_member"))
                memberOf_mapped_textbox.Text = CStr(mappingRow("Mapped_memberOf"))
                cn_mapped_textbox.Text = CStr(mappingRow("Mapped_cn"))
                samAccountName_mapped_textbox.Text = CStr(mappingRow("Mapped_sAMAccountName"))
                groupFilterStringTextBox.Text = CStr(mappingRow("Mapped_groupFilter"))
                userFilterStringBox.Text = CStr(mappingRow("Mapped_userFilter"))
            End If
        Next
        editButton.Enabled = Not (profileBox.SelectedItem = "Active Directory")
        deleteButton.Enabled = editButton.Enabled
    End Sub

    Private Sub newProfileButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles newProfileButton.Click
        ' False tells saveProfileButton_Click to add a new row instead of updating the selected
        ' one.
        isEditingProfile = False
        profileTextBox.Text = ""
        member_mapped_textbox.Text = ""
        memberOf_mapped_textbox.Text = ""
        cn_mapped_textbox.Text = ""
        samAccountName_mapped_textbox.Text = ""
        groupFilterStringTextBox.Text = ""
        userFilterStringBox.Text = ""
        OpenProfileEditor()
    End Sub

    Private Sub editButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles editButton.Click
        isEditingProfile = True
        OpenProfileEditor()
    End Sub

    ''' <summary>
    ''' The reverse of cancelButton_Click: the mappings open for typing (the name only for a new
    ''' profile), and Save and Cancel take the places of Delete and Edit.
    ''' </summary>
    Private Sub OpenProfileEditor()
        member_mapped_textbox.ReadOnly = False
        memberOf_mapped_textbox.ReadOnly = False
        cn_mapped_textbox.ReadOnly = False
        samAccountName_mapped_textbox.ReadOnly = False
        groupFilterStringTextBox.ReadOnly = False
        userFilterStringBox.ReadOnly = False
        ' An existing profile's name stays read-only because saveProfileButton_Click finds its row
        ' by the name selected in profileBox.
        profileTextBox.ReadOnly = isEditingProfile

        newProfileButton.Enabled = False
        setDefaultButton.Enabled = False
        profileBox.Enabled = False
        deleteButton.Visible = False
        editButton.Visible = False

        saveProfileButton.Left = 152
        saveProfileButton.Visible = True
        saveProfileButton.Enabled = True
        cancelProfileButton.Visible = True
        cancelProfileButton.Enabled = True
        saveProfileButton.BringToFront()
        cancelProfileButton.BringToFront()
    End Sub

    ''' <summary>
    ''' Writes the edited profile (or a new one) to profiles.xml and closes the editor.
    ''' </summary>
    Private Sub saveProfileButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles saveProfileButton.Click
        Try
            ' If the Mapping table is absent, or an edited profile's row is not found, mappingRow
            ' stays Nothing. The assignments below then throw, and the Catch reports it without
            ' writing the file.
            Dim mappingTable As DataTable = mappingDataset.Tables("Mapping")
            Dim mappingRow As DataRow = Nothing
            If isEditingProfile Then
                For Each profileRow As DataRow In mappingTable.Rows
                    If profileRow("ProfileName") = profileBox.SelectedItem Then mappingRow = profileRow
                Next
            Else
                ' The new row is added before its fields are filled, so if a later step throws it
                ' stays in the dataset until the next RefreshProfiles.
                mappingRow = mappingTable.NewRow
                mappingTable.Rows.Add(mappingRow)
            End If

            mappingRow("ProfileName") = profileTextBox.Text.Trim
            mappingRow("Mapped_member") = member_mapped_textbox.Text.Trim
            mappingRow("Mapped_memberOf") = memberOf_mapped_textbox.Text.Trim
            mappingRow("Mapped_cn") = cn_mapped_textbox.Text.Trim
            mappingRow("Mapped_sAMAccountName") = samAccountName_mapped_textbox.Text.Trim
            mappingRow("Mapped_groupFilter") = groupFilterStringTextBox.Text.Trim
            mappingRow("Mapped_userFilter") = userFilterStringBox.Text.Trim
            ' Writes the whole dataset, replacing the file's content.
            mappingDataset.WriteXml(CvLibraryServerInfo.ProfileConfigurationFilePath)

            ' Reuses the cancel path to reload the file and leave edit mode.
            cancelButton_Click(sender, e)
        Catch ex As Exception
            MsgBox("Access Manager was unable to save the profile " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{5D0E7C41-2F6B-4B7A-9C3E-8A1F0D2B6E57}")
        End Try
    End Sub

    Private Sub deleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles deleteButton.Click
        If MsgBoxResult.No = MsgBox("Are you sure you want to remove : " & vbCrLf & vbCrLf & profileBox.SelectedItem, MsgBoxStyle.YesNo, Me.Text) Then
            Exit Sub
        End If
        Try
            ' Select() returns a snapshot array, so rows can be deleted while looping over it.
            ' Every row with the selected name is marked deleted, and rows marked deleted are left
            ' out of the written XML.
            For Each profileRow As DataRow In mappingDataset.Tables("Mapping").Select()
                If profileRow("ProfileName") = profileBox.SelectedItem Then profileRow.Delete()
            Next
            mappingDataset.WriteXml(CvLibraryServerInfo.ProfileConfigurationFilePath)

            cancelButton_Click(sender, e)
        Catch ex As Exception
            MsgBox("Access Manager was unable to delete the profile " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{8B3A51D2-64C9-4E0F-A7B5-1C9E2F4D6A38}")
        End Try
    End Sub

    ''' <summary>
    ''' Makes the selected profile the one the library uses (registry LDAP_Profile), as the
    ''' Active Directory / eDirectory choice does for those two.
    ''' </summary>
    Private Sub setDefaultButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles setDefaultButton.Click
        Try
            Try
                ' The registry write has its own Try, so a missing key or missing rights is only
                ' logged, and the label and SetProfileVariables still run.
                Using regkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Elvaria\ElvaRia Library", True)
                    regkey.SetValue("LDAP_Profile", profileBox.SelectedItem)
                End Using
            Catch ex As Exception
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{2C7F9A13-5E8B-4D60-B1A4-9F3E7D2C8B05}")
            End Try

            currentProfileUsedLabel.Text = profileBox.SelectedItem

            SetProfileVariables()
        Catch ex As Exception
            MsgBox("Access Manager encountered an error " + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{E41B6D08-93A2-4F5C-8D17-6B0C5A9E3F21}")
        End Try
    End Sub

    ''' <summary>
    ''' Test Profile: on each LDAP host, looks for one user matching the user filter and one group
    ''' matching the group filter shown, and reports whether they carry the mapped attributes.
    ''' </summary>
    Private Sub diagnoseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles diagnoseButton.Click
        ' The flags start False and accumulate with OrElse across hosts, so "Found" means at least
        ' one host matched.
        Dim userFound, memberFound, memberOfFound, cnFound, samFound As Boolean
        Me.Cursor = Cursors.WaitCursor
        HostResultListView.Items.Clear()
        For Each hostInfo As LdapHostInfo In AccessManagerConfigurationManager.ReadLDAPHostsListFromXML()
            Try
                Using entry As New DirectoryEntry(hostInfo.Address, hostInfo.UserName, hostInfo.Password, AuthenticationTypes.None)
                    ' Each filter text is wrapped in parentheses, so "objectClass=user" becomes
                    ' "(objectClass=user)".
                    Using userSearcher As New DirectorySearcher(entry, "(" & userFilterStringBox.Text & ")")
                        Dim userResult As SearchResult = userSearcher.FindOne()
                        If userResult IsNot Nothing Then
                            userFound = True
                            ' Contains tests the attribute name typed in the mapping box, and only
                            ' on the one entry FindOne returned.
                            memberOfFound = memberOfFound OrElse userResult.Properties.Contains(memberOf_mapped_textbox.Text)
                            cnFound = cnFound OrElse userResult.Properties.Contains(cn_mapped_textbox.Text)
                            samFound = samFound OrElse userResult.Properties.Contains(samAccountName_mapped_textbox.Text)
                        End If
                    End Using
                    Using groupSearcher As New DirectorySearcher(entry, "(" & groupFilterStringTextBox.Text & ")")
                        Dim groupResult As SearchResult = groupSearcher.FindOne()
                        ' The member attribute is looked up on a group, while the other three are
                        ' looked up on a user.
                        If groupResult IsNot Nothing Then memberFound = memberFound OrElse groupResult.Properties.Contains(member_mapped_textbox.Text)
                    End Using
                End Using
                ' OK is shown when both searches finish without an exception, even if nothing
                ' matched. A failing host shows its error text, and the loop moves on to the next
                ' host.
                HostResultListView.Items.Add(hostInfo.Address & " : OK")
            Catch ex As Exception
                HostResultListView.Items.Add(hostInfo.Address & " : " & ex.Message)
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{7A2E4C90-1B6D-4F83-95E2-3D8C0B7A4F16}")
            End Try
        Next
        userFilterResult.Text = If(userFound, "Found", "Not found")
        memberAttributeResult.Text = If(memberFound, "Found", "Not found")
        memberOfAttributeResult.Text = If(memberOfFound, "Found", "Not found")
        cnAttributeResult.Text = If(cnFound, "Found", "Not found")
        sAMAccountNameAttributeResult.Text = If(samFound, "Found", "Not found")
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Apply: the library service reads these LDAP settings, so it is started if it is not
    ''' running; Apply stays off until the next change.
    ''' </summary>
    Private Sub saveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles saveButton.Click
        ' Only starts the service, and a service that is already running is left as it is.
        If Not CvServiceStopper.IsServiceRunning(LIBRARY_SERIVCE_NAME) Then
            CvServiceStopper.StartService(LIBRARY_SERIVCE_NAME)
        End If
        saveButton.Enabled = False
    End Sub

    ''' <summary>
    ''' Check Permission (hidden, with TextBox1 and TextBox2): whether the user named in TextBox1
    ''' holds the permission value in TextBox2.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Using manager As New AccessManager(dbConn.DataConnection)
                manager.RefreshDataset()
                ' CInt throws when TextBox2 holds something other than a number, and the Catch
                ' reports it.
                MsgBox(TextBox1.Text & " : " & manager.DoesUserHavePermission(TextBox1.Text, CInt(TextBox2.Text)), MsgBoxStyle.Information, Me.Text)
            End Using
        Catch ex As Exception
            MsgBox("Access Manager encountered an error " + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{B6C0E2F7-4A19-4D3B-8E65-0F7A1C9D2B48}")
        End Try
    End Sub

    Private Sub userNameTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles userNameTextBox.KeyDown
        If e.KeyCode = Keys.Enter Then
        End If
    End Sub

    Private Sub passwordTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles passwordTextBox.TextChanged
        If Not passwordTextBox.Text = passwordTextCheck Then
            saveButton.Enabled = True
        End If
    End Sub

    Private Sub passwordTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles passwordTextBox.KeyDown
        If e.KeyCode = Keys.Enter Then
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the categories tree from a freshly reloaded dataset while keeping the user's view.
    ''' Selected and expanded nodes of each kind are recorded, the tree is cleared and rebuilt, and
    ''' the recorded state is applied again.
    ''' </summary>
    Private Sub RefreshCategoriesTree()
        Try
            RefreshDataset()
            Dim selectedCategoryNodes As New ArrayList
            Dim expandedCategoryNodes As New ArrayList
            Dim selectedLibraryObjectNodes As New ArrayList
            Dim expandedLibraryObjectNodes As New ArrayList
            Dim selectedLibraryObjectChapterNodes As New ArrayList
            Dim expandedLibraryObjectChapterNodes As New ArrayList
            Dim selectedLibraryObjectResourceNodes As New ArrayList
            Dim expandedLibraryObjectResourceNodes As New ArrayList

            ' A failure while recording state is only traced, and the tree is still rebuilt, just
            ' without the old state.
            Try
                If Not elvariaCategoriesView Is Nothing Then
                    If Not elvariaCategoriesView.TopNode Is Nothing Then
                        ' Each capture starts from the first root node, which the cast requires to
                        ' be a LibraryObjectPermissionNode.
                        selectedCategoryNodes = ReturnSelectedCategoryNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), selectedCategoryNodes)
                        expandedCategoryNodes = ReturnExpandedCategoryNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), expandedCategoryNodes)
                        selectedLibraryObjectNodes = ReturnSelectedLibraryObjectNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), selectedLibraryObjectNodes)
                        expandedLibraryObjectNodes = ReturnExpandedLibraryObjectNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), expandedLibraryObjectNodes)
                        selectedLibraryObjectChapterNodes = ReturnSelectedLibraryObjectChapterNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), selectedLibraryObjectChapterNodes)
                        expandedLibraryObjectChapterNodes = ReturnExpandedLibraryObjectChapterNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), expandedLibraryObjectChapterNodes)
                        selectedLibraryObjectResourceNodes = ReturnSelectedLibraryObjectResourceNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), selectedLibraryObjectResourceNodes)
                        expandedLibraryObjectResourceNodes = ReturnExpandedLibraryObjectResourceNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), expandedLibraryObjectResourceNodes)
                    End If
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.Message + ex.StackTrace)
            End Try

            elvariaCategoriesView.Nodes.Clear()

            Dim rootTitle As String = LIBRARY_SERIVCE_NAME
            Dim obj As Object = dbConn.ExecuteScalar("SELECT SUM(AccessValue)FROM CV_AccessGroup")
            Dim unionValue As Integer
            If TypeOf obj Is Integer Then
                unionValue = CInt(obj)
            Else
                unionValue = 0
            End If


            Dim permissionValue As Integer = 0
            ' The root's permission is the Or of the top-level categories' values, so values 3 and
            ' 5 give 7.
            For Each drR As DataRow In globalDataset.Tables("Categories").Select("ParentID='0'")
                permissionValue = CInt(drR.Item("PermissionValue")) Or permissionValue
            Next

            ' BeginUpdate holds repainting while nodes are added, and Finally calls EndUpdate even
            ' if building throws.
            elvariaCategoriesView.BeginUpdate()
            Dim libraryServiceNode As New CategoryNode(0, rootTitle, permissionValue)
            Try
            libraryServiceNode.ImageIndex = 4
            libraryServiceNode.SelectedImageIndex = 4
            ' Nodes are added through Invoke so the tree is changed on the thread that owns the
            ' control.
            Invoke(New addNodeDelegate(AddressOf AddNodeToNodes), elvariaCategoriesView.Nodes, libraryServiceNode)
            ' AddCategoryNodes attaches the whole category subtree to libraryServiceNode itself.
            Dim tempCategoryNode As CategoryNode = AddCategoryNodes(0, libraryServiceNode, globalDataset)
            Finally
                elvariaCategoriesView.EndUpdate()
            End Try

            libraryServiceNode.Expand()

            ' Within each kind, expanded state is restored before selection, using the lists
            ' recorded before the tree was cleared.
            If expandedCategoryNodes.Count > 0 Then ExpandCategoryNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), expandedCategoryNodes)
            If selectedCategoryNodes.Count > 0 Then SelectCategoryNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), selectedCategoryNodes)
            If expandedLibraryObjectNodes.Count > 0 Then ExpandLibraryObjectNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), expandedLibraryObjectNodes)
            If selectedLibraryObjectNodes.Count > 0 Then SelectLibraryObjectNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), selectedLibraryObjectNodes)
            If expandedLibraryObjectChapterNodes.Count > 0 Then ExpandLibraryObjectChapterNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), expandedLibraryObjectChapterNodes)
            If selectedLibraryObjectChapterNodes.Count > 0 Then SelectLibraryObjectChapterNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), selectedLibraryObjectChapterNodes)
            If expandedLibraryObjectResourceNodes.Count > 0 Then ExpandLibraryObjectResourceNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), expandedLibraryObjectResourceNodes)
            If selectedLibraryObjectResourceNodes.Count > 0 Then SelectLibraryObjectResourceNodes(CType(elvariaCategoriesView.Nodes(0), LibraryObjectPermissionNode), selectedLibraryObjectResourceNodes)


            ' Falls back to the root so the tree always has a selection. Selecting it runs
            ' ElvariaCategoriesView_AfterSelect.
            If elvariaCategoriesView.SelectedNode Is Nothing Then
                elvariaCategoriesView.SelectedNode = elvariaCategoriesView.Nodes(0)
            End If

        Catch ex As Exception
            MsgBox("Access Manager encountered an error accessing the database" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{2B6D2274-37F7-4DCA-A86C-C0BD9D748E5C}")
        End Try
    End Sub

    Private Sub selectNodeFromTree(ByVal sourceTreeView As TreeView)
        ' TopNode is the first visible node, which is the root only when the tree is scrolled to
        ' the top.
        sourceTreeView.SelectedNode = sourceTreeView.TopNode
    End Sub

    ''' <summary>
    ''' Works depth-first: each child category gets its subcategories and library objects before it
    ''' is attached to RootNode. With no children, RootNode is returned as it is, so it must be a
    ''' CategoryNode for the cast.
    ''' </summary>
    Private Function AddCategoryNodes(ByVal NodeID As Integer, ByVal RootNode As TreeNode, ByVal refreshCategoriesDataset As DataSet) As CategoryNode
        Dim tNode, tempNode As CategoryNode

        Try
            Dim childrenNodeList As ArrayList = GetChildrenNodeList(NodeID, refreshCategoriesDataset)
            If childrenNodeList.Count = 0 Then
                Return CType(RootNode, CategoryNode)
            End If

            Dim drR As DataRow
            Dim count As Integer
            For count = 0 To childrenNodeList.Count - 1
                drR = childrenNodeList(count)

                tNode = CvTransformer.TransformToCategoryNode(drR)
                tNode.ImageIndex = 3
                tNode.SelectedImageIndex = 3

                ' The recursion returns its RootNode argument, so tempNode is tNode itself: filled
                ' first, then attached below.
                tempNode = AddCategoryNodes(tNode.CategoryID, tNode, refreshCategoriesDataset)

                AddLibraryObjectNodes(tNode.CategoryID, tNode, refreshCategoriesDataset)

                Invoke(New addNodeDelegate(AddressOf AddNodeToNodes), RootNode.Nodes, tempNode)
            Next

            Return RootNode

        Catch ex As Exception
            ' Rethrows to the Catch in RefreshCategoriesTree, which shows the message.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Picks the child table and filter by object type. For example, Audio with id 12 gives
    ''' AudioChapters filtered by AudioID='12'. Podcasts use PodcastEpisodes keyed by VideoID, and
    ''' any other type uses VideoChapters. Returns Nothing when the chosen table is not in the
    ''' dataset.
    ''' </summary>
    Private Function GetChapterDataRows(ByVal parentId As Integer, ByVal objectTypeId As ClkPackage.ObjectType, ByVal sourceDataSet As DataSet) As DataRow()
        Dim chaptersTableName, childFilter As String
        chaptersTableName = String.Empty
        childFilter = String.Empty

        If objectTypeId = ClkPackage.ObjectType.Video Then
            chaptersTableName = "VideoChapters"
            childFilter = String.Format("VideoID='{0}'", parentId)
        ElseIf objectTypeId = ClkPackage.ObjectType.Audio Then
            chaptersTableName = "AudioChapters"
            childFilter = String.Format("AudioID='{0}'", parentId)
        ElseIf objectTypeId = ClkPackage.ObjectType.Image Then
            chaptersTableName = "ImageFiles"
            childFilter = String.Format("ImageID='{0}'", parentId)
        ElseIf objectTypeId = ClkPackage.ObjectType.Flash Then
            chaptersTableName = "LearningObjectFiles"
            childFilter = String.Format("LearningObjectID='{0}'", parentId)
        ElseIf objectTypeId = ClkPackage.ObjectType.Podcast Then
            chaptersTableName = "PodcastEpisodes"
            childFilter = String.Format("VideoID='{0}'", parentId)
        Else
            chaptersTableName = "VideoChapters"
            childFilter = String.Format("VideoID='{0}'", parentId)
        End If

        Dim dataRows() As DataRow = Nothing
        If sourceDataSet.Tables.Contains(chaptersTableName) Then dataRows = sourceDataSet.Tables(chaptersTableName).Select(childFilter)
        Return dataRows

    End Function

    ''' <summary>
    ''' Adds chapter, file or episode nodes under a library-object node. A Nothing from
    ''' GetChapterDataRows means the table is absent, and no nodes are added.
    ''' </summary>
    Private Sub AddChapterNodes(ByVal videoId As Integer, ByVal objectTypeID As Integer, ByVal rootNode As TreeNode, ByVal refreshCategoriesDataset As DataSet)
        Dim libraryObjectChapterDR As DataRow
        Dim libraryObjectChapterNode As LibraryObjectChapterNode = Nothing

        Dim chapterDataRows() As DataRow = GetChapterDataRows(videoId, CType(objectTypeID, ClkPackage.ObjectType), refreshCategoriesDataset)
        If chapterDataRows Is Nothing Then Exit Sub

        For Each libraryObjectChapterDR In chapterDataRows
            libraryObjectChapterNode = Nothing
            libraryObjectChapterNode = CvTransformer.TransformToLibraryObjectChapterNode(libraryObjectChapterDR, CType(objectTypeID, ClkPackage.ObjectType))
            libraryObjectChapterNode.ImageIndex = 10
            libraryObjectChapterNode.SelectedImageIndex = 10
            Invoke(New addNodeDelegate(AddressOf AddNodeToNodes), rootNode.Nodes, libraryObjectChapterNode)
        Next

    End Sub

    Private Sub AddResourceNodes(ByVal videoId As Integer, ByVal objectTypeID As Integer, ByVal rootNode As TreeNode, ByVal refreshCategoriesDataset As DataSet)
        Dim resourceDR As DataRow
        Dim resourceNode As LibraryObjectResourceNode

        ' Resources are looked up by VideoID whatever the object type.
        For Each resourceDR In refreshCategoriesDataset.Tables("Resources").Select("VideoID='" & videoId & "'")
            resourceNode = CvTransformer.TransformToResourceNode(resourceDR)
            resourceNode.ImageIndex = 11
            resourceNode.SelectedImageIndex = 11
            Invoke(New addNodeDelegate(AddressOf AddNodeToNodes), rootNode.Nodes, resourceNode)
        Next
    End Sub

    ''' <summary>
    ''' Adds each library object of the category with an icon chosen by type; other types keep the
    ''' default index. Its chapters and resources are added before the object node is attached to
    ''' the category.
    ''' </summary>
    Private Sub AddLibraryObjectNodes(ByVal CategoryID As Integer, ByVal rootNode As TreeNode, ByVal refreshCategoriesDataset As DataSet)
        Dim libraryObjectNode As LibraryObjectNode
        Dim libraryObjectDR As DataRow

        For Each libraryObjectDR In refreshCategoriesDataset.Tables("Videos").Select("CategoryID='" & CategoryID & "'")
            libraryObjectNode = CvTransformer.TransformToLibraryObjectNode(libraryObjectDR)
            Select Case libraryObjectNode.ObjectTypeID
                Case 1 'video
                    libraryObjectNode.ImageIndex = 6
                    libraryObjectNode.SelectedImageIndex = 6
                Case 3 'audio
                    libraryObjectNode.ImageIndex = 9
                    libraryObjectNode.SelectedImageIndex = 9
                Case 4 'image
                    libraryObjectNode.ImageIndex = 5
                    libraryObjectNode.SelectedImageIndex = 5
                Case 5 'flash
                    libraryObjectNode.ImageIndex = 7
                    libraryObjectNode.SelectedImageIndex = 7
                Case 6 'podcast
                    libraryObjectNode.ImageIndex = 8
                    libraryObjectNode.SelectedImageIndex = 8
            End Select

            AddChapterNodes(CInt(libraryObjectNode.VideoID), CInt(libraryObjectNode.ObjectTypeID), libraryObjectNode, refreshCategoriesDataset)
            AddResourceNodes(CInt(libraryObjectNode.VideoID), CInt(libraryObjectNode.ObjectTypeID), libraryObjectNode, refreshCategoriesDataset)
            Invoke(New addNodeDelegate(AddressOf AddNodeToNodes), rootNode.Nodes, libraryObjectNode)
        Next
    End Sub

    Private Function GetChildrenNodeList(ByVal ParentID As Integer, ByVal refreshCategoriesDataset As DataSet) As ArrayList
        Dim childrenNodeList As New ArrayList

        Try
            Dim drR As DataRow

            ' ParentID is quoted, and the DataTable filter converts the quoted value to the
            ' column's type.
            For Each drR In refreshCategoriesDataset.Tables("Categories").Select("ParentID='" & ParentID & "'")
                childrenNodeList.Add(drR)
            Next

            Return childrenNodeList

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Only permission nodes refresh the access lists, and other selections leave the lists as they
    ''' were.
    ''' </summary>
    Private Sub ElvariaCategoriesView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles elvariaCategoriesView.AfterSelect
        If TypeOf (elvariaCategoriesView.SelectedNode) Is LibraryObjectPermissionNode Then
            RefreshAccessLists()

        End If

    End Sub

End Class

' Handles the access manager form's startup and its editing of access groups, keeping the group
' tree, the database tables and the rating list in step. At load the form tests the database
' connection, fills the group tree, loads or creates the XML file of directory attribute mappings,
' reads settings from the local machine registry, removes tabs by server role and relabels the
' rating list for the configured country code. Renaming or creating a group in the tree inserts or
' updates its CV_AccessGroup row. Removing a group deletes that row, rewrites the permission
' values that used its access value and deletes its entity rows. Each OleDbCommand here opens the
' shared dbConn.DataConnection itself and closes it in a Finally, so the connection is closed
' again between steps.
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports FenviNor
Imports FenviNor.Log

Partial Public Class AccessManagerForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Deletes each selected group node from the database, then rebuilds the tree and the rating
    ''' permission tags. An access group node goes through these steps in order: its access value is
    ''' read, its CV_AccessGroup row is deleted, each area's permission values are rewritten for
    ''' that access value, and then its CV_AccessGroupEntity rows are deleted. An assigned directory
    ''' group node loses only its own entity row, so the access group it belongs to stays. An
    ''' exception stops the loop and is shown and logged, and nodes handled before it stay removed.
    ''' </summary>
    Private Sub RemoveAccessGroup(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim tree_SelectedNodes As ArrayList

            tree_SelectedNodes = elvaRiaGroupsTreeView.SelectedNodes

            Dim accessValue As Integer

            For Each tvn As TreeNode In tree_SelectedNodes


                Trace.WriteLine(tvn.Text)

                If TypeOf tvn Is AccessGroupNode Then
                    Dim groupNode As AccessGroupNode = DirectCast(tvn, AccessGroupNode)
                    Using accessValueCommand As New OleDbCommand("SELECT * FROM CV_AccessGroup WHERE ID= @ID", dbConn.DataConnection)
                        accessValueCommand.Parameters.Add(New OleDb.OleDbParameter("@ID", OleDb.OleDbType.Integer))
                        accessValueCommand.Parameters("@ID").Value = groupNode.ID

                        Try
                            dbConn.DataConnection.Open()

                            Using vbRdr2 As OleDbDataReader = accessValueCommand.ExecuteReader
                                If vbRdr2.Read = True Then
                                    ' The access value is taken from column index 1 of the group
                                    ' row, so this depends on the column order of CV_AccessGroup
                                    ' rather than a column name; if no row is found the variable
                                    ' keeps whatever it held before.
                                    accessValue = CInt(vbRdr2.Item(1))
                                End If
                            End Using
                        Finally
                            dbConn.DataConnection.Close()
                        End Try

                    End Using

                    ' The group row has to be read before this delete, because the permission
                    ' rewrites below still need its access value.
                    Using odc_ag As New OleDbCommand("DELETE FROM CV_AccessGroup WHERE ID = @ID", dbConn.DataConnection)
                        Try
                            dbConn.DataConnection.Open()
                            odc_ag.Parameters.Add(New OleDb.OleDbParameter("@ID", OleDb.OleDbType.Integer))
                            odc_ag.Parameters("@ID").Value = groupNode.ID
                            odc_ag.ExecuteNonQuery()

                        Finally
                            dbConn.DataConnection.Close()
                        End Try

                    End Using

                    RefreshDataset()

                    ' The same access value is passed to the rewrite for each of the seven
                    ' permission areas, in a fixed order, between two dataset refreshes.
                    RefactorCategoryPermissionValues(accessValue)
                    RefactorVideoPermissionValues(accessValue)
                    RefactorChapterPermissionValues(accessValue)
                    RefactorResourcePermissionValues(accessValue)
                    RefactorRatingPermissionValues(accessValue)
                    RefactorLessonCategoryPermissionValues(accessValue)
                    RefactorLessonPermissionValues(accessValue)
                    RefreshDataset()

                    Using odc_age As New OleDbCommand("DELETE FROM CV_AccessGroupEntity WHERE AccessGroupID = @AccessGroupID", dbConn.DataConnection)

                        Try
                            dbConn.DataConnection.Open()
                            odc_age.Parameters.Add(New OleDb.OleDbParameter("@AccessGroupID", OleDb.OleDbType.Integer))
                            odc_age.Parameters("@AccessGroupID").Value = groupNode.ID

                            odc_age.ExecuteNonQuery()

                        Finally
                            dbConn.DataConnection.Close()
                        End Try
                    End Using

                ElseIf TypeOf tvn Is AssignedLDAPGroupNode Then
                    Dim assignedLDAPGroupNode As AssignedLDAPGroupNode = DirectCast(tvn, AssignedLDAPGroupNode)

                    Using odc_gae As New OleDbCommand("DELETE FROM CV_AccessGroupEntity WHERE ID = @ID", dbConn.DataConnection)
                        Try
                            dbConn.DataConnection.Open()
                            ' Entity rows are matched on a text ID (LongVarChar) taken from getID,
                            ' unlike access groups, which use an integer ID.
                            odc_gae.Parameters.Add(New OleDb.OleDbParameter("@ID", OleDb.OleDbType.LongVarChar))
                            odc_gae.Parameters("@ID").Value = assignedLDAPGroupNode.getID
                            odc_gae.ExecuteNonQuery()

                        Finally
                            dbConn.DataConnection.Close()
                        End Try
                    End Using

                End If

            Next
            ' Once every node has been handled, the tree is rebuilt from the database and the
            ' selection is cleared, so removed nodes disappear and none stays selected.
            PopulateElvaRiaGroups()
            elvaRiaGroupsTreeView.SelectedNodes.Clear()

            RefreshRatingAccessLists()

            ' Each rating item's Tag is reloaded from CV_AccessRatings so that it reflects the
            ' rewritten permission values.
            LoadRatingPermissionValues(LoadRatingPermissionsFromDatabase())
            Me.saveButton.Enabled = True
        Catch ex As Exception
            MsgBox("Access Manager was unable to remove the selected group" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{20E70D6D-5B21-4256-8063-163D6E7280F9}")
        End Try
    End Sub

    Private Sub LdapGroupsTreeView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ldapGroupsTreeView.ItemDrag
        Try
            ' Starts a drag that carries the dragged item as its data and allows only the Move
            ' effect.
            Me.DoDragDrop(e.Item, DragDropEffects.Move)
        Catch ex As Exception
            MsgBox("Access Manager encountered an error " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try

    End Sub

    ''' <summary>
    ''' Checks a finished label edit, writes the group name to CV_AccessGroup and moves the node
    ''' into sorted position. A null label means the edit was cancelled, an empty label reopens
    ''' editing, and a name already used under the top node shows a balloon tip and reopens editing.
    ''' A node whose ID is 0 is new and gets an insert with the next free access value; any other ID
    ''' gets an update of the name only.
    ''' </summary>
    Private Sub ElvaRiaGroupsTreeView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles elvaRiaGroupsTreeView.AfterLabelEdit
        Try
            Dim node As TreeNode
            ' The duplicate check walks the children of the tree's TopNode and skips the node
            ' being edited; the new label is trimmed, but sibling texts are compared as they
            ' stand.
            For Each node In elvaRiaGroupsTreeView.TopNode.Nodes

                If Not node.IsEditing Then
                    ' For a cancelled edit the decision is made at the first non-editing node. If
                    ' an existing group is being edited and its saved label still matches,
                    ' checking stops and the save below runs; otherwise editing is reopened.
                    If e.Label Is Nothing Then

                        If editExisting And (editExistingLabel = e.Node.Text) Then
                            Exit For
                        Else
                            elvaRiaGroupsTreeView.LabelEdit = True
                            e.Node.BeginEdit()
                            Exit Sub
                        End If

                    ElseIf (node.Text = e.Label.Trim) And Not e.Node.IsEditing Then
                        tooltip1.Style = CBalloonToolTip.ttStyleEnum.TTBalloon
                        tooltip1.Icon = CBalloonToolTip.ttIconType.TTIconInfo
                        tooltip1.Title = "ElvaRia Groups"
                        tooltip1.TipText = "An Access Group of that name already exists"
                        tooltip1.PopupOnDemand = True
                        tooltip1.CreateToolTip(elvaRiaGroupsTreeView.Handle.ToInt32)
                        ' The cursor's screen position is converted to tree client coordinates so
                        ' that the balloon appears where the user is pointing.
                        Dim pt As Point = e.Node.TreeView.PointToClient(New Point(Cursor.Position.X, Cursor.Position.Y))
                        tooltip1.Show(pt.X, pt.Y, elvaRiaGroupsTreeView.Handle.ToInt32)
                        elvaRiaGroupsTreeView.LabelEdit = True
                        e.Node.BeginEdit()
                        Exit Sub
                    End If
                End If

            Next

            ' A non-empty label is applied and the node is selected, so the SelectedNode checks
            ' below act on the edited node.
            If e.Label IsNot Nothing Then
                If Not e.Label.Equals("") Then
                    e.Node.Text = e.Label
                    elvaRiaGroupsTreeView.SelectedNode = e.Node
                Else
                    ' An empty label reopens editing and nothing is saved.
                    e.Node.BeginEdit()

                    Exit Sub

                End If
            Else
                'if clicked on the node again for no reason would produce the ElvaRia group editable, cancel editable when no value toggled in
                If e.Node.Text.Equals("") Then
                    ' The add, edit and remove menu items stay disabled while a blank node waits
                    ' for a name.
                    e.Node.BeginEdit()
                    Try
                        addGroupMenuItem.Enabled = False
                        editGroupMenuItem.Enabled = False
                        removeGroupMenuItem.Enabled = False
                        Exit Sub
                    Catch ex As Exception
                        Trace.WriteLine(ex.Message & ex.StackTrace)
                        Exit Sub
                    End Try
                End If
            End If
            If TypeOf elvaRiaGroupsTreeView.SelectedNode Is AccessGroupNode Then
                Dim groupNode As AccessGroupNode = DirectCast(elvaRiaGroupsTreeView.SelectedNode, AccessGroupNode)
                ' ID 0 marks a node that has no CV_AccessGroup row yet.
                If groupNode.ID = 0 Then
                    Dim accessValue As Integer
                    accessValue = GetNextAvailableAccessValue()
                    ' A result below 1 from GetNextAvailableAccessValue is treated as no value
                    ' left, so nothing is inserted.
                    If accessValue < 1 Then
                        MsgBox("Unable to add more groups to the database", MsgBoxStyle.Critical, "Access Manager: Problem adding group")
                        Exit Sub
                    End If

                    Using odc_aii As New OleDbCommand("INSERT INTO CV_AccessGroup(AccessValue,AccessGroupName)" & "VALUES (@AccessValue,@AccessGroupName)", dbConn.DataConnection)
                        Dim idc_aii As Integer
                        Try
                            dbConn.DataConnection.Open()

                            ' OleDb binds parameters by position, not by name, so they are added
                            ' in the same order as the placeholders in the SQL text.
                            odc_aii.Parameters.Add(New OleDb.OleDbParameter("@AccessValue", OleDb.OleDbType.Integer))
                            odc_aii.Parameters.Add(New OleDb.OleDbParameter("@AccessGroupName", OleDb.OleDbType.LongVarChar))

                            odc_aii.Parameters("@AccessValue").Value = accessValue
                            odc_aii.Parameters("@AccessGroupName").Value = groupNode.Text.Trim

                            idc_aii = odc_aii.ExecuteNonQuery

                            ' @@IDENTITY returns the last identity created on the current
                            ' connection. It is therefore read with the same command while the
                            ' connection is still open, before the Finally closes it.
                            If idc_aii > 0 Then
                                'Set the retrieved autonumber ID
                                odc_aii.CommandText = "SELECT @@IDENTITY"
                                groupNode.ID = CInt(odc_aii.ExecuteScalar)
                            Else
                                ' When the insert affects no rows the failure is only logged; the
                                ' node keeps ID 0, so the next edit of it tries the insert again.
                                LoggerManager(Of AccessManagerLogger).RecordMessage(Nothing, "Fail to add a new ElvaRia group.", "{13D4DF99-8D54-4F36-BE23-2DB47A06C710}")
                            End If

                        Finally
                            dbConn.DataConnection.Close()
                        End Try
                    End Using
                Else

                    Using odc_Update_AccessGroup As New OleDbCommand("UPDATE CV_AccessGroup " & _
                                                                     "SET AccessGroupName = @AccessGroupName " & _
                                                                     "WHERE ID = @ID", dbConn.DataConnection)
                        Try
                            dbConn.DataConnection.Open()
                            ' The name parameter is added before the ID because the SET
                            ' placeholder comes before the WHERE placeholder.
                            odc_Update_AccessGroup.Parameters.Add(New OleDb.OleDbParameter("@AccessGroupName", OleDb.OleDbType.LongVarChar))
                            odc_Update_AccessGroup.Parameters.Add(New OleDb.OleDbParameter("@ID", OleDb.OleDbType.Integer))

                            odc_Update_AccessGroup.Parameters("@AccessGroupName").Value = groupNode.Text.Trim
                            odc_Update_AccessGroup.Parameters("@ID").Value = groupNode.ID

                            odc_Update_AccessGroup.ExecuteNonQuery()
                        Finally
                            dbConn.DataConnection.Close()
                        End Try
                    End Using
                End If
                Me.saveButton.Enabled = True
            End If


            ' Label editing is switched off and the balloon tip is destroyed on every path that
            ' reaches here, whether or not a row was written.
            elvaRiaGroupsTreeView.LabelEdit = False
            tooltip1.Destroy()

            ' Errors from reordering, such as a node with no parent, are ignored so that the saved
            ' name stands.
            Try

                'Sort out the ordering of group names
                For Each tv As TreeNode In e.Node.Parent.Nodes
                    ' The node moves before the first sibling whose text sorts after it by
                    ' culture-aware CompareTo. Because tv.Index is read after Remove, the slot is
                    ' right either way. Example: with siblings Alpha, Delta, Beta and Beta edited,
                    ' Delta is the first greater sibling; removing Beta leaves Delta at index 1,
                    ' and inserting at 1 gives Alpha, Beta, Delta. Exit For is needed because the
                    ' collection has changed. If no sibling sorts after the node, it stays where
                    ' it is.
                    If tv.Text.CompareTo(e.Node.Text) > 0 Then
                        Dim pn As TreeNode = e.Node.Parent
                        e.Node.Remove()
                        pn.Nodes.Insert(tv.Index, e.Node)
                        e.Node.TreeView.SelectedNode = e.Node
                        Exit For
                    End If
                Next
            Catch ex As Exception

            End Try
        Catch ex As Exception
            MsgBox("Access Manager was unable to create/edit a ElvaRia group " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{15C43638-63D8-469A-AAFE-BF5B1EEECF5A}")
        End Try

    End Sub

    ''' <summary>
    ''' Runs startup in a fixed order. The database test comes first and closes the form if it
    ''' fails. The mapping file is loaded or created before SetProfileVariables reads it again.
    ''' Registry and tab settings come before the rating list is relabelled and given its permission
    ''' tags.
    ''' </summary>
    Private Sub AccessManagerForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The connection is opened only as a test; the Finally closes it even after Exit Sub,
            ' and a failure closes the form and skips the rest of the load.
            dbConn.DataConnection.Open()
        Catch ex As Exception
            MsgBox("Access Manager could not access the database, the database file may be missing or corrupted, please restart ElvaRia Library " & vbCrLf & vbCrLf & ex.ToString, MsgBoxStyle.Critical, Me.Text)
            LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{BEC06594-4F17-43BC-83AF-330F7E10E319}")
            Me.Close()
            Exit Sub
        Finally
            dbConn.DataConnection.Close()
        End Try

        Try

            Call ManifestFileWriter.WriteManifest()
            PopulateElvaRiaGroups()
        Catch ex As Exception
            MsgBox("Access Manager encountered an error" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{075CDF53-0512-4E8A-9204-98EF8F106BEB}")
        End Try

        Try
            ''Assume Active Directory LDAP style mappings
            mappingDataset = New DataSet("Mappings")
            ' If reading fails, for example because the file does not exist, the handler builds a
            ' Mapping table with one default row and writes it back to the same path.
            mappingDataset.ReadXml(CvLibraryServerInfo.ProfileConfigurationFilePath)

        Catch ex As Exception
            mappingDataset.Tables.Add("Mapping")
            Dim newMappingRow As DataRow
            Dim mappingTable As DataTable = mappingDataset.Tables("Mapping")
            mappingTable.Columns.Add("ProfileName")
            mappingTable.Columns.Add("Mapped_member")
            mappingTable.Columns.Add("Mapped_memberOf")
            mappingTable.Columns.Add("Mapped_cn")
            mappingTable.Columns.Add("Mapped_sAMAccountName")
            mappingTable.Columns.Add("Mapped_groupFilter")
            mappingTable.Columns.Add("Mapped_userFilter")

            newMappingRow = mappingTable.NewRow
            newMappingRow("ProfileName") = "Active Directory"
            newMappingRow("Mapped_member") = "member"
            newMappingRow("Mapped_memberOf") = "memberOf"
            ' The columns were added with a "Mapped_" prefix but are set here as "mapped_"; a
            ' DataRow name lookup falls back to a case-insensitive match, so these reach the same
            ' columns.
            newMappingRow("mapped_cn") = "cn"
            newMappingRow("mapped_sAMAccountName") = "sAMAccountName"
            newMappingRow("mapped_groupFilter") = "objectCategory=Group"
            newMappingRow("mapped_userFilter") = "objectClass=user"
            mappingTable.Rows.Add(newMappingRow)
            mappingDataset.WriteXml(CvLibraryServerInfo.ProfileConfigurationFilePath)
        End Try

        'Populate profile name box
        Try

            If mappingDataset.Tables.Contains("Mapping") Then
                Dim mappingTable As DataTable = mappingDataset.Tables("Mapping")

                For Each mappingNewRow As DataRow In mappingTable.Rows
                    profileBox.Items.Add(mappingNewRow("ProfileName"))
                Next

            End If
            ' With no profiles in the box, setting SelectedIndex to 0 throws, and the empty
            ' handler swallows it.
            profileBox.SelectedIndex = 0
        Catch ex As Exception

        End Try


        Dim registryKey As Microsoft.Win32.RegistryKey = Nothing

        Try
            ' The key is opened writable under the local machine hive. If it does not exist or
            ' cannot be opened, the exception is logged and the radio buttons are left unchanged.
            registryKey = Registry.LocalMachine.OpenSubKey("Software\Elvaria\ElvaRia Library", True)
            ' GetValue returns Nothing for an absent value, and VB string comparison treats
            ' Nothing as equal to "", so an absent profile and an empty one both get the default
            ' written.
            If registryKey.GetValue("LDAP_Profile") = "" Then
                registryKey.SetValue("LDAP_Profile", "Active Directory")
            End If
            Me.ldapServerTextCheck = CStr(registryKey.GetValue("LDAP_ServerAddress"))

            If CStr(registryKey.GetValue("LDAP_Profile")).Trim = "Active Directory" Then
                Me.ActiveDirectoryRadioBtn.Checked = True
            End If
            If CStr(registryKey.GetValue("LDAP_Profile")).Trim = "eDirectory" Then
                Me.eDirectoryRadioBtn.Checked = True
            End If

        Catch ex As Exception
            LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{959F2A67-45F0-4578-91F4-DFE344531E5D}")
        End Try
        ' This runs even when the registry read above failed; SetProfileVariables falls back to
        ' the default profile name itself.
        SetProfileVariables()

        If Not CvLibraryServerInfo.IsLibraryServer Then
            ' After RemoveAt(0) the remaining pages shift down by one, so RemoveAt(3) removes the
            ' page that was originally fifth.
            Me.tabControl.TabPages.RemoveAt(0)
            Me.tabControl.TabPages.RemoveAt(3)
            Me.tabControl.SelectedIndex = 0
        End If

        'LDAP Tab
        Try
            InitialiseHostInfo()
        Catch ex As Exception
            MsgBox("Access Manager could not read the LDAP host list" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{9E6B8E6B-A93A-4727-BBA4-4311CF9D4499}")
        End Try

        RefreshCategoriesTree()

        refreshLessonTreeView()

        ' With no hosts listed, the buttons that act on a selected host are disabled.
        If Me.HostComboBox.Items.Count = 0 Then
            EditHostButton.Enabled = False
            RemoveHostButton.Enabled = False
            refreshButton.Enabled = False
        End If
        Try
            If registryKey IsNot Nothing Then registryKey.Close()
            ' The key is reopened to read LDAPEnabled; an absent value gives the same "Enable"
            ' caption as "0".
            registryKey = Registry.LocalMachine.OpenSubKey("Software\Elvaria\ElvaRia Library", True)
            If registryKey.GetValue("LDAPEnabled") = "" Then
                LDAPEnableBtn.Text = "Enable Access Manager"
            ElseIf registryKey.GetValue("LDAPEnabled") = "1" Then
                LDAPEnableBtn.Text = "Disable Access Manager"

            ElseIf registryKey.GetValue("LDAPEnabled") = "0" Then

                LDAPEnableBtn.Text = "Enable Access Manager"
            End If

        Catch ex As Exception

            LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{626B9217-B9BF-4C52-8707-98FC266B371D}")
        End Try

        ' On a library server, the tab at index 4 is removed unless LDAPToolsEnabled is "1", and
        ' it is also removed when the key could not be opened. Other servers skip this check
        ' because their tabs were already removed above.
        If CvLibraryServerInfo.IsLibraryServer AndAlso (registryKey Is Nothing OrElse Not (registryKey.GetValue("LDAPToolsEnabled") = "1")) Then
            Me.tabControl.TabPages.RemoveAt(4)
            Me.tabControl.SelectedIndex = 0
        End If
        If registryKey IsNot Nothing Then registryKey.Close()
        ' Each recognised _countryCode, compared case-insensitively, swaps the image list and
        ' relabels the first six rating items, so the list must hold at least six. Other codes
        ' keep the existing labels, and the "27" branch reuses the same image list as "44".
        If String.Compare(_countryCode, "44", True) = 0 Then

            ratingListView.SmallImageList = UKRatingIconList


            ratingListView.Items(0).ImageIndex = 0
            ratingListView.Items(0).Text = "     UC"

            ratingListView.Items(1).ImageIndex = 1
            ratingListView.Items(1).Text = "     U"

            ratingListView.Items(2).ImageIndex = 2
            ratingListView.Items(2).Text = "     PG"

            ratingListView.Items(3).ImageIndex = 3
            ratingListView.Items(3).Text = "     12A"

            ratingListView.Items(4).ImageIndex = 4
            ratingListView.Items(4).Text = "     15"

            ratingListView.Items(5).ImageIndex = 5
            ratingListView.Items(5).Text = "     18"
        ElseIf String.Compare(_countryCode, "64", True) = 0 Then

            ratingListView.SmallImageList = NZRatingIconList

            ratingListView.Items(0).ImageIndex = 0
            ratingListView.Items(0).Text = "     G"

            ratingListView.Items(1).ImageIndex = 1
            ratingListView.Items(1).Text = "     PG"

            ratingListView.Items(2).ImageIndex = 2
            ratingListView.Items(2).Text = "     M"

            ratingListView.Items(3).ImageIndex = 3
            ratingListView.Items(3).Text = "     R13"

            ratingListView.Items(4).ImageIndex = 4
            ratingListView.Items(4).Text = "     R16"

            ratingListView.Items(5).ImageIndex = 5
            ratingListView.Items(5).Text = "     R18"
        ElseIf String.Compare(_countryCode, "27", True) = 0 Then

            ratingListView.SmallImageList = UKRatingIconList

            ratingListView.Items(0).ImageIndex = 0
            ratingListView.Items(0).Text = "     A"

            ratingListView.Items(1).ImageIndex = 1
            ratingListView.Items(1).Text = "     PG"

            ratingListView.Items(2).ImageIndex = 2
            ratingListView.Items(2).Text = "     7-9 PG"

            ratingListView.Items(3).ImageIndex = 3
            ratingListView.Items(3).Text = "     10-12 PG"

            ratingListView.Items(4).ImageIndex = 4
            ratingListView.Items(4).Text = "     16"

            ratingListView.Items(5).ImageIndex = 5
            ratingListView.Items(5).Text = "     18"
        End If

        ' Tags are loaded after relabelling because the lookup matches on each item's text.
        LoadRatingPermissionValues(LoadRatingPermissionsFromDatabase)
    End Sub

    Private Function LoadRatingPermissionsFromDatabase() As DataSet
        Dim ratingPermissionData As New DataSet
        ' Every row of CV_AccessRatings goes into a table named "RatingPermissions", the name that
        ' LoadRatingPermissionValues looks up.
        dbConn.Fill(ratingPermissionData, "RatingPermissions", "SELECT * From CV_AccessRatings")
        Return ratingPermissionData

    End Function


    ''' <summary>
    ''' For each rating item, finds the rows whose Title equals the trimmed item text and stores
    ''' their PermissionValue in the item's Tag. With code "64" the text first goes through
    ''' ConvertNZRatingToAURating, so rows are matched on the converted title rather than the
    ''' displayed one. If no row matches, the Tag is left unchanged; if several match, the last one
    ''' wins.
    ''' </summary>
    Private Sub LoadRatingPermissionValues(ByVal ratingPermissionDataset As DataSet)
        Dim ratingText As String
        For Each itmRating As ListViewItem In ratingListView.Items
            ratingText = itmRating.Text.Trim
            If (String.Compare(_countryCode, "64", True) = 0) Then
                ratingText = ConvertNZRatingToAURating(itmRating.Text.Trim)
            End If

            Dim iPermissionValue As Integer

            For Each dtrRatingPermission As DataRow In ratingPermissionDataset.Tables("RatingPermissions").Select("Title='" + ratingText + "'")
                ' Each row starts from 0 rather than from the previous row's number.
                iPermissionValue = 0
                CvTransformer.TryToGetIntValue(dtrRatingPermission, "PermissionValue", iPermissionValue)

                itmRating.Tag = iPermissionValue
            Next
        Next

    End Sub

    ''' <summary>
    ''' Reads the current profile name into the label, then copies that profile's mapped attribute
    ''' names and group filter from the mapping file into the form's fields.
    ''' </summary>
    Private Sub SetProfileVariables()

        Dim registryKey As Microsoft.Win32.RegistryKey = Nothing
        Try
            registryKey = Registry.LocalMachine.OpenSubKey("Software\Elvaria\ElvaRia Library", True)
            currentProfileUsedLabel.Text = CStr(registryKey.GetValue("LDAP_Profile"))
        Catch ex As Exception
            LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{35DF5288-D519-422F-9464-86CB09CB11CD}")
        End Try

        ' The default name is used when the key or its value is absent or the value is empty;
        ' otherwise the label keeps the registry text untrimmed.
        If registryKey Is Nothing OrElse registryKey.GetValue("LDAP_Profile") Is Nothing Then
            currentProfileUsedLabel.Text = "Active Directory"
        ElseIf (registryKey.GetValue("LDAP_Profile").Equals("")) Then
            currentProfileUsedLabel.Text = "Active Directory"
        End If
        If registryKey IsNot Nothing Then registryKey.Close()

        mappingDataset = New DataSet("Mappings")
        ' The file is read again here, so it must exist. AccessManagerForm_Load writes the default file before
        ' calling this.
        mappingDataset.ReadXml(CvLibraryServerInfo.ProfileConfigurationFilePath)
        ' Fields are set only from a row whose ProfileName equals the label text exactly. With no
        ' match they keep their earlier values, and with duplicate names the later row overrides
        ' the earlier one.
        If mappingDataset.Tables.Contains("Mapping") Then
            Dim mappingTable As DataTable = mappingDataset.Tables("Mapping")
            For Each mappingNewRow As DataRow In mappingTable.Rows
                If mappingNewRow("ProfileName") = currentProfileUsedLabel.Text Then
                    member_mapped = CStr(mappingNewRow("Mapped_member"))
                    memberOf_mapped = CStr(mappingNewRow("Mapped_memberOf"))
                    cn_mapped = CStr(mappingNewRow("mapped_cn"))
                    sAMAccountName_mapped = CStr(mappingNewRow("mapped_sAMAccountName"))
                    ldapFilterTextBox.Text = CStr(mappingNewRow("Mapped_groupFilter"))
                    groupFilter = CStr(mappingNewRow("Mapped_groupFilter"))

                End If
            Next
        End If


    End Sub

End Class

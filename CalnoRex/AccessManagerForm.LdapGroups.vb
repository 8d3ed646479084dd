' Fills two tree views on the form: the LDAP groups found on each configured host, and the access
' groups stored in the database with their assigned LDAP groups beneath them. A refresh starts
' GetLDAPGroups on a background thread, which searches each host with the form's filter and
' expands member groups recursively through IsGroup, GetGroupCommonName and AddChildrenGroups. All
' tree and control changes from that thread go back through Invoke, and the host and refresh
' controls are re-enabled on normal completion, after failed validation and in its general error
' handler. The existingGroups list is shared by the host loop and the recursion and is reset for
' each host, so duplicate checks apply within one host only. The right panel's context menu is
' rebuilt on each right-click from the type of the selected node, and its add and edit items start
' label editing on that node.
Imports System.IO
Imports System.Data
Imports FenviNor
Imports TreeViewMS
Imports System.DirectoryServices
Imports ElvaRia
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.Collections.Generic


Partial Public Class AccessManagerForm
    Inherits Form

    ''' <summary>
    ''' Holds the whole CV_AccessGroupEntity table for PopulateElvaRiaGroups, which clears it before
    ''' each fill so rows from an earlier load do not pile up, then filters it in memory per access
    ''' group.
    ''' </summary>
    Private globalDataset As New DataSet

    ' expected LDAP object

    ' Variable declaration
    Private tooltip1 As New CBalloonToolTip

    ' index of the combobox
    Private m_CurrentSelectedHostComboBoxIndex As Integer = 0
    ' currently selected information for HostComboBox

    ''' <summary>
    ''' Holds "61" only until the constructor replaces it with ElvaRia.Resources.CountryCode.
    ''' </summary>
    Private _countryCode As String = "61"

    Private tooltip2 As New ToolTip()

    ''' <summary>
    ''' The designer controls have to exist before anything else here runs, so InitializeComponent
    ''' comes before the database and country code are set up.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' dbConn must be set before PopulateElvaRiaGroups runs, because that method fills the
        ' dataset through it and opens its DataConnection.
        Me.dbConn = New FenviNor.Database(CvLibraryServerInfo.DatabaseFilePath)
        ' Retrieve the country code
        _countryCode = ElvaRia.Resources.CountryCode

    End Sub

#Region "LDAP functions"
    ''' <summary>
    ''' Starts the LDAP search off the UI thread and locks the host and refresh controls until
    ''' GetLDAPGroups unlocks them through Invoke, so a second search or a host list change cannot
    ''' begin mid-search.
    ''' </summary>
    Private Sub RefreshButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles refreshButton.Click
        Try
            'the listbox is empty
            If Me.HostComboBox.Items.Count = 0 Then
                MsgBox("The LDAP Hosts list is empty, please add a LDAP Host", MsgBoxStyle.Exclamation, Me.Text)
                Exit Sub
            End If

            ' reset the existing groups array list
            existingGroups = New ArrayList()

            ' The thread runs at lowest priority so the form stays responsive while the directory
            ' searches run; existingGroups is emptied just before, so the first host starts with
            ' no groups recorded.
            getLDAPGroupThread = New Threading.Thread(AddressOf Me.GetLDAPGroups)
            getLDAPGroupThread.Priority = Threading.ThreadPriority.Lowest
            getLDAPGroupThread.Start()

            ' The controls are disabled only after Start succeeds; if creating or starting the
            ' thread throws, these lines are skipped and the controls stay usable.
            refreshButton.Enabled = False
            HostComboBox.Enabled = False
            AddHostButton.Enabled = False
            EditHostButton.Enabled = False
            RemoveHostButton.Enabled = False

            ' GetLDAPGroups later sets Maximum to 100 per host, so the bar starts from zero on
            ' each refresh.
            ProgressBar1.Value = 0

        Catch ex As Exception
            MsgBox("Access Manager encountered an error while starting a thread " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{ACD04A6F-7D60-455C-8635-AE2A266C38A3}")
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It first checks the credential text boxes, then reads the host
    ''' list and builds one tree node per host, attaching each finished tree on the UI thread before
    ''' moving to the next host.
    ''' </summary>
    Private Sub GetLDAPGroups()
        Dim oResultsCollection As SearchResultCollection
        Dim oResult As SearchResult
        Dim mySearcher As DirectorySearcher

        Try
            ' clear the nodes of the tree
            Invoke(New MethodInvoker(AddressOf Me.ldapGroupsTreeView.Nodes.Clear))

            ' Error checking here
            Dim errorMessage As String = Nothing

            ' Both checks run, so when both fields are empty the message holds both texts, the
            ' username part first.
            If userNameTextBox.Text.Equals("") Then
                errorMessage = "The username field cannot be empty" & vbCrLf & vbCrLf & "Please enter an username" & vbCrLf & vbCrLf
            End If

            If passwordTextBox.Text.Equals("") Then
                errorMessage &= "The password field cannot be empty" & vbCrLf & vbCrLf & "Please enter a password"
            End If

            ' errorMessage stays Nothing when both fields are filled, and in Visual Basic Nothing
            ' compares equal to "", so this test is False and the search goes on.
            If errorMessage <> "" Then
                MsgBox(errorMessage, MsgBoxStyle.Exclamation, Text)
                ' The controls were disabled on the UI thread, so re-enabling them from this
                ' thread is sent through Invoke.
                Invoke(New MethodInvoker(Sub()
                refreshButton.Enabled = True
                HostComboBox.Enabled = True
                AddHostButton.Enabled = True
                EditHostButton.Enabled = True
                RemoveHostButton.Enabled = True
                ProgressBar1.Value = 0
                End Sub))

                ' Leaving here skips the whole host loop, so no directory query runs. The text
                ' boxes are only checked for being non-empty; each host below binds with its own
                ' stored UserName and Password.
                Exit Sub
            End If

        Catch ex As Exception
            ' An exception during validation is only logged; execution falls through to the host
            ' loop.
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{FB32ED39-D7D5-4B9D-BB63-BBAE0D5B9F8E}")
        End Try

        Try
            ' The host list is read again on every refresh. Maximum is 100 per host, so three
            ' hosts give 300.
            Dim hostList As List(Of LdapHostInfo) = AccessManagerConfigurationManager.ReadLDAPHostsListFromXML()
            Invoke(New MethodInvoker(Sub() ProgressBar1.Maximum = hostList.Count * 100))

            Dim curTick As Integer = 0

            ' Each host gets its own root node and its own pass over the results; existingGroups
            ' is replaced after each host, so a group found on two hosts appears under both.
            For Each host As LdapHostInfo In hostList

                curTick += 1
                ' create a new rootnode
                Dim curLDAPHostnode As New TreeNode()
                ' The host address is the node text unless the search returns no entries, in which
                ' case it is replaced by "No matches found".
                curLDAPHostnode.Text = host.Address

                ' oRoot is a form field and is overwritten for each host, so after the loop it
                ' refers to the last host tried.
                Me.oRoot = New DirectoryEntry(host.Address)
                oRoot.AuthenticationType = AuthenticationTypes.None
                oRoot.Username = host.UserName
                oRoot.Password = host.Password

                mySearcher = New DirectorySearcher(oRoot)
                Try
                    ' The filter comes straight from the filter text box and the scope is the
                    ' whole subtree under the host address.
                    mySearcher.Filter = Me.ldapFilterTextBox.Text
                    mySearcher.SearchScope = SearchScope.Subtree

                    oResultsCollection = mySearcher.FindAll()

                    ' If FindAll gives Nothing, the host node is never added to the tree.
                    If Not oResultsCollection Is Nothing Then
                        For Each oResult In oResultsCollection

                            Dim aggregate As String = oResult.Path
                            Dim individualData As String() = aggregate.Split("/"c)

                            ' Description : no commmon class exists between edirectory and active directory. This code will retrieve groupname and then update combo box list
                            ' Get the CN attribute value
                            Dim groupName As String = ""
                            Try
                                ' If Active Directory
                                If ActiveDirectoryRadioBtn.Checked Then
                                    ' For Active Directory the name is the first value of the
                                    ' cn_mapped property of the result.
                                    groupName = oResult.Properties.Item(cn_mapped).Item(0)
                                End If

                                ' eDirectory
                                If eDirectoryRadioBtn.Checked Then
                                    ' For eDirectory the name is the fourth path segment, which in
                                    ' the example above is the whole "cn=Admins,o=Org".
                                    groupName = individualData(3)
                                End If

                            Catch ex1 As Exception
                                ' If the name lookup throws, groupName stays empty and the node is
                                ' still added with blank text.
                                Trace.WriteLine(ex1.Message)

                            End Try

                            Dim tmpNode As New LDAPGroupNode()
                            tmpNode.Text = groupName
                            tmpNode.ImageIndex = 0
                            tmpNode.SelectedImageIndex = 0
                            ' The node's DN is the last path segment, the same value later checked
                            ' against existingGroups.
                            tmpNode.setDN(individualData(individualData.Length - 1))

                            ' Each member value costs at least one extra directory search in
                            ' IsGroup, plus one more in GetGroupCommonName and AddChildrenGroups
                            ' when it is a group, so large groups make the refresh slow.
                            If oResult.Properties.Contains(member_mapped) Then

                                For Each str As String In oResult.Properties.Item(member_mapped)
                                    Dim newTmpNode As New LDAPGroupNode()
                                    If IsGroup(str.ToString(), host.Address, host.UserName, host.Password) Then

                                        newTmpNode.Text = GetGroupCommonName(str.ToString(), host.Address, host.UserName, host.Password)
                                        newTmpNode.setCommonName(newTmpNode.Text)
                                        newTmpNode.setDN(str.ToString())

                                        ' add the group into the list
                                        existingGroups.Add(str.ToString().Trim())
                                        ' The same existingGroups list is passed down, so nested
                                        ' groups recorded during recursion also count for the
                                        ' checks in this loop.
                                        tmpNode.Nodes.Add(AddChildrenGroups(convertDNtoCN(str.ToString()),
                                                                                                newTmpNode,
                                                                                                existingGroups,
                                                                                                host.Address,
                                                                                                host.UserName,
                                                                                                host.Password))
                                    End If

                                Next
                            End If

                            ' A result already recorded as a member of an earlier result is not
                            ' added again at top level. Order matters: if A lists B as a member
                            ' and A comes first, B shows only under A; if B comes first, it shows
                            ' both at top level and under A.
                            If Not existingGroups.Contains(individualData(individualData.Length - 1)) Then
                                curLDAPHostnode.Nodes.Add(tmpNode)
                            End If

                            ' Recorded after the check, so a later duplicate in the same result
                            ' set is skipped.
                            existingGroups.Add(individualData(individualData.Length - 1))
                        Next

                        curLDAPHostnode.ImageIndex = 1
                        curLDAPHostnode.SelectedImageIndex = 1

                        ' Count is read after the loop, so an empty result set still yields a host
                        ' node, labelled "No matches found".
                        If oResultsCollection.Count = 0 Then
                            curLDAPHostnode.Text = "No matches found"
                        End If
                        ' Call the Marshal to update list
                        refreshTreeMarshall = New RefreshTree(AddressOf RefreshLDAPGroups)
                        Dim args(0) As Object
                        args(0) = curLDAPHostnode
                        ' The node tree is built on this thread but only attached to the control
                        ' on the UI thread through ldapGroupsTreeView.Invoke.
                        Me.ldapGroupsTreeView.Invoke(refreshTreeMarshall, args)
                    End If

                Catch taex As Threading.ThreadAbortException
                    ' Do nothing, normal behaviour

                Catch ex As Exception
                    ' A failed host still advances the bar by its 100 ticks, and the loop
                    ' continues with the next host after the message.
                    Invoke(New IncrementProgressBarDelegate(AddressOf ProgressBar1.Increment), 100)
                    Invoke(New MethodInvoker(Sub() ProgressBar1.Text = "testing"))
                    MsgBox("Access Manager was unable to retrieve a list of LDAP groups from the server :" & vbCrLf & vbCrLf & host.Address & vbCrLf & vbCrLf & ex.Message & ex.StackTrace, MsgBoxStyle.Critical, Text)
                    FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{9958E255-05E1-4F00-B3DF-14BC2751CA6F}")
                End Try

                ' Empty the array list
                existingGroups = New ArrayList()
            Next

            ' Sorting is switched on once, after every host node is added, and the bar is set to
            ' Maximum whether or not any host failed.
            Invoke(New MethodInvoker(Sub()
            ldapGroupsTreeView.Sorted = True
            HostComboBox.Enabled = True
            AddHostButton.Enabled = True
            EditHostButton.Enabled = True
            RemoveHostButton.Enabled = True
            refreshButton.Enabled = True

            ProgressBar1.Value = ProgressBar1.Maximum
            End Sub))

        Catch taex As Threading.ThreadAbortException
            ' The form is closing, as in the host loop.

        Catch ex As Exception
            ' Reached for failures outside the per-host handler, such as reading the host list;
            ' the controls are re-enabled but the progress bar is left as it was.
            Trace.WriteLine(ex.Message)
            MsgBox("Access Manager was unable to retrieve a list of LDAP groups" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
            Invoke(New MethodInvoker(Sub()
            HostComboBox.Enabled = True
            AddHostButton.Enabled = True
            EditHostButton.Enabled = True
            RemoveHostButton.Enabled = True
            refreshButton.Enabled = True
            End Sub))
        End Try

    End Sub 'GetLDAPGroups

    ' delegate for the threading ; no need to invoke or begin invoke
    Private Sub RefreshLDAPGroups(ByVal nodes As TreeNode)

        ' Called on the UI thread through Invoke; ExpandAll runs after each host, so every tree
        ' added so far is shown open.
        Me.ldapGroupsTreeView.Nodes.Add(nodes)
        Me.ldapGroupsTreeView.ExpandAll()

    End Sub

    ''' <summary>
    ''' Returns True when a search for the given value finds at least one group entry; the filter
    ''' depends on the directory type radio buttons. With neither checked, the searcher keeps its
    ''' default filter.
    ''' </summary>
    Private Function IsGroup(ByVal dn As String, ByVal ldapAddress As String, ByVal username As String, ByVal password As String) As Boolean
        Dim oResultsCollection As SearchResultCollection = Nothing
        Dim oDirectory As New DirectoryEntry(ldapAddress)
        Dim mySearcher As New DirectorySearcher(oDirectory)

        Try
            oDirectory.AuthenticationType = AuthenticationTypes.None
            oDirectory.Username = username
            oDirectory.Password = password

            If ActiveDirectoryRadioBtn.Checked Then
                ' For Active Directory the value is matched as a full distinguished name against
                ' objectCategory Group.
                mySearcher.Filter = "(&(objectCategory=Group)(distinguishedName=" & EscapeLdapFilterValue(dn) & "))"
            End If

            If eDirectoryRadioBtn.Checked Then
                ' For eDirectory the same full value is matched against cn on groupOfNames
                ' entries.
                mySearcher.Filter = "(&(objectClass=groupOfNames)(cn=" & EscapeLdapFilterValue(dn) & "))"
            End If

            Trace.WriteLine("Filter is :" + mySearcher.Filter.ToString())

            ' Only the existence of a match matters here, so attribute values are not fetched.
            mySearcher.PropertyNamesOnly = True

            oResultsCollection = mySearcher.FindAll()

            If oResultsCollection.Count > 0 Then
                Trace.WriteLine("Group found")

                ' Returning inside Try still runs Finally, so the results, searcher and entry are
                ' disposed on this path too.
                Return True

            End If

        Catch ex As Exception
            ' After the message the function falls through to return False, so the caller treats
            ' the member as not a group and skips it.
            MsgBox("Access Manager encountered an error accessing the LDAP server" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{012EB976-AE2C-44DD-A54A-CEA626BEEFBE}")
        Finally
            If oResultsCollection IsNot Nothing Then oResultsCollection.Dispose()
            mySearcher.Dispose()
            oDirectory.Dispose()
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Looks up an entry by distinguished name and returns the first value of its cn_mapped
    ''' property. The Active Directory filter is used whichever radio button is checked; Nothing is
    ''' returned when there is no match or the search fails.
    ''' </summary>
    Private Function GetGroupCommonName(ByVal dn As String, ByVal ldapAddress As String, ByVal username As String, ByVal password As String) As String
        Dim oResultsCollection As SearchResultCollection = Nothing
        Dim oDirectory As New DirectoryEntry(ldapAddress)
        Dim mySearcher As New DirectorySearcher(oDirectory)

        Try
            oDirectory.AuthenticationType = AuthenticationTypes.None
            oDirectory.Username = username
            oDirectory.Password = password

            mySearcher.Filter = "(&(objectCategory=Group)(distinguishedName=" & EscapeLdapFilterValue(dn) & "))"

            Trace.WriteLine("Get common name : " + mySearcher.Filter)

            ' Only cn_mapped is requested, the one attribute read below.
            mySearcher.PropertiesToLoad.Add(cn_mapped)

            oResultsCollection = mySearcher.FindAll()


            If oResultsCollection.Count > 0 Then
                For Each oResult As SearchResult In oResultsCollection
                    ' The loop returns on its first pass, so only the first matching entry is
                    ' used.
                    Return oResult.Properties.Item(cn_mapped).Item(0)
                Next
            Else
                Return Nothing
            End If

        Catch ex As Exception
            MsgBox("Access Manager encountered an error accessing the LDAP server" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{3FA0603F-AACE-49BF-85A0-1B7AF6F60563}")
            Return Nothing
        Finally
            If oResultsCollection IsNot Nothing Then oResultsCollection.Dispose()
            mySearcher.Dispose()
            oDirectory.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Searches for group entries whose cn_mapped equals the given value, and for each member that
    ''' IsGroup accepts adds a child to rootNode, recursing into that child. It returns rootNode
    ''' with its children, or Nothing after an error.
    ''' </summary>
    Private Function AddChildrenGroups(ByVal dn As String, ByVal rootNode As TreeNode, ByVal existingGroups2 As ArrayList, ByVal ldapAddress As String, ByVal username As String, ByVal password As String) As TreeNode
        Dim oResultsCollection As SearchResultCollection = Nothing
        Dim oDirectory As New DirectoryEntry(ldapAddress)

        ' filters out the CN entry addresses (LDAP limitation)

        Dim mySearcher As New DirectorySearcher(oDirectory)

        Try
            oDirectory.AuthenticationType = AuthenticationTypes.None
            oDirectory.Username = username
            oDirectory.Password = password

            ' reset the filter
            'groupfilter:the object attributes are used during searching
            mySearcher.Filter = "(&(" + groupFilter + ")(" + cn_mapped + "=" + EscapeLdapFilterValue(dn) + "))"

            'create a searchdirectory item
            mySearcher.PropertiesToLoad.Add(member_mapped)
            ' The filter combines groupFilter with a cn_mapped match on the value passed through
            ' EscapeLdapFilterValue, and only member_mapped is loaded.
            oResultsCollection = mySearcher.FindAll()

            If oResultsCollection.Count > 0 Then
                For Each oResult As SearchResult In oResultsCollection

                    If oResult.Properties.Contains(member_mapped) Then
                        For Each member As Object In oResult.Properties.Item(member_mapped)

                            Dim tmpNode As New LDAPGroupNode()

                            ' Each member is checked with IsGroup and, if a group, named by
                            ' GetGroupCommonName before its node is used.
                            If IsGroup(member.ToString(), ldapAddress, username, password) Then
                                tmpNode.Text = GetGroupCommonName(member.ToString(), ldapAddress, username, password)
                                tmpNode.setCommonName(tmpNode.Text)
                                tmpNode.setDN(member.ToString())

                                ' A group already met in this host's tree is shown but not expanded again.
                                If existingGroups2.Contains(member.ToString()) Then
                                    ' An already recorded group gets a node with no children. This
                                    ' stops endless recursion when membership loops, for example
                                    ' when A is a member of B and B is a member of A.
                                    rootNode.Nodes.Add(tmpNode)
                                Else
                                ' The group is recorded before recursing, so a loop that leads
                                ' back to it ends at the check above.
                                existingGroups2.Add(member.ToString())

                                ' recursion
                                rootNode.Nodes.Add(AddChildrenGroups(convertDNtoCN(member.ToString()),
                                                                                    tmpNode,
                                                                                    existingGroups2,
                                                                                    ldapAddress,
                                                                                    username,
                                                                                    password))
                                End If

                            End If
                        Next
                    End If
                Next
            End If
            ' The returned node is the one passed in, now with its child groups attached; the
            ' caller adds it to its own parent.
            Return rootNode
        Catch ex As Exception
            MsgBox("Access Manager encountered an error accessing the LDAP server" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{7E67C048-407B-4F14-9CF3-681CA097F6B7}")
            ' On error the partial tree is dropped and Nothing goes back to the caller.
            Return Nothing
        Finally
            If oResultsCollection IsNot Nothing Then oResultsCollection.Dispose()
            mySearcher.Dispose()
            oDirectory.Dispose()
        End Try

    End Function

#End Region ' LDAP region

#Region "Right panel"

    ' Populate both groups in right panel  -> ElvaRia Access Groups, Assigned LDAP Groups
    Private Sub PopulateElvaRiaGroups()


        ' Clear the middle panel
        Try
            ' The tree and dataset are emptied before reloading; if this block fails, the second
            ' block still runs on whatever the dataset holds.
            Me.elvaRiaGroupsTreeView.Nodes.Clear()
            globalDataset.Clear()
            ' All entity rows are loaded in one query, so each access group below is matched in
            ' memory instead of with a query per group.
            dbConn.Fill(globalDataset, "AccessGroupEntity", "SELECT * From CV_AccessGroupEntity")
        Catch ex As Exception
            MsgBox("Access Manager encountered an error while accessing the database" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{D4E8C5B2-F7F4-4D75-8A45-EB65E0B6128D}")
        End Try


        Try
            Dim myXMLGroup As TreeNode
            Dim LDAPGroupRow As DataRow
            Dim ID As Integer


            ' This root is the node AddAccessGroup reaches as Nodes(0), and it is a plain
            ' TreeNode, which gives it the "Add Group" menu.
            myXMLGroup = New TreeNode
            myXMLGroup.Text = "ElvaRia Groups"
            myXMLGroup.ImageIndex = 4
            myXMLGroup.SelectedImageIndex = 4

            ' Groups come back sorted by name, so they appear alphabetically under the root.
            Using elvaRiaGroupCmd As New OleDbCommand("SELECT * FROM CV_AccessGroup ORDER BY AccessGroupName", Me.dbConn.DataConnection)
                Try
                    ' The connection is opened here and closed in Finally, so it is released even
                    ' if reading fails.
                    Me.dbConn.DataConnection.Open()

                    Using elvaRiaGroupReader As OleDbDataReader = elvaRiaGroupCmd.ExecuteReader()
                        If elvaRiaGroupReader.HasRows Then
                            While elvaRiaGroupReader.Read()
                                ' The node is made blank and its name, access value and ID are
                                ' then set from the row.
                                Dim xmlGroupNode As New AccessGroupNode(0, "")
                                xmlGroupNode.Text = elvaRiaGroupReader("AccessGroupName")
                                xmlGroupNode.AccessValue = elvaRiaGroupReader("AccessValue")

                                ID = elvaRiaGroupReader("ID")
                                xmlGroupNode.ID = ID

                                ' For group ID 5 the expression is AccessGroupID ='5', selecting
                                ' the assigned LDAP groups that belong to that access group.
                                Dim tmp() As Data.DataRow = globalDataset.Tables("AccessGroupEntity").Select("AccessGroupID ='" & ID & "'")

                                For Each LDAPGroupRow In tmp
                                    ' reconstruct the ID
                                    Dim accessLDAPGroupNode As New AssignedLDAPGroupNode(CStr(LDAPGroupRow.Item("Name")))
                                    ' Each assigned node keeps the row's ID and DN, and the DN is
                                    ' also stored in Tag.
                                    accessLDAPGroupNode.setID(LDAPGroupRow("ID"))
                                    accessLDAPGroupNode.setDN(LDAPGroupRow("DNIdentifier"))
                                    accessLDAPGroupNode.ImageIndex = 0
                                    accessLDAPGroupNode.SelectedImageIndex = 0
                                    accessLDAPGroupNode.Tag = LDAPGroupRow.Item("DNIdentifier")
                                    xmlGroupNode.Nodes.Add(accessLDAPGroupNode)
                                Next

                                xmlGroupNode.ImageIndex = 13
                                xmlGroupNode.SelectedImageIndex = 13

                                myXMLGroup.Nodes.Add(xmlGroupNode)
                            End While
                        End If

                    End Using
                Finally
                    Me.dbConn.DataConnection.Close()
                End Try
            End Using

            ' The root is attached only after every row is read, so an exception while reading
            ' leaves the tree empty, since it was cleared above.
            elvaRiaGroupsTreeView.Nodes.Add(myXMLGroup)
            elvaRiaGroupsTreeView.ExpandAll()
            elvaRiaGroupsTreeView.Refresh()

        Catch ex As Exception
            MsgBox("Access Manager encountered an error while accessing the database" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{FF6E308F-2BB2-4707-84C6-3A2F8E532B69}")
        End Try

    End Sub ' Populate groups

    ''' <summary>
    ''' A right-click first moves the selection to the node under the mouse unless that node is
    ''' already selected, then builds a new context menu whose items depend on the selected node's
    ''' type.
    ''' </summary>
    Private Sub ElvaRiaGroupsTreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles elvaRiaGroupsTreeView.MouseDown
        Dim selectedNode As TreeNode

        Try
            selectedNode = Me.elvaRiaGroupsTreeView.SelectedNode

            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim mouseOverNode As TreeNode = Me.elvaRiaGroupsTreeView.GetNodeAt(e.X, e.Y)

                If mouseOverNode IsNot Nothing Then
                    ' Keeping an existing selection lets a right-click act on several nodes picked
                    ' with Ctrl or Shift; clicking an unselected node replaces the selection with
                    ' that node alone.
                    If Not elvaRiaGroupsTreeView.SelectedNodes.Contains(mouseOverNode) Then
                        ' Was the selected node changed?
                        ' if the selected node is the same then don't do anything ; this procedure allows the allowance
                        ' of multiple selection with the use of ctrl & shift key
                        ' select only one if the new node is selected
                        Trace.WriteLine("Selecting :" + mouseOverNode.Text)

                        Me.elvaRiaGroupsTreeView.SelectedNode = mouseOverNode
                        selectedNode = Me.elvaRiaGroupsTreeView.SelectedNode
                    End If
                End If
            End If

            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim contextMenu As New Windows.Forms.ContextMenu()

                ' Both node subclasses are tested before plain TreeNode because they are TreeNodes
                ' too and would otherwise fall into the last branch. When no node is selected, no
                ' branch matches and the tree's ContextMenu stays as it was.
                If TypeOf selectedNode Is AccessGroupNode Then

                    ' New menu items and handlers are created on every right-click, and these form
                    ' fields end up pointing at the latest ones.
                    addGroupMenuItem = New System.Windows.Forms.MenuItem()
                    addGroupMenuItem.Text = "Add Group"
                    contextMenu.MenuItems.Add(addGroupMenuItem)
                    AddHandler addGroupMenuItem.Click, AddressOf AddAccessGroup

                    editGroupMenuItem = New System.Windows.Forms.MenuItem()
                    editGroupMenuItem.Text = "Edit Group"
                    contextMenu.MenuItems.Add(editGroupMenuItem)
                    AddHandler editGroupMenuItem.Click, AddressOf EditAccessGroup

                    removeGroupMenuItem = New System.Windows.Forms.MenuItem()
                    removeGroupMenuItem.Text = "Remove Group"
                    contextMenu.MenuItems.Add(removeGroupMenuItem)
                    AddHandler removeGroupMenuItem.Click, AddressOf RemoveAccessGroup

                    ' assign the context menu
                    Me.elvaRiaGroupsTreeView.ContextMenu = contextMenu

                ElseIf TypeOf selectedNode Is AssignedLDAPGroupNode Then

                    removeGroupMenuItem = New System.Windows.Forms.MenuItem()
                    removeGroupMenuItem.Text = "Remove LDAP Group"
                    contextMenu.MenuItems.Add(removeGroupMenuItem)
                    ' Removing an assigned LDAP group uses the same RemoveAccessGroup handler as
                    ' removing an access group.
                    AddHandler removeGroupMenuItem.Click, AddressOf RemoveAccessGroup

                    ' assign the context menu
                    Me.elvaRiaGroupsTreeView.ContextMenu = contextMenu

                ElseIf TypeOf selectedNode Is TreeNode Then

                    addGroupMenuItem = New MenuItem()
                    addGroupMenuItem.Text = "Add Group"
                    contextMenu.MenuItems.Add(addGroupMenuItem)
                    AddHandler addGroupMenuItem.Click, AddressOf AddAccessGroup

                    ' assign the context menu
                    Me.elvaRiaGroupsTreeView.ContextMenu = contextMenu

                End If
            End If
        Catch ex As Exception
            MsgBox("Access Manager encountered an error" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{FC455FD2-F4D4-45BD-A3CC-A24117C14354}")
        End Try

    End Sub

    ' Used by both the add Assigned LDAP Group & the add new Access Group
    Private Sub AddAccessGroup(ByVal sender As Object, ByVal e As EventArgs)

        ' Nodes(0) is the "ElvaRia Groups" root added by PopulateElvaRiaGroups.
        ' GetNodeCount(False) counts only its direct children, so a count of 30 rejects the 31st
        ' group.
        If elvaRiaGroupsTreeView.Nodes(0).GetNodeCount(False) > 29 Then
            ' Maximum of 30 groups 
            MsgBox("Access Manager only allows for a maximum of 30 groups to be added.", MsgBoxStyle.Information, "Access Manager: Too many groups")
            ' Returning here adds no node, so the tree and the label editor are left unchanged.
            Exit Sub
        End If

        Try
            ' The new group starts blank and is put straight into label editing, so the name the
            ' user types becomes its text.
            Dim node As New AccessGroupNode(0, "")
            node.ImageIndex = 13
            node.SelectedImageIndex = 13
            elvaRiaGroupsTreeView.Nodes(0).Nodes.Add(node)
            elvaRiaGroupsTreeView.LabelEdit = True
            Me.elvaRiaGroupsTreeView.SelectedNode = node

            If Not Me.elvaRiaGroupsTreeView.SelectedNode.IsEditing Then
                Me.elvaRiaGroupsTreeView.SelectedNode.BeginEdit()
            End If
        Catch ex As Exception
            MsgBox("Access Manager encountered an error" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{A7FAE107-75B6-41AC-A63E-11FC3F27A504}")
        End Try

    End Sub

    ''' <summary>
    ''' Sets editExisting and saves the label as it was in editExistingLabel before editing starts,
    ''' then opens the label editor on the selected node.
    ''' </summary>
    Private Sub EditAccessGroup(ByVal sender As Object, ByVal e As EventArgs)
        Try
            editExisting = True
            editExistingLabel = Me.elvaRiaGroupsTreeView.SelectedNode.Text

            ' LabelEdit is switched on only for this action, and BeginEdit is skipped if the node
            ' is already being edited.
            If Me.elvaRiaGroupsTreeView.SelectedNode IsNot Nothing Then
                Me.elvaRiaGroupsTreeView.LabelEdit = True
                If Not Me.elvaRiaGroupsTreeView.SelectedNode.IsEditing Then
                    Me.elvaRiaGroupsTreeView.SelectedNode.BeginEdit()
                End If
            End If

        Catch ex As Exception
            MsgBox("Access Manager encountered an error" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{C7C9506E-B6E9-4C62-A8A2-43430D988F07}")
        End Try
    End Sub

#End Region

End Class

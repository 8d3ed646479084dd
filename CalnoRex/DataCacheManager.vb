Imports System.DirectoryServices
Imports System.Text


Class DataCacheManager
    Implements IDisposable

    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The class holds no disposable fields, so there is nothing to release; only the flag is
        ' set.
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Read LDAPHost from local access manager xml, parse from data
    ''' at each host, first cache all groups info
    ''' secondly cache all users info and their permission values
    ''' </summary>
    ''' <param name="ldapGroupComparer"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCacheGroupData(ByVal mappedInfo As AmMappedInfo, ByVal globalDataset As DataSet, ByVal defaultProfile As String, ByVal groupFilterString As String, ByVal userFilterString As String, ByVal ldapGroupComparer As GroupComparer, ByVal ldapuserComparer As UserComparer) As CacheGroupCollection
        Dim groupData As New CacheGroupCollection
        Try
            Dim ldapHostInfos As List(Of LdapHostInfo) = AccessManagerConfigurationManager.ReadLDAPHostsListFromXML()
            For Each hostObject As LdapHostInfo In ldapHostInfos

                ' Each host has its own Try. An exception from one host is logged and the loop
                ' moves on to the next host.
                Try
                    CacheLdapHostInfo(mappedInfo, globalDataset, defaultProfile, groupFilterString, userFilterString, ldapGroupComparer, groupData, hostObject)
                Catch ex As Exception
                    FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{D827AAFF-4C8A-4898-A3A5-71958E5D02DE}")
                End Try
            Next

            ' sort user list
            groupData.UserList.Sort(ldapuserComparer)

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{D827AAFF-4C8A-4898-A3A5-71958E5D02DE}")
        End Try

        Return groupData
    End Function

    ''' <summary>
    ''' Added the checking of the primary group users in the calculation of the 
    ''' permission value to updates the cachegroupdata permission value
    ''' </summary>
    ''' <param name="globalDataset"></param>
    ''' <param name="mappedInfo"></param>
    ''' <param name="defaultProfile"></param>
    ''' <param name="userFilterString"></param>
    ''' <param name="hostObject"></param>
    ''' <param name="group"></param>
    ''' <param name="oResult"></param>
    ''' <param name="userResult"></param>
    ''' <remarks></remarks>
    Private Sub CheckPrimaryGroup(ByVal mappedInfo As AmMappedInfo, ByVal globalDataset As DataSet, ByVal defaultProfile As String, ByVal userFilterString As String, _
                                  ByVal hostObject As LdapHostInfo, ByVal group As String, ByVal oResult As System.DirectoryServices.SearchResult, ByVal userResult As CachedUserResult)
        Dim primaryGroupBinding As String = Nothing
        Try
            ' Primary group resolution uses SID binding and only runs for Active Directory; for
            ' other profiles this method does nothing.
            If defaultProfile = "Active Directory" Then
                primaryGroupBinding = hostObject.Address.Substring(0, hostObject.Address.LastIndexOf("/") + 1)
                primaryGroupBinding = primaryGroupBinding + "<SID={0}>"

                'Get the user SID
                Dim tmpUserSidPropertyValues As System.DirectoryServices.ResultPropertyValueCollection = oResult.Properties("objectSid")
                Dim userSIDByte As Byte() = Nothing

                If tmpUserSidPropertyValues.Count > 0 Then
                    userSIDByte = CType(tmpUserSidPropertyValues(0), Byte())
                End If

                ' Read the PrimatyGroupId of user to check whether object is one of the user.
                Dim tmpPrimaryGroupPropertyValues As System.DirectoryServices.ResultPropertyValueCollection = oResult.Properties("primaryGroupID")

                Dim PrimaryGroupID As Integer = 0

                If tmpPrimaryGroupPropertyValues.Count > 0 Then
                    PrimaryGroupID = CInt(tmpPrimaryGroupPropertyValues(0))
                End If

                ' A user with no objectSid leaves userSIDByte as Nothing, so this call throws. The
                ' catch below logs it and the user keeps the permission value gathered so far.
                primaryGroupBinding = String.Format(primaryGroupBinding, BuildOctetString(CreatePrimaryGroupSID(userSIDByte, PrimaryGroupID)))

                Using oGe As DirectoryEntry = New DirectoryEntry(primaryGroupBinding)
                    oGe.AuthenticationType = AuthenticationTypes.None
                    oGe.Username = hostObject.UserName
                    oGe.Password = hostObject.Password

                    ' The searcher has no filter and is rooted at the primary group object, so its
                    ' results begin with that group.
                    Using oSearcher As DirectorySearcher = New DirectorySearcher(oGe)
                        oSearcher.PageSize = 900

                        Using oResultCollection2 As SearchResultCollection = oSearcher.FindAll
                            For Each oResult2 As System.DirectoryServices.SearchResult In oResultCollection2

                                Dim vDNIdentifier As String = CStr(oResult2.Properties("distinguishedName").Item(0))
                                ' Quotes are doubled for the DataTable.Select string literal
                                ' below.
                                vDNIdentifier = vDNIdentifier.Replace("'", "''")

                                For Each accessGroupEntityRow As DataRow In globalDataset.Tables("AccessGroupEntity").Select("DNIdentifier='" & vDNIdentifier & "'")
                                    For Each accessGroupRow As DataRow In globalDataset.Tables("AccessGroup").Select("ID='" & accessGroupEntityRow("AccessGroupID") & "'")
                                        userResult.PermissionValue = userResult.PermissionValue Or Integer.Parse(accessGroupRow("AccessValue"))
                                        Try
                                            AmLog.DetailedLog(String.Format("Matched(3) accessGroupRow: {0}, MappedSAMAccountName: {1}, group: {2}, uservalue: {3}", userFilterString, mappedInfo.SAMAccountName, group, userResult.PermissionValue))
                                        Catch
                                        End Try

                                    Next
                                Next

                            Next
                        End Using

                    End Using
                End Using
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, $"Error while checking primary group at LDAP Server: {primaryGroupBinding}", "{BD502E4E-7863-4789-85F8-8085B375714A}")
            ' Just move on to next ldaphost
        End Try
    End Sub

    ''' <summary>
    ''' Adds to the user's permission value the access values of the access groups
    ''' that hold the group, its parent groups or its child groups.
    ''' </summary>
    ''' <param name="mappedInfo"></param>
    ''' <param name="group"></param>
    ''' <param name="userResult"></param>
    ''' <remarks></remarks>
    Private Sub CacheUsersResult(ByVal mappedInfo As AmMappedInfo, ByVal globalDataset As DataSet, ByVal defaultProfile As String, ByVal userFilterString As String, _
           ByVal ldapGroupComparer As GroupComparer, ByVal groupData As CacheGroupCollection, ByVal hostObject As LdapHostInfo, ByVal group As String, ByVal userResult As CachedUserResult)
        Try
            AmLog.DetailedLog($"Processing UserFilterString: {userFilterString}, MappedSAMAccountName: {mappedInfo.SAMAccountName}, group: {group}")
        Catch
        End Try

        ' Doubling single quotes keeps the value a valid string literal in DataTable.Select
        ' expressions. groupLiteral holds the quote-doubled form for those expressions, while
        ' group keeps the stored DN for the list lookups and log lines below.
        Dim groupLiteral As String = group.Replace("'", "''")


        Try
            ' 1) check if the current user is included in any of the access groups
            For Each accessGroupEntityRow As DataRow In globalDataset.Tables("AccessGroupEntity").Select("DNIdentifier='" & groupLiteral & "'")
                For Each accessGroupRow As DataRow In globalDataset.Tables("AccessGroup").Select("ID='" & accessGroupEntityRow("AccessGroupID") & "'")
                    ' Access values are combined with Or, so permissions only ever accumulate, and
                    ' matching the same access group twice changes nothing. For example, 1 Or 4
                    ' gives 5, and 5 Or 4 stays 5. A non-numeric AccessValue throws and ends this
                    ' step for the group.
                    userResult.PermissionValue = userResult.PermissionValue Or Integer.Parse(accessGroupRow("AccessValue"))
                    Try
                        AmLog.DetailedLog($"Matched accessGroupRow: {userFilterString}, MappedSAMAccountName: {mappedInfo.SAMAccountName}, group: {group}, uservalue: {userResult.PermissionValue}")
                    Catch
                    End Try

                Next
            Next
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, $"Error occurs during caching process with group name: {group}", "{AFDF503F-33C7-4A22-A678-F42673577A7A}")
        End Try

        '2). Retrieve group's parent(ancestor) list
        Dim parentList As ArrayList = Nothing
        ' BinarySearch only works because ParentList was sorted with this same comparer in
        ' CacheLdapGroupInfo. Any new additions to ParentList must be followed by a sort before
        ' this lookup.
        Dim i As Integer = groupData.ParentList.BinarySearch(New LdapGroupInfo(group, New ArrayList), ldapGroupComparer)
        If i >= 0 Then
            ' In ParentList entries the second LdapGroupInfo list holds the ancestor DNs. After a
            ' failed lookup it keeps the ancestors found before it.
            parentList = groupData.ParentList.Item(i).ChildList
        End If

        Dim accessGroupName As String = Nothing
        Try
            ' 3) check special scenario where the parent group is in the access list
            If Not parentList Is Nothing Then
                For Each paGroupName As String In parentList
                    ' check for special case where group's parent is in the scope of access group
                    accessGroupName = paGroupName
                    ' Quotes are doubled for the DataTable.Select string literal below.
                    accessGroupName = accessGroupName.Replace("'", "''")
                    Dim parentAccessGroupEntityRowList() As DataRow = globalDataset.Tables("AccessGroupEntity").Select("DNIdentifier='" & accessGroupName & "'")

                    If parentAccessGroupEntityRowList Is Nothing Then
                        Continue For  ' to skip this parent group name
                    End If

                    For Each parentAccessGroupEntityRow As DataRow In globalDataset.Tables("AccessGroupEntity").Select("DNIdentifier='" & accessGroupName & "'")

                        If parentAccessGroupEntityRow Is Nothing Then
                            Continue For
                        End If

                        Dim parentAccessGroupRowList() As DataRow = globalDataset.Tables("AccessGroup").Select("ID='" & parentAccessGroupEntityRow("AccessGroupID") & "'")
                        If parentAccessGroupRowList Is Nothing Then
                            Continue For
                        End If

                        For Each parentAccessGroupRow As DataRow In globalDataset.Tables("AccessGroup").Select("ID='" & parentAccessGroupEntityRow("AccessGroupID") & "'")

                            If parentAccessGroupRow Is Nothing Then
                                Continue For
                            End If

                            userResult.PermissionValue = userResult.PermissionValue Or Integer.Parse(parentAccessGroupRow("AccessValue"))

                            Try
                                AmLog.DetailedLog($"Matched(1) accessGroupRow: {userFilterString}, MappedSAMAccountName: {mappedInfo.SAMAccountName}, group: {group}, uservalue: {userResult.PermissionValue}")
                            Catch
                            End Try

                        Next

                    Next
                Next
            End If

            '4.) Retrive group's children(descendant) list.
            Dim childList As ArrayList = Nothing
            If Not groupData.ChildList Is Nothing Then
                i = groupData.ChildList.BinarySearch(New LdapGroupInfo(group, New ArrayList), ldapGroupComparer)
                If i >= 0 AndAlso groupData.ChildList.Item(i) IsNot Nothing Then
                    childList = groupData.ChildList.Item(i).ChildList
                End If

                ' 5) check non-primary group user's child groups in the access groups
                If Not childList Is Nothing Then
                    For Each paGroupName As String In childList
                        ' check for special case where group's child is in the scope of access group
                        accessGroupName = paGroupName
                        ' Quotes are doubled for the DataTable.Select string literal below.
                        accessGroupName = accessGroupName.Replace("'", "''")
                        Dim childAccessGroupRowList() As DataRow = globalDataset.Tables("AccessGroupEntity").Select("DNIdentifier='" & accessGroupName & "'")

                        If childAccessGroupRowList Is Nothing Then
                            Continue For  ' to skip this child group name
                        End If

                        For Each childAccessGroupEntityRow As DataRow In globalDataset.Tables("AccessGroupEntity").Select("DNIdentifier='" & accessGroupName & "'")

                            If childAccessGroupEntityRow Is Nothing Then
                                Continue For
                            End If

                            Dim parentAccessGroupRowList() As DataRow = globalDataset.Tables("AccessGroup").Select("ID='" & childAccessGroupEntityRow("AccessGroupID") & "'")
                            If parentAccessGroupRowList Is Nothing Then
                                Continue For
                            End If

                            For Each childAccessGroupRow As DataRow In globalDataset.Tables("AccessGroup").Select("ID='" & childAccessGroupEntityRow("AccessGroupID") & "'")

                                If childAccessGroupRow Is Nothing Then
                                    Continue For
                                End If

                                userResult.PermissionValue = userResult.PermissionValue Or Integer.Parse(childAccessGroupRow("AccessValue"))

                                Try
                                    AmLog.DetailedLog($"Matched(2) accessGroupRow: {userFilterString}, MappedSAMAccountName: {mappedInfo.SAMAccountName}, group: {group}, uservalue: {userResult.PermissionValue}")
                                Catch
                                End Try

                            Next

                        Next
                    Next
                End If

            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, $"Error occurs during caching process with DNIdentifier: {accessGroupName}", "{6238EE5A-FBC8-4769-BEA8-75E6EE7837DF}")
        End Try
    End Sub

    ''' <summary>
    ''' Enumerate results from LDAP server first time to cache
    ''' all groups and parent relations.
    ''' </summary>
    ''' <param name="mappedInfo"></param>
    ''' <param name="defaultProfile"></param>
    ''' <param name="groupFilterString"></param>
    ''' <param name="groupData"></param>
    ''' <param name="hostObject"></param>
    ''' <param name="oResult"></param>
    ''' <remarks></remarks>
    Private Sub CacheGroupResult(ByVal mappedInfo As AmMappedInfo, ByVal defaultProfile As String, ByVal groupFilterString As String, ByVal groupData As CacheGroupCollection, _
                    ByVal hostObject As LdapHostInfo, ByVal oResult As System.DirectoryServices.SearchResult)
        Dim groupPath As String = oResult.Path
        Dim pathArray() As String = groupPath.Split(New Char() {"/"c})

        If defaultProfile = "Active Directory" Then
            AmLog.DetailedLog("Caching :" & oResult.Properties("distinguishedName")(0))
        Else
            AmLog.DetailedLog("Caching :" & pathArray(3))
        End If

        Dim groupParentList As ArrayList = Nothing
        Dim groupChildList As ArrayList = Nothing

        ' get parent in filter
        If defaultProfile = "Active Directory" Then
            groupParentList = New ArrayList
            ' Collects all ancestors of the group. If a lookup fails, the result keeps the
            ' ancestors found so far.
            groupParentList = Me.GetParentList(oResult.Properties("distinguishedName")(0), groupParentList, hostObject.Address, hostObject.UserName, hostObject.Password, hostObject.ExcludeGroups)
            groupData.ParentList.Add(New LdapGroupInfo(oResult.Properties("distinguishedName")(0), groupParentList))

            groupChildList = New ArrayList
            ' Collects all descendant groups. As with parents, the result keeps those found
            ' before an error.
            groupChildList = Me.GetChildrenList(oResult.Properties("distinguishedName")(0), groupChildList, hostObject.Address, hostObject.UserName, hostObject.Password, hostObject.ExcludeGroups, mappedInfo, groupFilterString)
            groupData.ChildList.Add(New LdapGroupInfo(oResult.Properties("distinguishedName")(0), groupChildList))

        ElseIf defaultProfile = "eDirectory" Then
            groupParentList = New ArrayList
            groupData.ParentList.Add(New LdapGroupInfo(pathArray(3), groupParentList))

            groupChildList = New ArrayList
            groupData.ChildList.Add(New LdapGroupInfo(pathArray(3), groupChildList))
        End If

    End Sub

    ''' <summary>
    ''' Enumerate ldap host objects in XML and cache
    ''' </summary>
    ''' <param name="mappedInfo"></param>
    ''' <remarks></remarks>
    Private Sub CacheLdapHostInfo(ByVal mappedInfo As AmMappedInfo, ByVal globalDataset As DataSet, ByVal defaultProfile As String, ByVal groupFilterString As String, ByVal userFilterString As String, ByVal ldapGroupComparer As GroupComparer, ByVal groupData As CacheGroupCollection, ByVal hostObject As LdapHostInfo)

        Using oGe As DirectoryEntry = New DirectoryEntry(hostObject.Address)
            oGe.AuthenticationType = AuthenticationTypes.None
            oGe.Username = hostObject.UserName
            oGe.Password = hostObject.Password

            Using oSearcher As DirectorySearcher = New DirectorySearcher(oGe)
                ' Groups must be cached and sorted before users, because the user pass
                ' binary-searches ParentList and ChildList.
                CacheLdapGroupInfo(mappedInfo, defaultProfile, groupFilterString, ldapGroupComparer, groupData, hostObject, oSearcher)
                ' here we can get the cached users
                CacheLdapUserInfo(mappedInfo, globalDataset, defaultProfile, userFilterString, ldapGroupComparer, groupData, hostObject, oSearcher)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Caching LDAP group info, including parent and children information
    ''' </summary>
    ''' <param name="mappedInfo"></param>
    ''' <param name="defaultProfile"></param>
    ''' <param name="ldapGroupComparer"></param>
    ''' <param name="groupData"></param>
    ''' <param name="hostObject"></param>
    ''' <param name="oSearcher"></param>
    ''' <remarks></remarks>
    Private Sub CacheLdapGroupInfo(ByVal mappedInfo As AmMappedInfo, ByVal defaultProfile As String, ByVal groupFilterString As String, ByVal ldapGroupComparer As GroupComparer, ByVal groupData As CacheGroupCollection, ByVal hostObject As LdapHostInfo, ByVal oSearcher As DirectorySearcher)
        ' All Groups scope
        AmLog.DetailedLog("Caching groups")

        ' groupFilterString must be given without its outer parentheses. For example,
        ' "objectClass=group" becomes "(objectClass=group)".
        oSearcher.Filter = "(" & groupFilterString & ")"
        If defaultProfile = "Active Directory" Then
            ' A nonzero page size turns on paged search, so large directories are returned in
            ' pages rather than cut off at the server's result limit.
            oSearcher.PageSize = 900
        End If
        Using oResultCollection As SearchResultCollection = oSearcher.FindAll
            For Each oResult As System.DirectoryServices.SearchResult In oResultCollection
                CacheGroupResult(mappedInfo, defaultProfile, groupFilterString, groupData, hostObject, oResult)
            Next
        End Using

        ' sort parentList and chidlList
        groupData.ParentList.Sort(ldapGroupComparer)
        groupData.ChildList.Sort(ldapGroupComparer)

        ' The same searcher is reused for the user pass, which sets its own filter.
        oSearcher.Filter = String.Empty
    End Sub

    ''' <summary>
    ''' Caching LDAP user info, including member of information
    ''' </summary>
    ''' <param name="mappedInfo"></param>
    ''' <param name="globalDataset"></param>
    ''' <param name="defaultProfile"></param>
    ''' <param name="userFilterString"></param>
    ''' <param name="ldapGroupComparer"></param>
    ''' <param name="groupData"></param>
    ''' <param name="hostObject"></param>
    ''' <param name="oSearcher"></param>
    ''' <remarks></remarks>
    Private Sub CacheLdapUserInfo(ByVal mappedInfo As AmMappedInfo, ByVal globalDataset As DataSet, ByVal defaultProfile As String, ByVal userFilterString As String,
                                   ByVal ldapGroupComparer As GroupComparer, ByVal groupData As CacheGroupCollection, ByVal hostObject As LdapHostInfo, ByVal oSearcher As DirectorySearcher)
        Dim objectCategoryPerson As String = "objectCategory=person"
        Dim userResult As CachedUserResult = Nothing

        ' First level caching:
        ' Retrieve all individual user and memberof property and cache it
        AmLog.DetailedLog("Caching users")
        ' With sAMAccountName as the mapped name and "objectClass=user" as the filter, this gives
        ' "(&(objectCategory=person)(objectClass=user)(sAMAccountName=*))". Only entries that have
        ' the mapped account-name attribute are returned.
        oSearcher.Filter = "(&(" + objectCategoryPerson + ")(" + userFilterString + ")" + "(" & mappedInfo.SAMAccountName & "=*))"

        If defaultProfile = "Active Directory" Then
            oSearcher.PageSize = 900
        End If

        Dim userList As New Dictionary(Of String, CachedUserResult)
        Using oResultCollection As SearchResultCollection = oSearcher.FindAll()

            Dim startDate As DateTime = DateTime.Now
            For Each result As SearchResult In oResultCollection
                Dim userName As String = Nothing
                userResult = Nothing
                If result.Properties(mappedInfo.SAMAccountName) Is Nothing OrElse result.Properties(mappedInfo.SAMAccountName)(0) Is Nothing Then
                    Continue For
                End If

                ' Trimmed, lowercased names are the dictionary keys. GetUsersByGroup normalises
                ' its names the same way so both passes land on one entry per user.
                userName = CStr(result.Properties(mappedInfo.SAMAccountName)(0)).Trim().ToLower()
                If String.IsNullOrEmpty(userName) Then
                    FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(Nothing, "User name is null.", "{530307F3-B287-4836-A758-7BBDBD4045E6}")
                    Continue For
                End If

                ' Reusing an existing entry lets a repeated result for the same user add to, not
                ' replace, the permission value.
                If Not userList.TryGetValue(userName, userResult) Then
                    userResult = New CachedUserResult() With {
                        .UserName = userName
                    }
                End If


                If result.Properties.Contains(mappedInfo.MemberOf) AndAlso result.Properties.Contains(mappedInfo.MemberOf) Then
                    For Each group As String In result.Properties(mappedInfo.MemberOf)
                        ' Both calls Or into the same value, so their order does not matter. A
                        ' user with no memberOf value skips both and keeps its initial permission
                        ' value.
                        Me.CacheUsersResult(mappedInfo, globalDataset, defaultProfile, userFilterString, ldapGroupComparer, groupData, hostObject, group, userResult)

                        '--Logic to check the primary group users--
                        Me.CheckPrimaryGroup(mappedInfo, globalDataset, defaultProfile, userFilterString, hostObject, group, result, userResult)
                    Next
                End If
                userList(userName) = userResult

                Try
                    AmLog.DetailedLog($"Added cached user list, username:{userResult.UserName}, permission:{userResult.PermissionValue}")
                Catch
                End Try

            Next

            AmLog.DetailedLog("End caching of users - " & CStr(DateTime.Now.Subtract(startDate).TotalMilliseconds) & " milliseconds")
            ' This count covers every returned entry, including those skipped for a missing or
            ' empty name.
            AmLog.DetailedLog("Number of users cached : " & CStr(oResultCollection.Count))
        End Using

        ' add missing AD user in parent group result into cache
        If defaultProfile = "Active Directory" Then
            ' The second pass adds users who are direct members of each cached group, even when
            ' the user filter did not return them. Their permission is worked out from that
            ' group's access, parent and child groups.
            For Each parentGroup As LdapGroupInfo In groupData.ParentList
                If parentGroup IsNot Nothing Then
                    Dim userByGroup As List(Of String) = GetUsersByGroup(parentGroup.GroupName, hostObject, mappedInfo)
                    If userByGroup IsNot Nothing Then
                        For Each samAccountName As String In userByGroup
                            Dim groupUserResult As CachedUserResult = Nothing
                            If Not userList.TryGetValue(samAccountName, groupUserResult) Then
                                groupUserResult = New CachedUserResult() With {
                                    .UserName = samAccountName
                                }
                            End If

                            ' Running again for a user already cached is harmless, because the Or
                            ' leaves earlier bits in place.
                            CacheUsersResult(mappedInfo, globalDataset, defaultProfile, userFilterString, ldapGroupComparer, groupData, hostObject, parentGroup.GroupName, groupUserResult)
                            userList(samAccountName) = groupUserResult
                        Next
                    End If
                End If
            Next
        End If

        ' userList is local to one host, so each host's users are appended separately.
        groupData.UserList.AddRange(userList.Values)
    End Sub

    ''' <summary>
    ''' To get the list of user who belong to the AD group based on the group DN value specified
    ''' </summary>
    ''' <param name="groupName">String</param>
    ''' <param name="hostObject">LdapHostInfo</param>
    ''' <param name="mappedInfo">AmMappedInfo</param>
    ''' <returns>if works fine Array of string else Nothing </returns>
    ''' <remarks></remarks>
    Private Function GetUsersByGroup(ByVal groupName As String, ByVal hostObject As LdapHostInfo, ByVal mappedInfo As AmMappedInfo) As List(Of String)
        Dim userLst As List(Of String) = Nothing
        Dim objectCategoryPerson As String = "objectCategory=person"
        Dim objectClassUser As String = "objectClass=user"
        Try
            ' Reducing the address to host and port drops the configured base DN from the search
            ' root.
            Dim ldapAddress As String = GetLDAPHostPort(hostObject.Address)
            If String.IsNullOrEmpty(ldapAddress) Then
                ' Returns Nothing when there is no usable address or on any error, and an empty
                ' list when the group has no matching members. The caller checks for Nothing.
                Return userLst
            End If
            Using objGroupEntry As DirectoryEntry = New DirectoryEntry(ldapAddress)
                Using objFldSearch As DirectorySearcher = New DirectorySearcher(objGroupEntry)
                    objGroupEntry.AuthenticationType = AuthenticationTypes.None
                    objGroupEntry.Username = hostObject.UserName
                    objGroupEntry.Password = hostObject.Password
                    objFldSearch.Filter = "(&(" & objectCategoryPerson & ")(" & objectClassUser & ")(" & mappedInfo.SAMAccountName & "=*)(memberOf=" & EscapeLdapFilterValue(groupName) & "))"
                    objFldSearch.PageSize = 900
                    Using foundFldinBase As SearchResultCollection = objFldSearch.FindAll
                        userLst = New List(Of String)
                        For Each searchresult As SearchResult In foundFldinBase
                            If Not searchresult.Properties(mappedInfo.SAMAccountName) Is Nothing AndAlso Not searchresult.Properties(mappedInfo.SAMAccountName)(0) Is Nothing Then
                                ' Lowercased and trimmed to match the userList keys built in
                                ' CacheLdapUserInfo.
                                userLst.Add(searchresult.Properties(mappedInfo.SAMAccountName)(0).ToString.Trim.ToLower)
                            End If
                        Next
                    End Using
                End Using
            End Using
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{05457E60-4E52-42B5-B6C6-C1302DDB23CE}")
        End Try
        Return userLst
    End Function

    ''' <summary>
    ''' Sub takes an ldap url and returns just the address:port part of it.
    ''' </summary>
    ''' <param name="ldapUrl"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetLDAPHostPort(ByVal ldapUrl As String) As String ' as host:port
        Dim hostPort As String = Nothing
        Try
            Dim pos As Integer = ldapUrl.IndexOf("/", 7)
            If pos < 0 Then
                hostPort = ldapUrl
            ElseIf pos = 7 Then
                hostPort = ldapUrl
            Else
                hostPort = ldapUrl.Substring(0, pos)
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{D0B02044-83AC-44CC-A2AA-F028FE8018C7}")
        End Try
        Return hostPort
    End Function

    ''' <summary>
    ''' A recursive function called repeatedly until all parent DNs
    ''' have been found or an error occurs.
    ''' </summary>
    ''' <param name="dn"></param>
    ''' <param name="al"></param>
    ''' <param name="ldapAddress"></param>
    ''' <param name="username"></param>
    ''' <param name="password"></param>
    ''' <param name="IgnoreList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetParentList(ByVal dn As String, ByVal al As ArrayList, ByVal ldapAddress As String, ByVal username As String, ByVal password As String, ByVal IgnoreList As String) As ArrayList
        ' Don't do any searching if the DN is in the Group Exclude List
        If IsInExcludeList(dn, IgnoreList) Then
            Return al
        End If

        Try
            Using entry As DirectoryEntry = New DirectoryEntry(ldapAddress)
                Using searcher As DirectorySearcher = New DirectorySearcher(entry)
                    entry.AuthenticationType = AuthenticationTypes.None
                    entry.Username = username
                    entry.Password = password
                    ' "(member=dn)" finds the groups that hold dn as a direct member. Recursing on
                    ' each one walks up to all ancestors.
                    searcher.Filter = "(member=" & EscapeLdapFilterValue(dn) & ")"
                    searcher.PageSize = 900
                    searcher.PropertiesToLoad.Add("distinguishedName")
                    searcher.CacheResults = True
                    Using src As SearchResultCollection = searcher.FindAll
                        For Each sr As SearchResult In src
                            If Not al.Contains(sr.Properties("distinguishedName")(0)) Then
                                ' The same ArrayList is shared through the whole recursion, so
                                ' ancestors are appended depth first into one list.
                                al.Add(sr.Properties("distinguishedName")(0))
                                al = GetParentList(sr.Properties("distinguishedName")(0), al, ldapAddress, username, password, IgnoreList)
                            End If
                        Next
                        Return al
                    End Using
                End Using
            End Using
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{F2FC8881-6B2A-48A8-809D-BC62BD136076}")
            ' A failure at any depth keeps everything collected so far.
            Return al
        End Try
    End Function

    ''' <summary>
    ''' Gets all children for the specified DN following the 
    ''' filtering rules specified previously.
    ''' </summary>
    ''' <param name="dn"></param>
    ''' <param name="al"></param>
    ''' <param name="LdapAddress"></param>
    ''' <param name="Username"></param>
    ''' <param name="Password"></param>
    ''' <param name="IgnoreList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetChildrenList(ByVal dn As String, ByVal al As ArrayList, ByVal LdapAddress As String, ByVal Username As String, ByVal Password As String, ByVal IgnoreList As String, ByVal mappedInfo As AmMappedInfo, ByVal groupFilterString As String) As ArrayList
        ' Don't do any searching if the DN is in the Group Exclude List
        If IsInExcludeList(dn, IgnoreList) Then
            Return al
        End If

        Try
            Using entry As DirectoryEntry = New DirectoryEntry(LdapAddress)
                Using searcher As DirectorySearcher = New DirectorySearcher(entry)
                    searcher.PropertiesToLoad.Add(mappedInfo.Member)
                    searcher.CacheResults = True
                    entry.AuthenticationType = AuthenticationTypes.None
                    entry.Username = Username
                    entry.Password = Password
                    ' Looks up the group itself, which must also match groupFilterString, and
                    ' reads its mapped member attribute.
                    searcher.Filter = "(&" & "(" & groupFilterString & ")" & "(distinguishedName=" & EscapeLdapFilterValue(dn) & "))"

                    Using results As SearchResultCollection = searcher.FindAll
                        For Each result As SearchResult In results
                            If result.Properties.Contains(mappedInfo.Member) Then
                                For Each child As Object In result.Properties(mappedInfo.Member)
                                    ' Only members that are groups are added and followed. User
                                    ' members are left out, and each member costs one extra
                                    ' directory search.
                                    If IsGroup(child, LdapAddress, Username, Password, groupFilterString) Then
                                        If Not al.Contains(child.ToString()) Then
                                            al.Add(child.ToString())
                                            al = GetChildrenList(child.ToString(), al, LdapAddress, Username, Password, IgnoreList, mappedInfo, groupFilterString)
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        Return al
                    End Using
                End Using
            End Using
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{48081039-0705-4D0C-A354-27106F3D56C1}")
            ' As in GetParentList, an error anywhere keeps the collected list.
            Return al
        End Try
    End Function

    ''' <summary>
    ''' This is just a simple function used to remove
    ''' unwanted groups based on a comma separated list
    ''' </summary>
    ''' <param name="dn"></param>
    ''' <param name="IgnoreList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsInExcludeList(ByVal dn As String, ByVal IgnoreList As String) As Boolean
        Dim ignoredEntry As String
        Dim ignoredEntries As String()
        ' Entries are not trimmed and are matched as substrings of the DN. Because the list is
        ' split on commas, an entry cannot itself contain a comma. For example,
        ' "CN=Builtin,OU=Old" excludes any DN containing "CN=Builtin" or "OU=Old". Empty entries
        ' are ignored, so an empty list excludes nothing.
        ignoredEntries = IgnoreList.Split(CChar(","))
        For Each ignoredEntry In ignoredEntries
            If dn.Contains(ignoredEntry) And ignoredEntry.Length > 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns true if the DN passed is a Group.
    ''' </summary>
    ''' <param name="dn"></param>
    ''' <param name="ldapAddress"></param>
    ''' <param name="username"></param>
    ''' <param name="password"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsGroup(ByVal dn As String, ByVal ldapAddress As String, ByVal username As String, ByVal password As String, ByVal groupFilterString As String) As Boolean
        Try
            Using entry As DirectoryEntry = New DirectoryEntry(ldapAddress)
                Using searcher As DirectorySearcher = New DirectorySearcher(entry)
                    entry.AuthenticationType = AuthenticationTypes.None
                    entry.Username = username
                    entry.Password = password
                    ' True only when an object with this DN also matches groupFilterString. A
                    ' search error counts as not a group.
                    searcher.Filter = "(&" & "(" & groupFilterString & ")" & "(distinguishedName=" & EscapeLdapFilterValue(dn) & "))"
                    searcher.PropertyNamesOnly = True
                    Using src = searcher.FindAll
                        If src.Count > 0 Then
                            Return True
                        Else
                            Return False
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{143769F6-506A-41AD-949B-BFD324CC2CA8}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Escapes a value for use inside an LDAP search filter.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function EscapeLdapFilterValue(ByVal value As String) As String
        If value Is Nothing Then
            ' Nothing passes through unchanged.
            Return value
        End If
        Dim sb As New StringBuilder
        For Each ch As Char In value
            ' Characters are escaped one at a time, so an added backslash is never escaped again.
            ' For example, "CN=A(1)" becomes "CN=A\281\29".
            Select Case ch
                Case "\"c
                    sb.Append("\5c")
                Case "*"c
                    sb.Append("\2a")
                Case "("c
                    sb.Append("\28")
                Case ")"c
                    sb.Append("\29")
                Case ChrW(0)
                    sb.Append("\00")
                Case Else
                    sb.Append(ch)
            End Select
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Renders each byte as two uppercase hex digits, the form the SID binding above expects. For
    ''' example, bytes 1, 5, 255 become "0105FF".
    ''' </summary>
    Private Function BuildOctetString(ByVal bytes() As Byte) As String
        Dim sb As New StringBuilder
        Dim i As Integer
        For i = 0 To bytes.Length - 1
            sb.Append(bytes(i).ToString("X2"))
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Writes the primary group ID into the last four bytes of the user SID and returns that same
    ''' array, so the result is the primary group's SID. The array must hold at least four bytes,
    ''' and a Nothing SID throws.
    ''' </summary>
    Private Function CreatePrimaryGroupSID(ByVal userSid() As Byte, ByVal primaryGroupID As Integer) As Byte()

        Dim Counter As Integer
        Dim PrimaryGroupIDBytes() As Byte

        ' BitConverter follows the machine byte order. On a little-endian machine 1234 (0x4D2)
        ' becomes D2 04 00 00, and those bytes replace the last four bytes of the SID.
        PrimaryGroupIDBytes = BitConverter.GetBytes(primaryGroupID)
        For Counter = 0 To PrimaryGroupIDBytes.Length - 1
            userSid.SetValue(PrimaryGroupIDBytes(Counter), userSid.Length - (PrimaryGroupIDBytes.Length - Counter))
        Next

        Return userSid

    End Function


End Class

' Resolves user permissions from LDAP directory groups and pushes permission values down through
' the category, video and child-media tables of an OleDb database. InitialiseProfiles reads the
' active directory profile and its filter and attribute mappings. RefreshDataset and
' CacheAllGroups then use those settings to load tables into globalDataset and build
' cachedGroupData, a sorted user list carrying each user's accumulated permission bits. Permission
' lookups binary-search that list and answer False or 0 until a refresh has built it. The
' propagation methods take parent-child links from the cached Categories and Videos tables but
' write through UPDATE commands on the shared connection. Each directory method opens and disposes
' its own DirectoryEntry and DirectorySearcher.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports System.Threading
Imports FenviNor

Public Class AccessManager
  Implements IDisposable

  Public Overloads Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  ''' <summary>
  ''' The disposed flag makes repeated calls harmless. The connection reference is only dropped, not
  ''' closed, so whoever passed it to New still owns closing it. The cached datasets and group data
  ''' are released through DisposeCachedData.
  ''' </summary>
  Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    If Not disposed Then
      dbConn = Nothing
      DisposeCachedData()
      disposed = True
    End If
  End Sub

  ''' <summary>
  ''' The connection is stored as given and every query and UPDATE in the class runs on it. The
  ''' OleDbCommand updates in the propagation methods need it open, since ExecuteNonQuery throws on
  ''' a closed connection.
  ''' </summary>
  Public Sub New(ByVal cn As OleDbConnection)
    dbConn = cn
  End Sub

  Private disposed As Boolean = False
  Private dbConn As OleDbConnection
  ''' <summary>
  ''' Group search clause stored without outer parentheses. It is wrapped as "(" &amp; value &amp;
  ''' ")" or placed inside "(&amp;(...)(distinguishedName=...))", so a value of objectClass=group
  ''' becomes (objectClass=group).
  ''' </summary>
  Private groupFilterString As String
  ''' <summary>
  ''' User search clause in the same bare form, combined in CacheAllGroups with a presence test on
  ''' the mapped account-name attribute.
  ''' </summary>
  Private userFilterString As String
  ''' <summary>
  ''' Profile name matched against ProfileName rows. "Active Directory" and "eDirectory" select the
  ''' two caching branches in CacheAllGroups; any other name adds no group entries at all.
  ''' </summary>
  Private defaultProfile As String
  ''' <summary>
  ''' Tables are filled by the refresh methods and read by CacheAllGroups and the propagation
  ''' methods. The field holds a new DataSet after construction, is Nothing after DisposeCachedData,
  ''' and gets a new one again in RefreshDataset.
  ''' </summary>
  Private globalDataset As New DataSet
  ''' <summary>
  ''' Nothing until RefreshDataset fills its RatingPermissions table, which
  ''' DoesUserHaveRatingsPermission reads.
  ''' </summary>
  Private ratingPermissionDataset As DataSet
  ''' <summary>
  ''' These same comparer instances sort the cached lists and drive every BinarySearch on them;
  ''' searching with a different ordering than the sort used would miss entries.
  ''' </summary>
  Private ldapGroupComparer As New GroupComparer
  Private ldapuserComparer As New UserComparer
  ''' <summary>
  ''' Nothing until a refresh builds it; while it is Nothing the permission lookups answer False or
  ''' 0.
  ''' </summary>
  Private cachedGroupData As CacheGroupCollection
  ''' <summary>
  ''' Attribute names for member, memberOf, cn and the account name; replaced by a new instance on
  ''' each InitialiseProfiles call.
  ''' </summary>
  Private mappedInfo As New AmMappedInfo

  ''' <summary>
  ''' Sets the default string propertise group/user Filter and mapped properties
  ''' Default profile depends on the registry entry LDAP_Profile
  ''' This must be set when creating the access manager provider
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub InitialiseProfiles()
    ' If the registry key is absent, OpenSubKey returns Nothing and the GetValue call throws,
    ' which is logged and rethrown. The "Active Directory" default only applies when the key
    ' exists but the value is missing or empty.
    Try
      Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Library", False)
        defaultProfile = regKey.GetValue("LDAP_Profile")
      End Using
      If String.IsNullOrEmpty(defaultProfile) Then defaultProfile = "Active Directory"
    Catch ex As Exception
      Call Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{41DA36B6-5986-424D-9E0A-25477A6D932E}")
      Throw ex
    End Try
    Try
      ' ReadXml infers one table per element name. Only the table called Mapping is used, and a
      ' matching row must carry ProfileName and all six Mapped_ columns.
      Using profileConfigurationDataset As New DataSet("Mappings")
        profileConfigurationDataset.ReadXml(CvLibraryServerInfo.ProfileConfigurationFilePath)
        ' mappedInfo is reset before the scan. If no row matches, the attribute names are whatever
        ' a new AmMappedInfo holds, while the two filter strings keep their previous values.
        mappedInfo = New AmMappedInfo
        If profileConfigurationDataset.Tables.Contains("Mapping") Then
          Dim profileDatatable As DataTable = profileConfigurationDataset.Tables("Mapping")
          For Each profileRow As DataRow In profileDatatable.Rows
            ' Each matching row overwrites the settings, so with duplicate profile names the last
            ' matching row wins.
            If (profileRow("ProfileName") = defaultProfile) Then
              groupFilterString = profileRow("Mapped_groupFilter")
              userFilterString = profileRow("Mapped_userFilter")
              mappedInfo.Member = profileRow("Mapped_member")
              mappedInfo.MemberOf = profileRow("Mapped_memberOf")
              mappedInfo.Cn = profileRow("Mapped_cn")
              mappedInfo.SAMAccountName = profileRow("Mapped_SAMAccountName")
            End If
          Next
        End If
      End Using
    Catch ex As Exception
      Call Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{BA23C340-5250-4246-B55F-8DE980916135}")
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' This method will copy the permissions from the parent and make it that of the child
  ''' </summary>
  ''' <param name="parentTableName"></param>
  ''' <param name="parentID"></param>
  ''' <param name="childTableName"></param>
  ''' <param name="childID"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function PropagatePermission(ByVal parentTableName As String, ByVal parentID As Integer, _
                                      ByVal childTableName As String, ByVal childID As Integer) As Boolean
    Try
      ' Table names can't be passed as parameters, so both are checked with IsSafeTableName before
      ' being formatted into the SQL. The IDs are Integers and format as plain digits.
      If Not IsSafeTableName(parentTableName) OrElse Not IsSafeTableName(childTableName) Then Return False
      Dim sqlstr As String = Nothing
      sqlstr = String.Format("SELECT PermissionValue FROM {0} WHERE ID={1};", parentTableName, parentID)
      Dim persVal As Integer = 0
      persVal = DatabaseUtil.ExecuteScalar(Of Integer)(sqlstr, dbConn)
      ' A negative stored value stops the copy and returns False. Any exception, from the read or
      ' from the update, also yields False instead of propagating.
      If persVal < 0 Then Return False
      ' Example: a parent value of 6 with childTableName CV_Videos and childID 42 runs UPDATE
      ' CV_Videos SET PermissionValue=6 WHERE ID=42.
      sqlstr = String.Format("UPDATE {0} SET PermissionValue={1} WHERE ID={2};", childTableName, persVal, childID)
      DatabaseUtil.ExecuteNonQuery(sqlstr, dbConn)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Accepts a bare identifier such as CV_Videos, or a bracketed name that may contain spaces, such
  ''' as [Video Table]. Dots, quotes and semicolons fail the match, so dbo.CV_Videos or CV_Videos;x
  ''' are rejected.
  ''' </summary>
  Private Shared Function IsSafeTableName(ByVal tableName As String) As Boolean
    If String.IsNullOrEmpty(tableName) Then Return False
    Return Regex.IsMatch(tableName, "^(\[[A-Za-z_][A-Za-z0-9_ ]*\]|[A-Za-z_][A-Za-z0-9_]*)$")
  End Function

  ''' <summary>
  ''' Encodes backslashes, parentheses, asterisks and NUL so a value can be placed inside an LDAP
  ''' search filter.
  ''' </summary>
  Private Shared Function EscapeFilterValue(ByVal value As String) As String
    ' The backslash is replaced first; replacing it later would re-escape the backslashes the
    ' other replacements introduce. Example: a(b)* becomes a\28b\29\2a.
    If value Is Nothing Then Return value
    Return value.Replace("\", "\5c").Replace("(", "\28").Replace(")", "\29").Replace("*", "\2a").Replace(ChrW(0), "\00")
  End Function

  ''' <summary>
  ''' Current version used  parent entry that has member parameter, this version recursively collects the parent groups 
  ''' </summary>
  ''' <returns></returns>
  Public Function GetParentList(ByVal dn As String, ByVal al As ArrayList, _
                                ByVal ldapAddress As String, ByVal username As String, ByVal password As String, ByVal IgnoreList As String) As ArrayList
    ' This check runs before the Try. A DN matching an IgnoreList entry is neither searched nor
    ' expanded, and any exception raised by the check goes to the caller.
    If IsInExcludeList(dn, IgnoreList) Then Return al
    Dim searchResults As SearchResultCollection = Nothing
    Dim searchResult As SearchResult = Nothing
    Dim defaultDirectoryEntry As DirectoryEntry = Nothing
    Dim defaultDirectorySearcher As DirectorySearcher = Nothing
    Try
      defaultDirectoryEntry = New DirectoryEntry(ldapAddress)
      defaultDirectorySearcher = New DirectorySearcher(defaultDirectoryEntry)
      defaultDirectoryEntry.AuthenticationType = AuthenticationTypes.None
      defaultDirectoryEntry.Username = username
      defaultDirectoryEntry.Password = password
      ' Finds entries whose member attribute holds dn, that is, the groups directly containing it.
      ' Escaping keeps parentheses or asterisks in a DN from changing the filter's structure.
      defaultDirectorySearcher.Filter = ("(member=" + (EscapeFilterValue(dn) + ")"))
      ' A non-zero PageSize makes FindAll page through the results, so groups are still returned
      ' when there are more of them than the server's size limit.
      defaultDirectorySearcher.PageSize = 900
      defaultDirectorySearcher.PropertiesToLoad.Add("distinguishedName")
      defaultDirectorySearcher.CacheResults = True
      searchResults = defaultDirectorySearcher.FindAll()
      For Each searchResult In searchResults
        ' The Contains test skips duplicates and also ends recursion on cyclic nesting. Example:
        ' user U is in G1 and G1 is in G2. The call for U adds G1 and recurses, which adds G2; if
        ' G2 also contains G1, that branch stops because G1 is already present.
        If al.Contains(searchResult.Properties("distinguishedName")(0)) Then
        Else
          al.Add(searchResult.Properties("distinguishedName")(0))
          al = Me.GetParentList(searchResult.Properties("distinguishedName")(0), al, ldapAddress, username, password, IgnoreList)
        End If
      Next
      ' The same ArrayList instance is passed down and returned, so the caller's list collects
      ' every ancestor. On an error, the partly filled list is returned after logging.
      Return al
    Catch ex As Exception
      Call Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{594B6916-46EE-423F-A0F8-11BE66D01259}")
      Return al
    Finally
      ' Each disposal sits in its own Try so that one failing Dispose doesn't skip the rest.
      If (searchResults Is Nothing) Then
      Else
        Try
          searchResults.Dispose()
        Catch
        End Try
        searchResults = Nothing
      End If
      If (defaultDirectoryEntry Is Nothing) Then
      Else
        Try
          defaultDirectoryEntry.Dispose()
        Catch
        End Try
        defaultDirectoryEntry = Nothing
      End If
      If (defaultDirectorySearcher Is Nothing) Then
      Else
        Try
          defaultDirectorySearcher.Dispose()
        Catch
        End Try
        defaultDirectorySearcher = Nothing
      End If
      searchResult = Nothing
    End Try
  End Function

  ''' <summary>
  ''' Gets the children of the parent Dn, recursively
  ''' </summary>
  ''' <param name="dn">String parent entry</param>
  ''' <param name="al">ArrayList of the children found for that entry</param>
  Public Function GetChildrenList(ByVal dn As String, ByVal al As ArrayList, ByVal LdapAddress As String, _
                                  ByVal Username As String, ByVal Password As String, ByVal IgnoreList As String) As ArrayList
    If IsInExcludeList(dn, IgnoreList) Then Return al
    Dim defaultDirectoryEntry As DirectoryEntry = Nothing
    Dim defaultDirectorySearcher As DirectorySearcher = Nothing
    Dim searchResults As SearchResultCollection = Nothing
    Dim searchResult As SearchResult = Nothing
    Dim obj As Object
    Try
      defaultDirectoryEntry = New DirectoryEntry(LdapAddress)
      defaultDirectorySearcher = New DirectorySearcher(defaultDirectoryEntry)
      ' Only the mapped member attribute is requested, since that is the single list read from
      ' each result.
      defaultDirectorySearcher.PropertiesToLoad.Add(mappedInfo.Member)
      defaultDirectorySearcher.CacheResults = True
      defaultDirectoryEntry.AuthenticationType = AuthenticationTypes.None
      defaultDirectoryEntry.Username = Username
      defaultDirectoryEntry.Password = Password
      ' The filter matches the group entry itself by combining the profile's group clause with an
      ' exact DN test. A dn that isn't a group therefore returns no result and adds nothing.
      defaultDirectorySearcher.Filter = "(&(" & groupFilterString & ")(distinguishedName=" & EscapeFilterValue(dn) & "))"
      searchResults = defaultDirectorySearcher.FindAll()
      For Each searchResult In searchResults
        If searchResult.Properties.Contains(mappedInfo.Member) Then
          For Each obj In searchResult.Properties(mappedInfo.Member)
            ' IsGroup runs one more directory search for each member value, so users and other
            ' non-group members are dropped and only nested groups are collected and expanded. For
            ' a large group this means one search per member.
            If IsGroup(obj, LdapAddress, Username, Password) = True Then
              ' Members are stored as strings and checked for duplicates before recursing, which
              ' also ends the descent on nested cycles.
              If al.Contains(obj.ToString()) Then
                ' do nothing
              Else
                al.Add(obj.ToString())
                al = Me.GetChildrenList(obj.ToString(), al, LdapAddress, Username, Password, IgnoreList)
              End If
            End If
          Next obj
        End If
      Next searchResult
      Return al
    Catch ex As Exception
      Call Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{316AC876-E944-4C19-9A23-3E6FBD476D50}")
      Return al
    Finally
      If (searchResults Is Nothing) Then
      Else
        Try
          searchResults.Dispose()
        Catch
        End Try
        searchResults = Nothing
      End If
      If (defaultDirectoryEntry Is Nothing) Then
      Else
        Try
          defaultDirectoryEntry.Dispose()
        Catch
        End Try
        defaultDirectoryEntry = Nothing
      End If
      If (defaultDirectorySearcher Is Nothing) Then
      Else
        Try
          defaultDirectorySearcher.Dispose()
        Catch
        End Try
        defaultDirectorySearcher = Nothing
      End If
      searchResult = Nothing
    End Try
  End Function

  Private Function IsInExcludeList(ByVal dn As String, ByVal IgnoreList As String) As Boolean
    ' IgnoreList is split on commas, so each entry is a plain substring that can't itself contain
    ' a comma. An entry such as OU=Temp excludes any DN containing that text, and the match is
    ' case-sensitive. Empty pieces from ",," or a trailing comma are skipped by the Length test. A
    ' Nothing dn or IgnoreList throws.
    For Each group As String In IgnoreList.Split(CChar(","))
      If dn.Contains(group) And group.Length > 0 Then
        Return True
      End If
    Next
    Return False
  End Function

  'Function to check if the searched entry is a group
  Private Function IsGroup(ByVal dn As String, ByVal ldapAddress As String, ByVal username As String, ByVal password As String) As Boolean
    Dim defaultDirectoryEntry As DirectoryEntry = Nothing
    Dim defaultDirectorySearcher As DirectorySearcher = Nothing
    Dim searchResults As SearchResultCollection = Nothing
    Try
      defaultDirectoryEntry = New DirectoryEntry(ldapAddress)
      defaultDirectorySearcher = New DirectorySearcher(defaultDirectoryEntry)
      defaultDirectoryEntry.AuthenticationType = System.DirectoryServices.AuthenticationTypes.None
      defaultDirectoryEntry.Username = username
      defaultDirectoryEntry.Password = password
      ' Uses the same group-and-DN filter as GetChildrenList. PropertyNamesOnly keeps the reply to
      ' attribute names, since only the result count is checked.
      defaultDirectorySearcher.Filter = "(&(" & groupFilterString & ")(distinguishedName=" & EscapeFilterValue(dn) & "))"
      defaultDirectorySearcher.PropertyNamesOnly = True
      searchResults = defaultDirectorySearcher.FindAll()
      ' One or more results means dn is a group under the current profile. After an exception is
      ' logged, the function ends without a Return, which yields False.
      If searchResults.Count > 0 Then Return True
      Return False
    Catch ex As Exception
      Call Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{1F66BF4D-01E4-4D6B-9E39-FD203691D7F9}")
    Finally
      If (searchResults Is Nothing) Then
      Else
        Try
          searchResults.Dispose()
        Catch
        End Try
        searchResults = Nothing
      End If
      If (defaultDirectoryEntry Is Nothing) Then
      Else
        Try
          defaultDirectoryEntry.Dispose()
        Catch
        End Try
        defaultDirectoryEntry = Nothing
      End If
      If (defaultDirectorySearcher Is Nothing) Then
      Else
        Try
          defaultDirectorySearcher.Dispose()
        Catch
        End Try
        defaultDirectorySearcher = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' Thread-pool worker for IsConnected. It binds to one host and runs a single subtree FindOne,
  ''' which forces the connection and authentication; the result itself is thrown away.
  ''' </summary>
  Private Sub AttemptConnection(ByVal state As Object)
    Dim info As ADConnectionState
    Dim searchResults As SearchResult = Nothing
    Dim defaultDirectoryEntry As DirectoryEntry = Nothing
    Dim defaultDirectorySearcher As DirectorySearcher = Nothing
    info = CType(state, ADConnectionState)
    Try
      defaultDirectoryEntry = New DirectoryEntry(info.LdapAddress)
      defaultDirectorySearcher = New DirectorySearcher(defaultDirectoryEntry)
      ' Without a user name the entry uses FastBind and no credentials; otherwise it uses the
      ' host's credentials with AuthenticationTypes.None.
      If Not String.IsNullOrEmpty(info.UserName) Then
        defaultDirectoryEntry.AuthenticationType = AuthenticationTypes.None
        defaultDirectoryEntry.Username = info.UserName
        defaultDirectoryEntry.Password = info.Password
      Else
        defaultDirectoryEntry.AuthenticationType = AuthenticationTypes.FastBind
      End If
      defaultDirectorySearcher.SearchScope = SearchScope.Subtree
      searchResults = defaultDirectorySearcher.FindOne()
    Catch ex As Exception
      Call Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, _
                                                                    String.Format("Username: {0}; Server Address: {1}; sAMAccoutName: {2}", info.UserName, info.LdapAddress, mappedInfo.SAMAccountName), _
                                                                    "{65AF8F68-585E-40F1-B094-14544ED7977D}")
    Finally
      If (defaultDirectoryEntry Is Nothing) Then
      Else
        Try
          defaultDirectoryEntry.Dispose()
        Catch
        End Try
        defaultDirectoryEntry = Nothing
      End If
      If (defaultDirectorySearcher Is Nothing) Then
      Else
        Try
          defaultDirectorySearcher.Dispose()
        Catch
        End Try
        defaultDirectorySearcher = Nothing
      End If
      searchResults = Nothing
      ' The event is set whether the search succeeded or failed, so the waiting caller is released
      ' early. After a timeout, IsConnected may already have returned and disposed the event; this
      ' Try absorbs the exception that Set would then raise.
      Try
        If Not (info Is Nothing) AndAlso Not (info.Signaller Is Nothing) Then
          info.Signaller.Set()
        End If
      Catch
      End Try
    End Try
  End Sub

  ''' <summary>
  ''' Tries each configured host in turn on the thread pool and waits 10000 ms (10 s) for each one.
  ''' The first host that doesn't signal in time makes the function return False. Because
  ''' AttemptConnection signals even after a failed bind, True means every attempt finished in time,
  ''' not that each bind succeeded. An empty host list also gives True.
  ''' </summary>
  Public Function IsConnected() As Boolean
    Dim serverList As List(Of LdapHostInfo) = AccessManagerConfigurationManager.ReadLDAPHostsListFromXML()
    For Each ldapHost As LdapHostInfo In serverList
      ' Exceptions while queuing or waiting for one host are swallowed, and the loop goes on to
      ' the next host.
      Try
        Using connectcompleted As New AutoResetEvent(False)
          Dim state As New ADConnectionState()
          state.LdapAddress = ldapHost.Address
          state.UserName = ldapHost.UserName
          state.Password = ldapHost.Password
          state.Signaller = connectcompleted
          Threading.ThreadPool.QueueUserWorkItem(AddressOf Me.AttemptConnection, state)
          If Not (connectcompleted.WaitOne(10000)) Then Return False
        End Using
      Catch
      End Try
    Next
    Return True
  End Function

  ''' <summary>
  ''' Method caches all datasets needed for access manager and dispose any old datasets 
  ''' *** method defaults the default profile field and refreshes the profile prior to caching ***
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub RefreshDataset()
    Try
      ' Profiles load first so that DataCacheManager receives the current filters, mapping and
      ' profile name. An exception in any step is logged and rethrown.
      InitialiseProfiles()
      ' Old datasets and cachedGroupData are released before reloading. During the refresh, or
      ' after a failure part-way through, cachedGroupData is Nothing and the permission lookups
      ' answer False or 0.
      DisposeCachedData()

      globalDataset = New DataSet
      ratingPermissionDataset = New DataSet
      Dim sqlstr As String = Nothing
      sqlstr = "SELECT * From CV_AccessGroupEntity"
      DatabaseUtil.FillData("AccessGroupEntity", sqlstr, globalDataset, dbConn)
      sqlstr = "SELECT * FROM CV_AccessGroup"
      DatabaseUtil.FillData("AccessGroup", sqlstr, globalDataset, dbConn)
      sqlstr = "SELECT * FROM CV_Categories"
      DatabaseUtil.FillData("Categories", sqlstr, globalDataset, dbConn)
      Using dataProcessor As New DataCacheManager
        ' DataCacheManager receives globalDataset after its three tables are filled, together with
        ' the profile settings and the comparers that later sort and search the cached lists.
        cachedGroupData = dataProcessor.GetCacheGroupData(mappedInfo, globalDataset, defaultProfile, _
                                                          groupFilterString, userFilterString, ldapGroupComparer, ldapuserComparer)
      End Using
      sqlstr = "SELECT * From CV_AccessRatings"
      ' Rating permissions go into their own dataset, which DoesUserHaveRatingsPermission reads.
      DatabaseUtil.FillData("RatingPermissions", sqlstr, ratingPermissionDataset, dbConn)
    Catch ex As Exception
      Call Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{CD2D8A6B-9C58-498C-BA07-692206D430A6}")
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' This function caches all database datasets
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub RefreshDatasetConnectionless()
    Try
      ' Clear removes the rows from every table but keeps the tables, and each table is then
      ' refilled. globalDataset must not be Nothing; that holds after construction or
      ' RefreshDataset, but not after Dispose. cachedGroupData is left unchanged here.
      globalDataset.Clear()
      Dim sqlstr As String = Nothing
      sqlstr = "SELECT * From CV_AccessGroupEntity"
      DatabaseUtil.FillData("AccessGroupEntity", sqlstr, globalDataset, dbConn)
      sqlstr = "SELECT * FROM CV_AccessGroup"
      DatabaseUtil.FillData("AccessGroup", sqlstr, globalDataset, dbConn)
      sqlstr = "SELECT * FROM CV_Categories ORDER BY CategoryTitle"
      DatabaseUtil.FillData("Categories", sqlstr, globalDataset, dbConn)
      sqlstr = "SELECT * FROM CV_Videos ORDER BY VideoTitle"
      DatabaseUtil.FillData("Videos", sqlstr, globalDataset, dbConn)
      sqlstr = "SELECT * FROM CV_VideoChapters ORDER BY ChapterNumber"
      DatabaseUtil.FillData("VideoChapters", sqlstr, globalDataset, dbConn)
      sqlstr = "SELECT * FROM CV_AudioChapters ORDER BY ChapterNumber"
      DatabaseUtil.FillData("AudioChapters", sqlstr, globalDataset, dbConn)
      sqlstr = "SELECT * FROM CV_LearningObjectFiles"
      DatabaseUtil.FillData("LearningObjectFiles", sqlstr, globalDataset, dbConn)
      sqlstr = "SELECT * FROM CV_ImageFiles ORDER BY ImageNumber"
      DatabaseUtil.FillData("ImageFiles", sqlstr, globalDataset, dbConn)
      sqlstr = "SELECT * FROM CV_PodcastEpisodes"
      DatabaseUtil.FillData("PodcastEpisodes", sqlstr, globalDataset, dbConn)
      sqlstr = "SELECT * FROM CV_Resources"
      DatabaseUtil.FillData("Resources", sqlstr, globalDataset, dbConn)
      sqlstr = "SELECT * FROM CV_Lessons ORDER BY Name"
      DatabaseUtil.FillData("Lessons", sqlstr, globalDataset, dbConn)
      sqlstr = "SELECT * FROM CV_LessonCategories ORDER BY CategoryTitle"
      DatabaseUtil.FillData("LessonCategories", sqlstr, globalDataset, dbConn)
      sqlstr = "SELECT * FROM CV_AccessRatings"
      ' Ratings go into globalDataset under the name Ratings. DoesUserHaveRatingsPermission reads
      ' the separate RatingPermissions table, which only RefreshDataset fills.
      DatabaseUtil.FillData("Ratings", sqlstr, globalDataset, dbConn)
    Catch ex As Exception
      ' Errors are rethrown without logging, unlike the category overload below.
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' This function caches itself based on a particular category
  ''' </summary>
  ''' <param name="sourceCategoryId">The category to drill down into</param>
  ''' <remarks></remarks>
  Public Sub RefreshDatasetConnectionless(ByVal sourceCategoryId As Integer)
    Dim sqlstr As String = Nothing
    Try
      ' Only Categories and a four-column Videos table are reloaded, so the other tables stay
      ' empty after Clear. Videos come only from categories whose ParentID is sourceCategoryId.
      ' Errors are logged and rethrown.
      globalDataset.Clear()
      sqlstr = "SELECT * FROM CV_Categories ORDER BY CategoryTitle"
      DatabaseUtil.FillData("Categories", sqlstr, globalDataset, dbConn)
      ' The four columns are exactly the ones PropagatePermissionsFromCategoryToVideos reads, so
      ' propagation can run on this reduced cache. sourceCategoryId is an Integer, so formatting
      ' it into the SQL gives plain digits; 12, for example, gives ParentID =12.
      sqlstr = String.Format("SELECT CV_Videos.ID, CV_Videos.CategoryID, CV_Videos.PermissionValue, CV_Videos.ObjectTypeID FROM CV_Videos, CV_Categories WHERE CV_Videos.CategoryID=CV_Categories.ID AND CV_Categories.ParentID ={0}", _
                              sourceCategoryId)
      DatabaseUtil.FillData("Videos", sqlstr, globalDataset, dbConn)
    Catch ex As Exception
      Call Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{7723DCEB-01C5-407C-8E68-1837BC1EE111}")
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' This loops through every ldap server in teh list and caches it groups and its users 
  ''' Users are identified by the memberOf attribute 
  ''' Caches all the users and their groups
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub CacheAllGroups()
    Dim parentgl As New ArrayList
    Dim childGl As New ArrayList
    Dim defaultDirectoryEntry As DirectoryEntry = Nothing
    Dim defaultDirectorySearcher As DirectorySearcher = Nothing
    Dim searchResults As SearchResultCollection = Nothing
    ' Groups and users from all hosts accumulate in this one collection. It replaces
    ' cachedGroupData only after every host has been processed; after an exception the previous
    ' cache stays in place.
    Dim cgCache As New CacheGroupCollection
    Try
      ' Needs InitialiseProfiles and a loaded globalDataset beforehand, because the user pass
      ' selects from the AccessGroupEntity and AccessGroup tables.
      Dim serverList As List(Of LdapHostInfo) = AccessManagerConfigurationManager.ReadLDAPHostsListFromXML()
      For Each ldapHost As LdapHostInfo In serverList
        ' The previous host's objects are disposed before new ones are created; the Finally block
        ' disposes those of the last host.
        If searchResults IsNot Nothing Then searchResults.Dispose()
        If defaultDirectorySearcher IsNot Nothing Then defaultDirectorySearcher.Dispose()
        If defaultDirectoryEntry IsNot Nothing Then defaultDirectoryEntry.Dispose()
        defaultDirectoryEntry = New DirectoryEntry(ldapHost.Address)
        defaultDirectorySearcher = New DirectorySearcher(defaultDirectoryEntry)
        defaultDirectorySearcher.CacheResults = True
        defaultDirectorySearcher.PropertiesToLoad.Add(mappedInfo.MemberOf)
        defaultDirectorySearcher.PropertiesToLoad.Add(mappedInfo.Member)
        If defaultProfile = "Active Directory" Then
          defaultDirectorySearcher.PropertiesToLoad.Add("distinguishedName")
        End If
        defaultDirectoryEntry.AuthenticationType = AuthenticationTypes.None
        defaultDirectoryEntry.Username = ldapHost.UserName
        defaultDirectoryEntry.Password = ldapHost.Password
        defaultDirectorySearcher.Dispose()
        ' The replacement searcher starts with an empty PropertiesToLoad, so its searches return
        ' the entries' default attributes. The later reads of distinguishedName, objectSid,
        ' primaryGroupID and the mapped attributes rely on that.
        defaultDirectorySearcher = New DirectorySearcher(defaultDirectoryEntry)
        'cache the groups
        Call AmLog.DetailedLog("Caching groups")
        ' Start time for the log line written after the user pass, so the logged duration covers
        ' both the group and the user search for this host.
        Dim oriDatetime As DateTime = DateTime.Now
        If defaultProfile = "Active Directory" Then
          defaultDirectorySearcher.PageSize = 900
        End If
        defaultDirectorySearcher.Filter = "(" & groupFilterString & ")"
        searchResults = defaultDirectorySearcher.FindAll
        For Each rs As SearchResult In searchResults
          Dim path() As String = rs.Path().Split(CChar("/"))
          If defaultProfile = "Active Directory" Then
            Call AmLog.DetailedLog("Caching :" & rs.Properties("distinguishedName")(0))
          Else
            Call AmLog.DetailedLog("Caching :" & path(3))
          End If
          ' For Active Directory, each group gets its full ancestor list and its full nested-child
          ' list, built by recursive searches. For eDirectory both lists are empty, so only the
          ' groups listed directly on a user grant access there.
          If defaultProfile = "Active Directory" Then
            parentgl = New ArrayList
            parentgl = GetParentList(rs.Properties("distinguishedName")(0), parentgl, ldapHost.Address, _
                                     ldapHost.UserName, ldapHost.Password, ldapHost.ExcludeGroups)
            cgCache.ParentList.Add(New LdapGroupInfo(rs.Properties("distinguishedName")(0), parentgl))
            childGl = New ArrayList
            childGl = GetChildrenList(rs.Properties("distinguishedName")(0), childGl, ldapHost.Address, _
                                      ldapHost.UserName, ldapHost.Password, ldapHost.ExcludeGroups)
            cgCache.ChildList.Add(New LdapGroupInfo(rs.Properties("distinguishedName")(0), childGl))
          ElseIf defaultProfile = "eDirectory" Then
            parentgl = New ArrayList
            cgCache.ParentList.Add(New LdapGroupInfo(path(3), parentgl))
            childGl = New ArrayList
            cgCache.ChildList.Add(New LdapGroupInfo(path(3), childGl))
          End If
        Next rs
        ' Both lists must be sorted with ldapGroupComparer before the BinarySearch calls in the
        ' user pass. They are re-sorted after each host because the next host's entries are
        ' appended unsorted.
        cgCache.ParentList.Sort(ldapGroupComparer)
        cgCache.ChildList.Sort(ldapGroupComparer)
        'cache the users
        defaultDirectorySearcher.Filter = "(&(" & userFilterString & ")(" & mappedInfo.SAMAccountName & "=*))"
        If defaultProfile = "Active Directory" Then
          defaultDirectorySearcher.PageSize = 900
        End If
        Call AmLog.DetailedLog("Caching users")
        ' The group results are disposed before the variable is reused for the user search.
        searchResults.Dispose()
        searchResults = defaultDirectorySearcher.FindAll
        For Each rs As SearchResult In searchResults
          ' The user's permission bits start at 0 and are ORed with every AccessValue reached. A
          ' user in no mapped group is still cached, with value 0.
          Dim useraccesss As Integer = 0
          If rs.Properties.Contains(mappedInfo.MemberOf) Then
            If rs.Properties.Contains(mappedInfo.MemberOf) Then
              For Each groupStr As String In rs.Properties(mappedInfo.MemberOf)
                Try
                  AmLog.DetailedLog(String.Format("Processing UserFilterString: {0}, MappedSAMAccountName: {1}, group: {2}", userFilterString, mappedInfo.SAMAccountName, groupStr))
                Catch
                End Try
                ' Single quotes are doubled because the DN goes inside a quoted DataTable.Select
                ' literal; a DN such as CN=O'Neil,... would otherwise break the expression.
                Dim escapedGroupStr As String = groupStr.Replace("'", "''")
                Try
                  ' Direct membership: each AccessGroupEntity row whose DNIdentifier equals the
                  ' group DN links through AccessGroupID to AccessGroup rows, whose AccessValue
                  ' bits are ORed in. Example: AccessValue 1 followed by 4 gives 5.
                  For Each globalRow As DataRow In globalDataset.Tables("AccessGroupEntity").Select("DNIdentifier='" & escapedGroupStr & "'")
                    'find out the first group of the user
                    For Each accessGroupRow As DataRow In globalDataset.Tables("AccessGroup").Select("ID='" & globalRow("AccessGroupID") & "'")
                      useraccesss = (useraccesss Or Int32.Parse(accessGroupRow("AccessValue")))
                      Try
                        AmLog.DetailedLog(String.Format("Matched accessGroupRow: {0}, MappedSAMAccountName: {1}, group: {2}, uservalue: {3}", _
                                                                  userFilterString, mappedInfo.SAMAccountName, groupStr, useraccesss.ToString))
                      Catch
                      End Try
                    Next
                  Next
                Catch ex As Exception
                  ' A failure in this lookup is logged with the group name and rethrown, which
                  ' ends the whole caching run.
                  Call Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, String.Format("Group Name: {0}", groupStr), "{184432C6-BA58-4AA9-ACA9-941AE8D908F3}")
                  Throw ex
                End Try

                'case 1: parent permission
                Dim parentIdx As Integer = cgCache.ParentList.BinarySearch(New LdapGroupInfo(groupStr, New ArrayList), ldapGroupComparer)
                If parentIdx >= 0 Then
                  parentgl = cgCache.ParentList(parentIdx).ChildList
                Else
                  parentgl = New ArrayList
                End If
                Dim curgroup As String = Nothing
                Try
                  For Each curgroup In parentgl
                    curgroup = curgroup.Replace("'", "''")
                    For Each globalRow As DataRow In globalDataset.Tables("AccessGroupEntity").Select("DNIdentifier='" & curgroup & "'")
                      'find out the first group of the user
                      For Each accessGroupRow As DataRow In globalDataset.Tables("AccessGroup").Select("ID='" & globalRow("AccessGroupID") & "'")
                        useraccesss = (useraccesss Or Int32.Parse(accessGroupRow("AccessValue")))
                        Try
                          AmLog.DetailedLog(String.Format("Matched(1) accessGroupRow: {0}, MappedSAMAccountName: {1}, group: {2}, uservalue: {3}", _
                                               userFilterString, mappedInfo.SAMAccountName, groupStr, useraccesss.ToString))
                        Catch
                        End Try
                      Next
                    Next
                  Next

                  'case 2: children permission
                  Dim childIdx As Integer = cgCache.ChildList.BinarySearch(New LdapGroupInfo(groupStr, New ArrayList), ldapGroupComparer)
                  If childIdx >= 0 Then
                    childGl = cgCache.ChildList(childIdx).ChildList
                  Else
                    childGl = New ArrayList
                  End If
                  For Each curgroup In childGl
                    curgroup = curgroup.Replace("'", "''")
                    For Each globalRow As DataRow In globalDataset.Tables("AccessGroupEntity").Select("DNIdentifier='" & curgroup & "'")
                      'find out the first group of the user
                      For Each accessGroupRow As DataRow In globalDataset.Tables("AccessGroup").Select("ID='" & globalRow("AccessGroupID") & "'")
                        useraccesss = (useraccesss Or Int32.Parse(accessGroupRow("AccessValue")))
                        Try
                          AmLog.DetailedLog(String.Format("Matched(2) accessGroupRow: {0}, MappedSAMAccountName: {1}, group: {2}, uservalue: {3}", _
                                               userFilterString, mappedInfo.SAMAccountName, groupStr, useraccesss.ToString))
                        Catch
                        End Try
                      Next
                    Next
                  Next

                  'case 3: primarygroup permission
                  Dim primaryGroupstring As String = Nothing
                  Dim dechostentry As DirectoryEntry = Nothing
                  Dim dchostsearch As DirectorySearcher = Nothing
                  Dim dccollection As SearchResultCollection = Nothing
                  Dim dcresult As SearchResult = Nothing
                  Try
                    ' Active Directory only. The primary group isn't listed in memberOf, so it is
                    ' reached by binding to its SID.
                    If defaultProfile = "Active Directory" Then
                      primaryGroupstring = ldapHost.Address.Substring(0, ldapHost.Address.LastIndexOf("/") + 1)
                      primaryGroupstring = primaryGroupstring & "<SID={0}>"
                      ' The last four bytes of the user's objectSid are replaced by
                      ' primaryGroupID, which gives the group's SID. That SID is then written as
                      ' hex for the binding path.
                      primaryGroupstring = String.Format(primaryGroupstring, BuildOctetString(CreatePrimaryGroupSID(rs.Properties("objectSid")(0), CInt(rs.Properties("primaryGroupID")(0)))))
                      dechostentry = New DirectoryEntry(primaryGroupstring)
                      dechostentry.AuthenticationType = AuthenticationTypes.None
                      dechostentry.Username = ldapHost.UserName
                      dechostentry.Password = ldapHost.Password
                      dchostsearch = New DirectorySearcher(dechostentry)
                      dchostsearch.PageSize = 900
                      ' The search under the SID-bound entry yields the group, and its
                      ' distinguishedName goes through the same AccessGroupEntity-to-AccessGroup
                      ' lookup.
                      dccollection = dchostsearch.FindAll
                      For Each dcresult In dccollection
                        Dim dcentryname As String = CStr(dcresult.Properties("distinguishedName")(0))
                        dcentryname = dcentryname.Replace("'", "''")
                        For Each globalRow As DataRow In globalDataset.Tables("AccessGroupEntity").Select("DNIdentifier='" & dcentryname & "'")
                          'find out the first group of the user
                          For Each accessGroupRow As DataRow In globalDataset.Tables("AccessGroup").Select("ID='" & globalRow("AccessGroupID") & "'")
                            useraccesss = (useraccesss Or Int32.Parse(accessGroupRow("AccessValue")))
                            Try
                              AmLog.DetailedLog(String.Format("Matched(3) accessGroupRow: {0}, MappedSAMAccountName: {1}, group: {2}, uservalue: {3}", _
                                                   userFilterString, mappedInfo.SAMAccountName, groupStr, useraccesss.ToString))
                            Catch
                            End Try
                          Next
                        Next
                      Next
                    End If
                  Catch ex As Exception
                    ' Errors in the primary-group step are logged and the user's other bits are
                    ' kept; unlike the earlier lookups, these errors don't stop the run.
                    Call Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, String.Format("Error while setting primary group at LDAP Server: {0}", primaryGroupstring), "{ED890764-0B0D-4C44-A995-E26C116D0659}")
                  Finally
                    If (dccollection Is Nothing) Then
                    Else
                      Try
                        dccollection.Dispose()
                      Catch
                      End Try
                      dccollection = Nothing
                    End If
                    If (dechostentry Is Nothing) Then
                    Else
                      Try
                        dechostentry.Dispose()
                      Catch
                      End Try
                      dechostentry = Nothing
                    End If
                    If (dchostsearch Is Nothing) Then
                    Else
                      Try
                        dchostsearch.Dispose()
                      Catch
                      End Try
                      dchostsearch = Nothing
                    End If
                    dcresult = Nothing
                  End Try
                Catch ex As Exception
                  ' Errors that escape the ancestor, descendant or primary-group steps are logged
                  ' with the DN being processed, then rethrown.
                  Call Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, String.Format("Error during caching process with DNIdentifier: {0}", curgroup), "{3E2A4CA1-F571-498A-A443-F41797E553F0}")
                  Throw ex
                End Try
              Next groupStr
            End If
          End If
          Dim username As String = rs.Properties(mappedInfo.SAMAccountName)(0)
          ' Names are stored lower-cased and trimmed. The lookups lower-case the name they are
          ' given, so matching ignores case.
          username = username.ToLower
          Call AmLog.DetailedLog("Adding user to cache : " & username & " value : " & useraccesss)
          cgCache.UserList.Add(New CachedUserResult(username.Trim, useraccesss))
          Try
            AmLog.DetailedLog(String.Format("Added cached user list, username:{0}, permission:{1}", username.Trim, useraccesss.ToString))
          Catch
          End Try
        Next rs
        Call AmLog.DetailedLog("End caching of users - " & DateTime.Now.Subtract(oriDatetime).TotalMilliseconds & " milliseconds")
        Call AmLog.DetailedLog("Number of users cached : " & searchResults.Count)
      Next
      ' UserList is sorted once after all hosts. The BinarySearch in DoesUserHavePermission and
      ' GetUserPermission relies on this ordering.
      cgCache.UserList.Sort(ldapuserComparer)
      cachedGroupData = cgCache
    Catch ex As Exception
      Call Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{E501AF96-8960-4BD1-9A28-F8AB593984CC}")
      Throw ex
    Finally
      If (searchResults Is Nothing) Then
      Else
        Try
          searchResults.Dispose()
        Catch
        End Try
        searchResults = Nothing
      End If
      If (defaultDirectoryEntry Is Nothing) Then
      Else
        Try
          defaultDirectoryEntry.Dispose()
        Catch
        End Try
        defaultDirectoryEntry = Nothing
      End If
      If (defaultDirectorySearcher Is Nothing) Then
      Else
        Try
          defaultDirectorySearcher.Dispose()
        Catch
        End Try
        defaultDirectorySearcher = Nothing
      End If
    End Try
  End Sub

  Private Function GetUserStatusStamp(ByVal userList As List(Of CachedUserResult)) As String
    Dim strb As String = String.Empty
    Dim md5string As String = Nothing
    Using md5Calc As New FenviNor.CvCalculator
      md5string = md5Calc.Md5CalcStr(strb)
    End Using
    Return md5string
  End Function

  ''' <summary>
  ''' Copies the little-endian bytes of primaryGroupID over the last four bytes of userSid,
  ''' replacing its trailing RID. Example: 513 puts 01 02 00 00 at the end. The array passed in is
  ''' changed in place and the same array is returned.
  ''' </summary>
  Private Function CreatePrimaryGroupSID(ByVal userSid As Byte(), ByVal primaryGroupID As Integer) As Byte()
    Dim primaryGroupBytes As Byte() = BitConverter.GetBytes(primaryGroupID)
    For i As Integer = 0 To primaryGroupBytes.Length - 1
      userSid.SetValue(primaryGroupBytes(i), userSid.Length - (primaryGroupBytes.Length - i))
    Next
    Return userSid
  End Function
  ''' <summary>
  ''' Writes each byte as two uppercase hex digits, so {1, 171} gives 01AB, the form that the
  ''' &lt;SID=...&gt; binding path uses.
  ''' </summary>
  Private Function BuildOctetString(ByVal bytes As Byte()) As String
    Dim strb As New StringBuilder
    For i As Integer = 0 To bytes.Length - 1
      strb.Append(bytes(i).ToString("X2"))
    Next
    Return strb.ToString
  End Function

  ''' <summary>
  ''' 1.  A user can accumulate permissions through multiple groups
  ''' 2.  The user is expected to have accumulantive permissions as required
  ''' </summary>
  ''' <param name="username"></param>
  ''' <param name="number"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function DoesUserHavePermission(ByVal username As String, ByVal number As Integer) As Boolean
    Try
      If cachedGroupData Is Nothing Then Return False
      Dim currentuser As CachedUserResult
      Dim idx As Integer = 0
      ' The probe carries the lower-cased name with value 0. The search depends on UserList having
      ' been sorted by ldapuserComparer in CacheAllGroups.
      idx = cachedGroupData.UserList.BinarySearch(New CachedUserResult(username.ToLower, 0), ldapuserComparer)
      If idx >= 0 Then
        currentuser = cachedGroupData.UserList(idx)
        ' A required value of 0 never grants access. Otherwise any shared bit grants it: a user
        ' value of 5 with number 4 gives 4, so True; with number 2 it gives 0, so False. An
        ' unknown user, or a logged exception, ends without a Return and yields False.
        If (number = 0) Then
          Return False
        ElseIf (currentuser.PermissionValue And number) > 0 Then
          Return True
        End If
        Return False
      End If
    Catch ex As Exception
      Call Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{D1FBDD0D-8F2D-42FF-846B-AA1A3BE28378}")
    End Try
  End Function

  ''' <summary>
  ''' Checks to see if the user has the requisite permission to perform a particular action
  ''' Refer to the Updated AccessManager document for more information on user permissions
  ''' </summary>
  ''' <param name="userPermission"></param>
  ''' <param name="permissionValue"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function DoesUserHavePermission(ByVal userPermission As Integer, ByVal permissionValue As Integer) As Boolean
    ' The same any-shared-bit test on raw values: 6 And 3 is 2, so True; 4 And 3 is 0, so False.
    Return ((userPermission And permissionValue) > 0)
  End Function

  Public Function DoesUserHaveRatingsPermission(ByVal username As String, ByVal rating As Integer) As Boolean
    Try
      Dim value As Integer
      ' Need to map from the integer representation of rating to the string representation of rating
      Dim ratingName As String
      ' Numbers 1 to 6 map to rating titles; 7 and any other number map to Unrated.
      Select Case rating
        Case 1
          ratingName = "E"
          Exit Select
        Case 2
          ratingName = "G"
          Exit Select
        Case 3
          ratingName = "PG"
          Exit Select
        Case 4
          ratingName = "M"
          Exit Select
        Case 5
          ratingName = "MA"
          Exit Select
        Case 6
          ratingName = "R"
          Exit Select
        Case 7
          ratingName = "Unrated"
          Exit Select
        Case Else
          ratingName = "Unrated"
      End Select
      Dim myRow As DataRow
      ' Only the first row with that Title is read. value stays 0 if no row matches.
      ' ratingPermissionDataset must have been filled by RefreshDataset.
      For Each myRow In ratingPermissionDataset.Tables("RatingPermissions").Select("Title = '" & ratingName & "'")
        CvTransformer.TryToGetIntValue(myRow, "PermissionValue", value)
        Exit For
      Next myRow
      ' Passing a String selects the cached-user overload. With a value of 0 that overload answers
      ' False, so this method then returns True.
      Dim usersHasPermission As Boolean = DoesUserHavePermission(username, value)
      'if user does not have permission to see the set, user has permission to set these additional permission
      Return (usersHasPermission = False)
    Catch ex As Exception
      Call Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{9CBEACE0-46E2-47A3-90EE-4DBFF8717EC8}")
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Returns the user's accumulated bits, or 0 when the cache is missing, the user isn't cached, or
  ''' the lookup throws (for example on a Nothing name).
  ''' </summary>
  Public Function GetUserPermission(ByVal userName As String) As Integer
    Dim curUser As CachedUserResult
    Try
      If cachedGroupData Is Nothing Then Return 0
      Dim idx As Integer = 0
      idx = cachedGroupData.UserList.BinarySearch(New CachedUserResult(userName.ToLower, 0), ldapuserComparer)
      If idx >= 0 Then
        curUser = cachedGroupData.UserList(idx)
        Return curUser.PermissionValue
      Else
        Return 0
      End If
    Catch
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Moves each character below code 128 up by 128 and each from 128 up down by 128, so a second call
  ''' on the result gives back those characters. "A" (65) becomes Chr(193). Asc and Chr use the
  ''' current ANSI code page.
  ''' </summary>
  Public Function SimpleCrypt(ByVal Text As String) As String
    Dim i As Integer
    Dim n As String
    n = Nothing
    For i = 1 To Len(Text)
      If Asc(Mid(Text, i, 1)) < 128 Then
        n = Asc(Mid(Text, i, 1)) + 128
      Else
        n = Asc(Mid(Text, i, 1)) - 128
      End If
      ' Text is ByVal, so the Mid statement rewrites only the local copy and the caller's string
      ' is left as passed.
      Mid(Text, i, 1) = Chr(n)
    Next i
    SimpleCrypt = Text
  End Function

  ''' <summary>
  ''' Recurses depth-first: each child category's subtree and videos are updated before this
  ''' category's own row. Children come from the cached Categories table, so they reflect the last
  ''' refresh, not rows written here. The videos directly in parentCategoryID aren't updated by this
  ''' method; only those of its descendant categories are.
  ''' </summary>
  Public Sub PropagatePermissionsToChildCategories(ByVal parentCategoryID As Integer, ByVal permissionvalue As Integer)
    Dim oneRow As DataRow
    Dim childrenCategoryIds As New ArrayList
    ' ParentID is compared with a quoted literal inside DataTable.Select, and the Integer formats
    ' as plain digits.
    For Each oneRow In globalDataset.Tables("Categories").Select("ParentID ='" & parentCategoryID & "'")
      childrenCategoryIds.Add(New Object() {oneRow("ID"), oneRow("PermissionValue")})
    Next
    Dim rowID As Object
    For Each rowID In childrenCategoryIds
      PropagatePermissionsToChildCategories(rowID(0), permissionvalue)
      PropagatePermissionsFromCategoryToVideos(rowID(0), permissionvalue)
    Next
    'Update the current category itself
    Dim categoryCmd As New OleDbCommand("UPDATE CV_Categories SET PermissionValue = @PermissionValue WHERE ID = @ID", dbConn)
    Using (categoryCmd)
      categoryCmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
      categoryCmd.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer))
      categoryCmd.Parameters("@PermissionValue").Value = permissionvalue
      categoryCmd.Parameters("@ID").Value = parentCategoryID
      categoryCmd.ExecuteNonQuery()
    End Using
  End Sub

  ''' <summary>
  ''' Given some specific category, this method finds all children of present category and its children
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub PropagatePermissionsFromCategoryToVideos(ByVal categoryID As Integer, ByVal permissionvalue As Integer)
    Dim videosRow As DataRow
    Dim videos As New ArrayList
    ' Video IDs and types are collected from the cache before the UPDATE, and the cached rows keep
    ' their old PermissionValue. The reduced Videos table from
    ' RefreshDatasetConnectionless(Integer) holds every column read here.
    For Each videosRow In globalDataset.Tables("Videos").Select("CategoryID = '" & categoryID & "'")
      Dim vidID As Integer = 0
      CvTransformer.TryToGetIntValue(videosRow, "ID", vidID)
      Dim permVal As Integer = 0
      CvTransformer.TryToGetIntValue(videosRow, "PermissionValue", permVal)
      Dim objTypeID As Integer = 0
      CvTransformer.TryToGetIntValue(videosRow, "ObjectTypeID", objTypeID)
      videos.Add(New Object() {vidID, permVal, objTypeID})
    Next videosRow
    ' update videos /resource /chapters in this category  
    Dim videocmd As New OleDbCommand("UPDATE CV_Videos SET PermissionValue =  @PermissionValue WHERE CategoryID = @ID", dbConn)
    Using videocmd
      videocmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
      videocmd.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer))
      videocmd.Parameters("@PermissionValue").Value = permissionvalue
      videocmd.Parameters("@ID").Value = categoryID
      videocmd.ExecuteNonQuery()
    End Using
    Dim video As Object
    ' Each video's children are updated separately. An exception for one video is written to Trace
    ' and the loop continues with the next.
    For Each video In videos
      Try
        PropagatePermissionsFromVideoToChapters(video(0), permissionvalue, video(2))
        PropagatePermissionsFromVideoToResources(video(0), permissionvalue)
      Catch ex As Exception
        Trace.WriteLine(ex.Message & ex.StackTrace)
      End Try
    Next
  End Sub

  Private Sub PropagatePermissionsFromVideoToChapters(ByVal VideoID As Integer, ByVal permissionvalue As Integer, ByVal objectTypeID As Integer)
    Try
      Dim chaptertablename As String = "CV_VideoChapters"
      Dim tablePrimaryKey As String = "VideoID"
      ' The object type selects the child table and its key column, so 3 gives UPDATE
      ' CV_AudioChapters ... WHERE AudioID = ?. Any type not listed keeps the
      ' CV_VideoChapters/VideoID default.
      Select Case objectTypeID
        Case 1
          chaptertablename = "CV_VideoChapters"
          tablePrimaryKey = "VideoID"
        Case 3
          chaptertablename = "CV_AudioChapters"
          tablePrimaryKey = "AudioID"
        Case 5
          chaptertablename = "CV_LearningObjectFiles"
          tablePrimaryKey = "LearningObjectID"
        Case 4
          chaptertablename = "CV_ImageFiles"
          tablePrimaryKey = "ImageID"
        Case 6
          chaptertablename = "CV_PodcastEpisodes"
          tablePrimaryKey = "VideoID"
      End Select
      ' Table and column names come only from the fixed literals above, while the values go in as
      ' positional parameters in Add order.
      Dim chaptercmd As New OleDbCommand("UPDATE " & chaptertablename & " SET PermissionValue = @PermissionValue WHERE " & tablePrimaryKey & " = @ID", dbConn)
      Using (chaptercmd)
        chaptercmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
        chaptercmd.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer))
        chaptercmd.Parameters("@PermissionValue").Value = permissionvalue
        chaptercmd.Parameters("@ID").Value = VideoID
        chaptercmd.ExecuteNonQuery()
      End Using
    Catch ex As Exception
      ' Failures are traced and not rethrown, so the caller still goes on to update the video's
      ' resources.
      Trace.WriteLine(ex.Message & ex.StackTrace)
    End Try
  End Sub

  ''' <summary>
  ''' Unlike the chapters update, this method lets exceptions reach
  ''' PropagatePermissionsFromCategoryToVideos, which traces them and moves on.
  ''' </summary>
  Private Sub PropagatePermissionsFromVideoToResources(ByVal VideoID As Integer, ByVal permissionvalue As Integer)
    'update resources in this video
    Dim resourceCmd As New OleDbCommand("UPDATE CV_Resources SET PermissionValue = @PermissionValue WHERE VideoID = @ID", dbConn)
    Using (resourceCmd)
      resourceCmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
      resourceCmd.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer))
      resourceCmd.Parameters("@PermissionValue").Value = permissionvalue
      resourceCmd.Parameters("@ID").Value = VideoID
      resourceCmd.ExecuteNonQuery()
    End Using
  End Sub

  ''' <summary>
  ''' Each release is in its own Try so one failure doesn't prevent the others, and all three fields
  ''' end as Nothing. RefreshDataset is the method that creates new datasets afterwards.
  ''' </summary>
  Private Sub DisposeCachedData()
    Try
      If Not (globalDataset Is Nothing) Then
        globalDataset.Clear()
        globalDataset.Dispose()
        globalDataset = Nothing
      End If
    Catch
    End Try
    Try
      If Not (ratingPermissionDataset Is Nothing) Then
        ratingPermissionDataset.Clear()
        ratingPermissionDataset.Dispose()
        ratingPermissionDataset = Nothing
      End If
    Catch
    End Try
    Try
      If Not (cachedGroupData Is Nothing) Then
        cachedGroupData.Dispose()
        cachedGroupData = Nothing
      End If
    Catch
    End Try
  End Sub

End Class

' Keeps a podcast library in a database in step with RSS feeds: it reads category, channel and
' episode tables into a typed DataSet, changes rows there, and writes them back through the shared
' dbConn connection. AddPodcastContent and UpdateEpisodeList are the two write paths. Both load
' only the rows they need, use the DoesChannelExist and DoesEpisodeExist lookups against those
' loaded rows, and then call the private AddChannel, AddEpisode and UpdateEpisode helpers. The
' shared Get…Info functions copy table rows into caller-chosen info types, so results can be
' handed out without exposing the rows.
Imports System.Net
Imports System.Windows.Forms
Imports System.Xml

Imports FenviNor.ElvaRiaVideo

Imports System.Text.RegularExpressions


Friend Class PodcastInfoManager
	Implements IDisposable

	''' <summary>
	''' Set by either constructor and used by every instance method; it is released only in Dispose.
	''' </summary>
	Private dbConn As FenviNor.Database


	''' <summary>
	''' Gets the database path from a CvNetEx object that lives only for this call; the connection
	''' itself stays open after it. Both constructors set "ID" as the key column for the database
	''' wrapper.
	''' </summary>
	Public Sub New()
		Using cvNetEx As New FenviNor.CvNetEx
			Dim libraryDatabasePath = cvNetEx.GetLibraryServerDatabasePath
            dbConn = New FenviNor.Database(libraryDatabasePath) With {.PrimaryKey = "ID"}
		End Using
	End Sub

	Public Sub New(ByVal databaseFilePath As String)
        dbConn = New FenviNor.Database(databaseFilePath) With {.PrimaryKey = "ID"}
	End Sub

    Private disposedValue As Boolean
    ''' <summary>
    ''' Any exception from closing the connection is swallowed. The flag is set even if an error
    ''' occurs, so later calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            Try
                If dbConn IsNot Nothing Then
                    dbConn.Dispose()
                End If
            Catch
            End Try
        End If
        Me.disposedValue = True
    End Sub
#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  
        ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Gets the current proxy to be used for the http operations.
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetCurrentProxy() As IWebProxy
        ' Returns the configured proxy when one is enabled, and otherwise an empty proxy.
        ' GetChannelEpisodeList sets this on each feed request.
        If ZalroNex.ZalroNexObject.IsRenvoVelProxyEnabled() Then
            Return ZalroNex.ZalroNexObject.GetRenvoVelProxy(False)
        Else
            Return ZalroNex.ZalroNexObject.GetEmptyProxy()
        End If
    End Function

	''' <summary>
	''' Copies the category row into a new TCATEGORY. The New constraint lets the function build the
	''' caller's own type.
	''' </summary>
	Public Shared Function GetCategoryInfo(Of TCATEGORY As {ICategoryInfo, New})(ByVal categoryRow As CV_CategoriesRow) As TCATEGORY
        Dim categoryInfo = New TCATEGORY
        categoryInfo.ID = categoryRow.ID
        categoryInfo.PermissionValue = categoryRow.PermissionValue
        categoryInfo.Title = categoryRow.CategoryTitle

		Return categoryInfo
	End Function


	Public Shared Function GetChannelInfo(Of TCHANNEL As {IChannelInfo, New})(ByVal recordRow As CV_VideosRow) As TCHANNEL
        Dim channelInfo = New TCHANNEL
        channelInfo.CopyrightNotice = recordRow.Producer
        channelInfo.Description = recordRow.Description
        channelInfo.ID = recordRow.ID
        channelInfo.Publisher = recordRow.Publisher
        channelInfo.Title = recordRow.VideoTitle
        channelInfo.URL = recordRow.SourceURL

		Return channelInfo
	End Function

	''' <summary>
	''' The ID copied here is what lets UpdateEpisodeList tell known episodes (ID &gt; 0) from new
	''' ones (ID = 0).
	''' </summary>
	Public Shared Function GetEpisodeInfo(Of TEPISODE As {IEpisodeInfo, New})(ByVal episodeRow As CV_PodcastEpisodesRow) As TEPISODE


        Dim episodeInfo As TEPISODE = New TEPISODE
        episodeInfo.Description = episodeRow.Description
        episodeInfo.ID = episodeRow.ID
        episodeInfo.PublishedDate = episodeRow.PublishDate
        episodeInfo.Title = episodeRow.Title
        episodeInfo.URL = episodeRow.SourceURL

		Return episodeInfo
	End Function

	''' <summary>
	''' Looks for a channel by URL within one category, ignoring case, and checks only rows already
	''' loaded into dsLib. It returns 0 when there is no match, so callers treat 0 as "absent"
	''' rather than as a real ID.
	''' </summary>
	Private Shared Function DoesChannelExist(ByVal dsLib As FenviNor.ElvaRiaVideo, ByVal channelURL As String, ByVal categoryID As Integer) As Integer
		Dim videoRow = dsLib.CV_Videos.Where(Function(r) r.CategoryID = categoryID AndAlso String.Compare(r.SourceURL, channelURL, True) = 0).FirstOrDefault
		If videoRow Is Nothing Then
			Return 0
		Else
			Return videoRow.ID
		End If
	End Function

	''' <summary>
	''' Checks only the CV_PodcastEpisodes rows currently in dsLib, so the caller must first fill
	''' the episodes for recordID. AddPodcastContent does this before calling it.
	''' </summary>
	Private Shared Function DoesEpisodeExist(ByVal dsLib As FenviNor.ElvaRiaVideo, ByVal recordID As Integer, ByVal episodeURL As String) As Boolean
		Dim resultRecordList = From episodeRow As CV_PodcastEpisodesRow In dsLib.CV_PodcastEpisodes.Rows
		Where episodeRow.VideoID = recordID AndAlso String.Compare(episodeRow.SourceURL, episodeURL, True) = 0
		Select episodeRow

		Return resultRecordList.Count > 0
	End Function

	''' <summary>
	''' Parsing runs in three stages. It first tries a culture-sensitive parse. On a FormatException
	''' it cuts the text at the first '+', dropping an offset such as " +0100", and tries the three
	''' invariant-culture patterns. If both attempts fail it returns DateTime.MinValue, so callers
	''' always get a value.
	''' </summary>
	Private Shared Function ParseDataString(ByVal strDate As String) As DateTime
		Dim pubDate As DateTime = DateTime.MinValue
		Dim formats = New String() {"ddd, %d MMM yyyy HH:mm:ss zzzz", "F", "ddd, %d MMM yyyy HH:mm:ss"}
		Try
			pubDate = DateTime.Parse(strDate)
		Catch formatEx As FormatException
			Try
				Dim newDateString = strDate.Split(New Char() {"+"c})(0).Trim
                pubDate = DateTime.ParseExact(newDateString, formats, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AllowWhiteSpaces)
			Catch ex As Exception
				System.Console.WriteLine(formatEx.ToString())
			End Try
		End Try

		Return pubDate
	End Function

	Private Shared Function GetPublishDateString(ByVal pubDate As Date) As String
		' Turns the date back into text, parses it again, and formats it as yyyy-MM-dd. A value
		' that cannot be parsed comes out as 0001-01-01.
		Return ParseDataString(pubDate).ToString("yyyy-MM-dd")
	End Function

	''' <summary>
	''' Loads all three tables into a new DataSet for the caller, who then owns it. Constraints are
	''' off, so tables can be filled separately without relation checks. Only CV_Videos rows with
	''' ObjectTypeID 6 are loaded, which is the same value AddChannel writes.
	''' </summary>
	Public Function GetPodcastLibraryInfo() As FenviNor.ElvaRiaVideo
		Dim strSQL As String = Nothing
		Dim dsLib As FenviNor.ElvaRiaVideo = New FenviNor.ElvaRiaVideo With {.EnforceConstraints = False}
		Dim dataSource As System.Data.DataSet = dsLib
		strSQL = "SELECT * From CV_Categories;"
        dbConn.Fill(dataSource, "CV_Categories", strSQL)

        strSQL = "SELECT * From CV_Videos WHERE ObjectTypeID=6;"
        dbConn.Fill(dataSource, "CV_Videos", strSQL)

		strSQL = "SELECT * From CV_PodcastEpisodes;"
        dbConn.Fill(dataSource, "CV_PodcastEpisodes", strSQL)

		Return dsLib
	End Function

	''' <summary>
	''' Counts the channels directly under a category. A caller can check this before
	''' RemoveCategory, which does not delete children.
	''' </summary>
	Public Function GetChildRecordCount(ByVal categoryID As Integer) As Integer
		Dim strSQL = String.Format("SELECT COUNT(ID) FROM CV_Videos WHERE CategoryID={0};", categoryID)

		Return dbConn.ExecuteScalar(Of Integer)(strSQL)
	End Function

	Public Function GetChildCategoryCount(ByVal categoryID As Integer) As Integer
		Dim strSQL As String = String.Format("SELECT COUNT(ID) FROM CV_Categories WHERE ParentID={0};", categoryID)

		Return dbConn.ExecuteScalar(Of Integer)(strSQL)
	End Function

	''' <summary>
	''' Combines, with a bitwise OR, the permission values of every category whose ParentID is 0.
	''' For example, root permissions 1 and 4 give 5. On an exception it logs the error and returns
	''' whatever had been combined so far, which is 0 if loading failed.
	''' </summary>
	Public Function GetRootCategoryPermission() As Integer
		Dim result As Integer = 0
		Using dsLib As New FenviNor.ElvaRiaVideo With {.EnforceConstraints = False}
			Dim strSQL As String
			Try
				strSQL = "SELECT * FROM CV_Categories;"
				Dim dataSource As System.Data.DataSet = dsLib
                dbConn.Fill(dataSource, "CV_Categories", strSQL)

                Dim selectCategory = From rootCategory In dsLib.CV_Categories Where rootCategory.ParentID = 0
                For Each category In selectCategory
                    result = result Or category.PermissionValue
                Next
            Catch ex As Exception
                Log.Write(String.Format("Fail to get the root category permission due to an exception: {0}", ex.ToString()))
            End Try

        End Using

        Return result
    End Function

    ''' <summary>
    ''' Deletes only the category row; its channels and child categories are not touched. Returns
    ''' the number of rows deleted.
    ''' </summary>
    Public Function RemoveCategory(ByVal categoryID As Integer) As Integer
        Dim strSQL As String = String.Format("DELETE FROM CV_Categories WHERE ID={0};", categoryID)

		Return dbConn.ExecuteNonQuery(strSQL)
	End Function

	''' <summary>
	''' Episodes are deleted before their channel so that no episode is left pointing at a missing
	''' VideoID. The return value counts only the deleted channel rows.
	''' </summary>
	Public Function RemoveChannel(ByVal channelID As Integer) As Integer
		Dim strSQL As String = Nothing
		strSQL = String.Format("DELETE FROM CV_PodcastEpisodes WHERE VideoID={0};", channelID)
        dbConn.ExecuteNonQuery(strSQL)

        strSQL = String.Format("DELETE FROM CV_Videos WHERE ID={0};", channelID)

        Return dbConn.ExecuteNonQuery(strSQL)
    End Function

	Public Function RemoveEpisode(ByVal episodeID As Integer) As Boolean
        Dim strSQL As String = String.Format("DELETE FROM CV_PodcastEpisodes WHERE ID={0};", episodeID)

		Return dbConn.ExecuteNonQuery(strSQL) <> 0
	End Function

	''' <summary>
	''' Saves one new category row at once. It writes the resulting ID back into categoryInfo as
	''' well as returning it. HomeStatus is always set to 1 for new categories.
	''' </summary>
	Public Function AddCategory(ByVal parentID As Integer, ByVal categoryInfo As ICategoryInfo) As Integer
		Dim strSQL As String = Nothing
		Using dsLib As New FenviNor.ElvaRiaVideo With {.EnforceConstraints = False}
			Try
				Dim dataSource As System.Data.DataSet = dsLib
				Dim categoryRow = dsLib.CV_Categories.NewCV_CategoriesRow()
				categoryRow.CategoryTitle = categoryInfo.Title
				categoryRow.ParentID = parentID
				categoryRow.PermissionValue = categoryInfo.PermissionValue
				categoryRow.HomeStatus = 1
				dsLib.CV_Categories.AddCV_CategoriesRow(categoryRow)

				dbConn.Update(dataSource, "CV_Categories")

				categoryInfo.ID = categoryRow.ID
				Return categoryRow.ID
			Catch ex As Exception
				Throw ex
			End Try
		End Using
	End Function

	''' <summary>
	''' Takes a mixed list of channels and single episodes for one category. It returns each channel
	''' ID touched, once, in the order first seen. It loads the category's channels first so
	''' DoesChannelExist can match by URL. A channel already in the database has its episodes loaded
	''' the first time it appears, and resultList.Contains prevents a second load. A newly added
	''' channel has no episodes to load.
	''' </summary>
	Public Function AddPodcastContent(ByVal podcastContentList As IEnumerable(Of IPodcastContent), ByVal categoryInfo As ICategoryInfo) As List(Of Integer)
		Dim resultList As New List(Of Integer)
		Dim recordID As Integer

		Dim strSQL As String = Nothing

		Using dsLib As New FenviNor.ElvaRiaVideo With {.EnforceConstraints = False}
			Try
				Dim dataSource As System.Data.DataSet = dsLib

				strSQL = String.Format("SELECT * from CV_Videos where CategoryID={0};", categoryInfo.ID)
                dbConn.Fill(dataSource, "CV_Videos", strSQL)

                For Each node In podcastContentList
                    If TypeOf node Is IChannelInfo Then
                        Dim channelInfo = CType(node, IChannelInfo)
                        recordID = DoesChannelExist(dsLib, channelInfo.URL, categoryInfo.ID)
                        If recordID = 0 Then
                            recordID = AddChannel(dsLib, categoryInfo, channelInfo)
                            If recordID > 0 Then
                                resultList.Add(recordID)
                            End If
                        Else
                            If Not resultList.Contains(recordID) Then
                                strSQL = String.Format("SELECT * FROM CV_PodcastEpisodes WHERE VideoID={0};", recordID)
                                dbConn.Fill(dataSource, "CV_PodcastEpisodes", strSQL)

                                resultList.Add(recordID)
                            End If
                        End If

                        ' AddChannel returned no usable ID, so the user is told and this item is
                        ' skipped.
                        If recordID <= 0 Then
                            MessageBox.Show(String.Format("Cannot add podcast {0} to library.", channelInfo.Title), CvPodcastInfo.Product, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    ElseIf TypeOf node Is IEpisodeInfo Then
                        ' An episode brings its parent channel along. The channel is found or
                        ' created in the same way as a channel item, so the episode always has a
                        ' valid VideoID.
                        Dim episodeInfo = CType(node, IEpisodeInfo)
                        recordID = DoesChannelExist(dsLib, episodeInfo.ChannelInfo.URL, categoryInfo.ID)
                        If recordID = 0 Then
                            recordID = AddChannel(dsLib, categoryInfo, episodeInfo.ChannelInfo)
                            If recordID > 0 Then
                                resultList.Add(recordID)
                            End If
                        Else
                            If Not resultList.Contains(recordID) Then
                                strSQL = String.Format("SELECT * FROM CV_PodcastEpisodes WHERE VideoID={0};", recordID)
                                dbConn.Fill(dataSource, "CV_PodcastEpisodes", strSQL)

                                resultList.Add(recordID)
                            End If
                        End If

                        If recordID <= 0 Then
                            MessageBox.Show(String.Format("Cannot add podcast {0} to library.", episodeInfo.ChannelInfo.Title), CvPodcastInfo.Product, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Else
                            ' Skips episodes whose URL already exists under this channel, ignoring
                            ' case, so importing the same feed twice adds no duplicates.
                            If Not DoesEpisodeExist(dsLib, recordID, episodeInfo.URL) Then
                                AddEpisode(dsLib, recordID, categoryInfo.PermissionValue, New List(Of IEpisodeInfo) From {episodeInfo})
                            End If
                        End If
                    End If
                Next
                Return resultList
            Catch ex As Exception
                Throw ex
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Refreshes one channel's episodes from its live feed. The steps are: load the channel and its
    ''' enabled episodes, fetch the feed, update the episodes that match, insert the new ones, and
    ''' delete loaded rows that are no longer in the feed. A missing channel shows a warning and
    ''' changes nothing.
    ''' </summary>
    Public Sub UpdateEpisodeList(recordID As Integer)
        Dim strSQL As String = Nothing
        Dim dsLib As FenviNor.ElvaRiaVideo = Nothing
        Dim channelPermission As Integer = 0

        dsLib = New FenviNor.ElvaRiaVideo With {.EnforceConstraints = False}
        Dim dataSource As System.Data.DataSet = dsLib
        strSQL = String.Format("SELECT * FROM CV_Videos WHERE ID={0};", recordID)
        dbConn.Fill(dataSource, "CV_Videos", strSQL)
        Dim recordRow = dsLib.CV_Videos.FirstOrDefault()
        If recordRow Is Nothing Then
            MessageBox.Show(String.Format("Cannot find Podcast with ID {0}.", recordID), CvPodcastInfo.Product, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Only enabled episodes are loaded. This means GetChannelEpisodeList only matches these,
        ' and the delete step below only removes these.
        strSQL = String.Format("SELECT * FROM CV_PodcastEpisodes WHERE VideoID={0} AND Enabled = 1;", recordID)
        dbConn.Fill(dataSource, "CV_PodcastEpisodes", strSQL)
        channelPermission = recordRow.PermissionValue
        Dim channelInfo = GetChannelInfo(Of CvChannelInfo)(recordRow)

        Dim episodeList = GetChannelEpisodeList(Of CvEpisodeInfo)(dsLib, recordID, channelPermission, channelInfo)

        Dim updateEpisodes = From ep As IEpisodeInfo In episodeList Where ep.ID > 0
        UpdateEpisode(dsLib, updateEpisodes)

        Dim addEpisodes = From ep As IEpisodeInfo In episodeList Where ep.ID = 0
        ' AddEpisode writes each new row's ID back into its info object. The join below relies on
        ' this so freshly inserted rows are not treated as gone and deleted.
        AddEpisode(dsLib, recordID, channelPermission, addEpisodes)

        ' Detect which episode should be disabled.
        Dim disabledEpisodeRows = From episodeRow As CV_PodcastEpisodesRow In dsLib.CV_PodcastEpisodes.Rows
                                  Group Join currentEpisode As CvEpisodeInfo In episodeList
                                  On episodeRow.ID Equals currentEpisode.ID Into CurrentList = Group
                                  From notExistsEpisode In CurrentList.DefaultIfEmpty()
                                  Where notExistsEpisode Is Nothing
                                  Select episodeRow

        ' Delete only marks each row; the Update that follows sends the deletions to the database.
        For Each disabledEpisodeRow In disabledEpisodeRows
            disabledEpisodeRow.Delete()
        Next

        dbConn.Update(dataSource, "CV_PodcastEpisodes")
    End Sub

	''' <summary>
	''' Saves after each row and copies the new ID back into the info object, so callers can match
	''' later by ID. New episodes are enabled with Status 0 and take the permission value passed in,
	''' not one from the feed.
	''' </summary>
	Private Sub AddEpisode(ByVal dsLib As FenviNor.ElvaRiaVideo, ByVal recordID As Integer, ByVal permissionValue As Integer, ByVal episodeInfoList As IEnumerable(Of IEpisodeInfo))
		Dim dataSource As System.Data.DataSet = dsLib
		For Each episodeInfo In episodeInfoList
			Dim pubDate As Date = ParseDataString(episodeInfo.PublishedDate)

			Dim episodeRow = dsLib.CV_PodcastEpisodes.NewCV_PodcastEpisodesRow()
			episodeRow.VideoID = recordID
			episodeRow.SourceURL = episodeInfo.URL
			episodeRow.Title = episodeInfo.Title
			episodeRow.Description = episodeInfo.Description
			episodeRow.PublishDate = GetPublishDateString(pubDate)
			episodeRow.Enabled = 1
			episodeRow.PermissionValue = permissionValue
			episodeRow.Status = 0

			dsLib.CV_PodcastEpisodes.AddCV_PodcastEpisodesRow(episodeRow)
            dbConn.Update(dataSource, "CV_PodcastEpisodes")

			episodeInfo.ID = episodeRow.ID
		Next
	End Sub

	''' <summary>
	''' Changes only the URL and publish date of rows already in dsLib; info objects with no loaded
	''' row are skipped. All changes are saved in one Update at the end.
	''' </summary>
	Private Sub UpdateEpisode(ByVal dsLib As FenviNor.ElvaRiaVideo, ByVal episodeInfoList As IEnumerable(Of IEpisodeInfo))
		Dim dataSource As System.Data.DataSet = dsLib
		For Each episodeInfo In episodeInfoList
			Dim episodeID As Integer = episodeInfo.ID
			Dim pubDate As Date = ParseDataString(episodeInfo.PublishedDate)

			Dim episodeRow = dsLib.CV_PodcastEpisodes.FirstOrDefault(Function(ep) ep.ID = episodeID)
            If episodeRow Is Nothing Then
                Continue For
            End If
            episodeRow.SourceURL = episodeInfo.URL
			episodeRow.PublishDate = GetPublishDateString(pubDate)
		Next

        dbConn.Update(dataSource, "CV_PodcastEpisodes")
    End Sub

	''' <summary>
	''' Builds a podcast row with the category's ID and permission. Columns the feed does not supply
	''' get empty strings or fixed numbers. The row is saved at once and its ID returned; callers
	''' treat a value of 0 or less as failure.
	''' </summary>
	Private Function AddChannel(ByVal dsLib As FenviNor.ElvaRiaVideo, ByVal categoryInfo As ICategoryInfo, ByVal channelInfo As IChannelInfo) As Integer
		Dim dataSource As System.Data.DataSet = dsLib
		Dim podcastRow As CV_VideosRow = dsLib.CV_Videos.NewCV_VideosRow()
		podcastRow.CategoryID = categoryInfo.ID
		podcastRow.VideoTitle = channelInfo.Title
		podcastRow.Producer = channelInfo.CopyrightNotice
		podcastRow.Description = channelInfo.Description
		podcastRow.ObjectTypeID = 6 '  CvObjectTypeID.Podcast
		podcastRow.Publisher = channelInfo.Publisher
		podcastRow.SourceURL = channelInfo.URL
		podcastRow.PermissionValue = categoryInfo.PermissionValue

		podcastRow.Duration = String.Empty
		podcastRow.ProdYear = String.Empty
		podcastRow.ItemCode = String.Empty
		podcastRow.GradeLevel = String.Empty
		podcastRow.LocationRef = 0
		podcastRow.IntendedAudienceValue = 0
		podcastRow.AudienceRatingID = 7
		podcastRow.CopyrightNotice = String.Empty
		podcastRow.Exportable = 0

		dsLib.CV_Videos.AddCV_VideosRow(podcastRow)
		dbConn.Update(dataSource, "CV_Videos")

		Return podcastRow.ID
	End Function

	''' <summary>
	''' Downloads the channel's RSS feed with a 10-second timeout and the current proxy. Setting
	''' XmlResolver to Nothing stops the document from fetching external resources while loading.
	''' Each enclosure inside a titled //channel/item becomes one episode. An episode whose URL
	''' matches a loaded row for recordID is built from that row and keeps its ID; otherwise it is
	''' built from the feed with ID 0.
	''' </summary>
	Private Function GetChannelEpisodeList(Of TEPISODE As {IEpisodeInfo, New})(ByVal dsLib As FenviNor.ElvaRiaVideo, ByVal recordID As Integer, ByVal permissionValue As Integer, ByVal channelInfo As IChannelInfo) As List(Of TEPISODE)
		Dim request As HttpWebRequest = Nothing
		request = DirectCast(WebRequest.Create(channelInfo.URL), HttpWebRequest)
		request.Timeout = 10000
		request.AllowAutoRedirect = True
        request.UserAgent = CvPodcastInfo.HttpUserAgentString

        request.Proxy = GetCurrentProxy()
        Dim feedDocument As New XmlDocument()
        feedDocument.XmlResolver = Nothing
		Using response = request.GetResponse()
			feedDocument.Load(response.GetResponseStream())
		End Using

		Dim resultList As New List(Of TEPISODE)

		For Each node As XmlNode In feedDocument.SelectNodes("//channel/item")
			Dim episodeURL As String = Nothing
			Dim episodeDescription As String = Nothing
			Dim episodePublishedDate As String = Nothing
			Dim titleNode As XmlNode = node.SelectSingleNode("title")
			Dim episodeTitle As String = Nothing
			Dim descriptionNode As XmlNode
			Dim episodePubDateNode As XmlNode
			' Items without a title are skipped completely, even if they have enclosures.
			If titleNode IsNot Nothing Then
				episodeTitle = titleNode.InnerText
				descriptionNode = node.SelectSingleNode("description")
				If descriptionNode IsNot Nothing Then
					episodeDescription = descriptionNode.InnerText
				End If
				episodePubDateNode = node.SelectSingleNode("pubDate")
				If episodePubDateNode IsNot Nothing Then
					episodePublishedDate = episodePubDateNode.InnerText
				End If
				' An item with several enclosures yields several episodes that share the same
				' title, description and date.
				For j As Integer = 0 To node.ChildNodes.Count - 1
					If node.ChildNodes(j).Name = "enclosure" Then
						Try
                            Dim episodeInfo As TEPISODE
                            episodeInfo = Nothing
							' An enclosure with no url attribute throws here; the Catch logs it
							' and skips only that enclosure.
							episodeURL = node.ChildNodes.Item(j).Attributes.GetNamedItem("url").Value

							Dim episodeRow = dsLib.CV_PodcastEpisodes.Where(Function(row) row.VideoID = recordID AndAlso String.Compare(row.SourceURL, episodeURL, True) = 0).FirstOrDefault()

							If episodeRow Is Nothing Then
                                episodeInfo = New TEPISODE()
                                episodeInfo.Description = episodeDescription
                                episodeInfo.PublishedDate = episodePublishedDate
                                episodeInfo.Title = episodeTitle
                                episodeInfo.URL = episodeURL
                            Else
                                episodeInfo = GetEpisodeInfo(Of TEPISODE)(episodeRow)
                            End If

                            resultList.Add(episodeInfo)
						Catch ex As Exception
							Console.WriteLine(ex.ToString())
						End Try
					End If
				Next
			End If

		Next

		Return resultList
	End Function

End Class

' Builds a VideoLinkDetails table in a caller's DataSet, listing for each qualifying video in
' CV_Videos a home URL and embed link plus a wireless player URL and embed script. Fill creates or
' reuses the table and hands it to FillLinkData. FillLinkData reads videos either through the
' connection given to one constructor or through the LibraryDataSource given to the other. It
' needs a cache server address from GetCacheHostServerAddress before it writes any row. Failures
' are logged to the console and end the work early without reaching the caller, except
' ThreadAbortException, which is rethrown.
Imports System.Data.OleDb
Imports ElvaRia.Data.Local
Imports System.Management
Imports System.Data.Common
Imports System.Runtime.Remoting.Messaging

Imports ElvaRia.Upload.Components
Imports System.IO.Compression
Imports System.Net

Class CvVideoDetailsAdapter
    Implements IDisposable

    Private Const HOME_KEY_NAME As String = "SOFTWARE\ElvaRia\ElvaRia Home"
    Private Const CVDB_VIDEO_TABLE_NAME As String = "CV_Videos"
#Region "Protected Columns"
    Private Const CVDB_VIDEO_COL_ID As String = "ID"
    Private Const CVDB_VIDEO_COL_HOME_STATUS As String = "HomeStatus"
    Private Const CVDB_VIDEO_COL_URL As String = "HomeURL"
    Private Const CVDB_VIDEO_COL_EMBEDDED_LINK As String = "HomeEmbeddedLink"
#End Region
    Private Const TABLE_NAME As String = "VideoLinkDetails"
#Region "Column Names"
    Private Const COL_ID_NAME As String = "ID"

    Private Const COL_HOME_URL_NAME As String = "HomeUrl"
    Private Const COL_HOME_EMBEDDED_LINK_NAME As String = "HomeEmbeddedLink"
    Private Const COL_WIRELESS_URL_NAME As String = "WirelessUrl"
    Private Const COL_WIRELESS_EMBEDDED_LINK_NAME As String = "WirelessEmbeddedLink"
#End Region

    Private Shared strLocalHomeSiteV1 As String = ElvaRia.Resources.LocalWebSite

    Shared Sub New()
        strLocalHomeSiteV1 = strLocalHomeSiteV1.Replace("www.", "home.")
    End Sub

    Private blDisposed As Boolean = False
    Private hdlCntDbConn As OleDbConnection = Nothing

    Private datasource As LibraryDataSource


    Private Sub New()
    End Sub

    Public Sub New(ByVal lpHdlDbConn As OleDbConnection)

        Me.New()
        hdlCntDbConn = lpHdlDbConn
    End Sub

    Public Sub New(ByVal existingDatasource As LibraryDataSource)

        Me.New()
        Me.datasource = existingDatasource
    End Sub

    ''' <summary>
    ''' Only drops the references; the connection is never closed here, so whoever passed it in
    ''' still owns it and must close it.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not blDisposed Then
            hdlCntDbConn = Nothing
            datasource = Nothing
        End If
        blDisposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Sub Fill(ByVal destDsLib As DataSet)
        Dim hdlDtLinkDetails As DataTable = Nothing


        Try
            ' A Nothing DataSet, or a Nothing table further down, ends the call silently and
            ' leaves the DataSet as it was.
            If destDsLib Is Nothing Then
                Exit Sub
            End If

            'add table to the dataset
            hdlDtLinkDetails = CreateVideoLinkDetailsTable(destDsLib)
            If hdlDtLinkDetails Is Nothing Then
                Exit Sub
            End If
            FillLinkData(hdlDtLinkDetails)
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            Exit Sub
        End Try
    End Sub

    Private Function CreateVideoLinkDetailsTable(ByVal lpHdlDsLib As DataSet) As DataTable
        Dim retDt As DataTable = Nothing

        ' An existing VideoLinkDetails table is reused as is, so calling Fill twice on the same
        ' DataSet appends a second set of rows.
        If lpHdlDsLib.Tables.Contains(TABLE_NAME) Then
            retDt = lpHdlDsLib.Tables(TABLE_NAME)

        Else
            retDt = lpHdlDsLib.Tables.Add(TABLE_NAME)
            ' Columns added by name only are String columns, and FillLinkData writes the video ID
            ' as text to match.
            retDt.Columns.Add(COL_ID_NAME)

            retDt.Columns.Add(COL_HOME_URL_NAME)
            retDt.Columns.Add(COL_HOME_EMBEDDED_LINK_NAME)
            retDt.Columns.Add(COL_WIRELESS_URL_NAME)
            retDt.Columns.Add(COL_WIRELESS_EMBEDDED_LINK_NAME)

            ' AcceptChanges here runs on the whole DataSet, so pending edits in the caller's other
            ' tables are committed too.
            lpHdlDsLib.AcceptChanges()
        End If

        Return retDt

    End Function

    Private Sub FillLinkData(ByVal lpHdlDtDetails As DataTable)
        Dim strCacheServerAddress As String = Nothing
        Dim hdlDsDbData As DataSet = Nothing
        Dim hdlDtVideos As DataTable = Nothing

        Try
            ' The connection constructor leaves datasource Nothing and uses the local query. The
            ' data source constructor leaves the connection Nothing and reads through
            ' LibraryDataSourceGetData.
            If datasource Is Nothing Then
                hdlDsDbData = GetVideosWithLink()
            Else
                hdlDsDbData = Data.LibraryDataSourceGetData.GetVideosWithLink(Me.datasource)
            End If


            If hdlDsDbData Is Nothing Then
                Exit Sub
            End If
            If Not hdlDsDbData.Tables.Contains(CVDB_VIDEO_TABLE_NAME) Then
                Exit Sub
            End If
            strCacheServerAddress = GetCacheHostServerAddress()

            ' Without a cache server address, no rows are written at all, even for videos that
            ' would only have home links.
            If strCacheServerAddress.Length = 0 Then
                Exit Sub
            End If

            hdlDtVideos = hdlDsDbData.Tables(CVDB_VIDEO_TABLE_NAME)
            For Each hdlDr As DataRow In hdlDtVideos.Rows
                Dim intVideoID As Integer = 0
                Dim intHomeStatus As Integer = 0
                Dim strHomeUrl As String = String.Empty
                Dim strHomeEmbeddedLink As String = String.Empty
                Dim strWirelessUrl As String = String.Empty
                Dim strWirelessEmbeddedLink As String = String.Empty
                Dim hdlDr2 As DataRow = Nothing

                Try
                    If Integer.TryParse(hdlDr("ID").ToString(), intVideoID) AndAlso
                        Integer.TryParse(hdlDr(CVDB_VIDEO_COL_HOME_STATUS).ToString(), intHomeStatus) Then
                        ' A row gets home links only when HomeStatus shares a set bit with the
                        ' Uploaded flag.
                        If (intHomeStatus And FenviNor.CvDbConstants.HomeStatus.Uploaded) > 0 Then
                            strHomeUrl = hdlDr(CVDB_VIDEO_COL_URL).ToString()
                            strHomeEmbeddedLink = hdlDr(COL_HOME_EMBEDDED_LINK_NAME).ToString()
                        End If
                        'Wireless enabled
                        'We enable all video chapter
                        If ElvaRia.Settings.Default.EnableWirelessGenerator AndAlso ((intHomeStatus And &HFFFFFFFF) <> 0) Then
                            strWirelessUrl = String.Format("http://{0}:9053/Player.htm?{1}", strCacheServerAddress, intVideoID)
                            strWirelessEmbeddedLink = String.Format("<script src=""http://{0}:9053/e.js?{1}""></script>", strCacheServerAddress, intVideoID)

                        End If

                        ' A details row is added only when at least one pair is complete: home URL
                        ' with home embed, or wireless URL with wireless embed. A row with only
                        ' one half of each pair is skipped.
                        If (Not String.IsNullOrEmpty(strHomeUrl) AndAlso Not String.IsNullOrEmpty(strHomeEmbeddedLink)) OrElse
                           (Not String.IsNullOrEmpty(strWirelessUrl) AndAlso Not String.IsNullOrEmpty(strWirelessEmbeddedLink)) Then
                            hdlDr2 = lpHdlDtDetails.NewRow()
                            hdlDr2("ID") = intVideoID.ToString
                            hdlDr2(COL_HOME_URL_NAME) = FormatHomeLinkToV1Compatible(strHomeUrl)
                            hdlDr2(COL_HOME_EMBEDDED_LINK_NAME) = strHomeEmbeddedLink
                            hdlDr2(COL_WIRELESS_URL_NAME) = strWirelessUrl
                            hdlDr2(COL_WIRELESS_EMBEDDED_LINK_NAME) = strWirelessEmbeddedLink
                            lpHdlDtDetails.Rows.Add(hdlDr2)
                        End If
                    End If
                Catch ex As System.Threading.ThreadAbortException
                    Throw ex
                Catch ex As Exception
                    Console.WriteLine(ex.ToString())
                    ' A failing row is logged and skipped, and rows already added stay in the
                    ' table.
                    Continue For 'Ignore the bad record
                End Try
            Next

            ' Marks the new rows as unchanged, so the caller sees them as loaded data and not as
            ' pending inserts.
            lpHdlDtDetails.AcceptChanges()
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            Exit Sub
        Finally
            ' The source DataSet is disposed on every path, including when it came from the
            ' library data source.
            If hdlDsDbData IsNot Nothing Then
                hdlDsDbData.Dispose()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Runs against the connection from the constructor. The data adapter opens that connection for
    ''' the query if it is closed and leaves it closed afterwards. Each (HomeStatus \ flag) MOD 2 =
    ''' 1 term tests one flag in Jet SQL by integer division: for a flag of 4, HomeStatus 6 gives 1
    ''' and passes, while 3 gives 0 and fails. With the wireless generator on, cached videos qualify
    ''' as well as videos that are both synchronized and uploaded.
    ''' </summary>
    Private Function GetVideosWithLink() As DataSet
        Dim strSql As String = Nothing
        Dim hdlDsDbData As DataSet = Nothing
        Dim hdlCmd As OleDbCommand = Nothing
        Dim hdlAdapter As OleDbDataAdapter = Nothing

        Try
            If ElvaRia.Settings.Default.EnableWirelessGenerator Then
                strSql = String.Format("SELECT * FROM CV_Videos WHERE ObjectTypeID=1 AND (((HomeStatus \ {0}) MOD 2 = 1 AND (HomeStatus \ {1}) MOD 2 = 1) OR (HomeStatus \ {2}) MOD 2 = 1) ", CInt(FenviNor.CvDbConstants.HomeStatus.Synchronized), CInt(FenviNor.CvDbConstants.HomeStatus.Uploaded), CInt(FenviNor.CvDbConstants.HomeStatus.Cached))
            Else
                strSql = String.Format("SELECT * FROM CV_Videos WHERE ObjectTypeID=1 AND (HomeStatus \ {0}) MOD 2 = 1 AND (HomeStatus \ {1}) MOD 2 = 1 ", CInt(FenviNor.CvDbConstants.HomeStatus.Synchronized), CInt(FenviNor.CvDbConstants.HomeStatus.Uploaded))
            End If


            hdlDsDbData = New DataSet()
            hdlCmd = New OleDbCommand(strSql, hdlCntDbConn)
            hdlCmd.CommandTimeout = 30
            hdlAdapter = New OleDbDataAdapter()
            hdlAdapter.SelectCommand = hdlCmd
            hdlAdapter.Fill(hdlDsDbData, CVDB_VIDEO_TABLE_NAME)

            Return hdlDsDbData
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            ' Returning Nothing makes FillLinkData exit without adding rows.
            Return Nothing
        Finally
            If hdlAdapter IsNot Nothing Then
                hdlAdapter.Dispose()
            End If
            If hdlCmd IsNot Nothing Then
                hdlCmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Prefers the default cache server stored by CacheServerInfoManager. When none is stored, it
    ''' uses the local machine's DNS host name and saves it as the new default, so later calls
    ''' return that name directly. Any error other than a thread abort yields an empty string, which
    ''' FillLinkData treats as having no server.
    ''' </summary>
    Public Function GetCacheHostServerAddress() As String
        Dim strAddress As String = String.Empty


        Try
            'Use the first found address
            Using cacheManager As New ElvaRia.Upload.Components.Controller.Configuration.CacheServerInfoManager
                strAddress = cacheManager.GetDefaultCacheServerAddress()
                If String.IsNullOrEmpty(strAddress) Then
                    strAddress = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName()).HostName
                    If Not String.IsNullOrEmpty(strAddress) Then
                        cacheManager.SetDefaultCacheServerAddress(strAddress)
                    End If
                End If
            End Using
            Return strAddress
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Appends a v1 parameter holding the rewritten local site to the home link. On an error, the
    ''' link is returned unchanged.
    ''' </summary>
    Private Function FormatHomeLinkToV1Compatible(ByVal lpStrOldLink As String) As String
        Try
            Return String.Format("{0}&v1={1}", lpStrOldLink, strLocalHomeSiteV1)
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            Return lpStrOldLink
        End Try
    End Function

End Class

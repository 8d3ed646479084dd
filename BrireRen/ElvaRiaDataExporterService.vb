' Builds an XML feed of the publisher database's catalogue and rewrites it once per calendar day.
' Start reads the registry settings, blocks until the database opens, runs one export and then
' starts an hourly timer. Each time the timer fires, the handler exports again only if the date
' has changed since the last run, and it rereads the registry first. ExportXMLData reads CV_Videos
' over one OleDb connection and sorts each row into the Video, Audio, ImageCollection or
' LearningObject table by ObjectTypeID. It builds each Subject from the CV_Categories parent chain
' and writes the whole DataSet to xmlExportDataPath.
Imports Microsoft.Win32
Imports System
Imports System.Data.OleDb
Imports RenvoVelHelper
Imports System.Timers

''' <summary>
''' Call Start once after construction. A value given to DataXmlPath before Start, or between
''' exports, is replaced, because both Start and each daily run rebuild xmlExportDataPath from the
''' registry.
''' </summary>
Public Class ElvaRiaDataExporterService
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Fires every hour. The Elapsed handler does the once-per-day check, so the daily export
    ''' begins within about an hour after the date changes.
    ''' </summary>
    Friend WithEvents scheduleExportTimer As System.Timers.Timer

    ''' <summary>
    ''' Registry FeedXML value kept as text. "0" turns the export off; any other text turns it on.
    ''' It keeps its previous value when the registry key cannot be read.
    ''' </summary>
    Private isExportXML As String = "0"
    ''' <summary>
    ''' Full path of the output file, built by ObtainCustomConfigFromRegistry from a folder name
    ''' plus the fixed file name ElvaRiaDataFeed.xml.
    ''' </summary>
    Private xmlExportDataPath As String
    ''' <summary>
    ''' Prefix for every WebStartURL cell, always ending in "/" once ObtainCustomConfigFromRegistry
    ''' has run. Each export appends a query such as "?videoid=" and the row ID.
    ''' </summary>
    Private baseWebStartURL As String

    ''' <summary>
    ''' Filled in by Start from PathUtil.DatabaseFilePath and used here only in the startup log.
    ''' </summary>
    Public RenvoVelServerDatabasePath As String

    ''' <summary>
    ''' Time of the last export attempt. The timer handler compares only its date part with today's,
    ''' so a failed export still counts for that day.
    ''' </summary>
    Private lastDayXMLExported As DateTime
    Private cn As OleDbConnection
    Private cmd As OleDbCommand

    ''' <summary>
    ''' Template for WirelessHtmlURL, where {0} takes cacheServerIp and {1} takes the row's ID; the
    ''' embedded template below has the same two slots.
    ''' </summary>
    Dim cacheServerFormat As String = "http://{0}:9053/Player.htm?{1}"
    Dim cacheServerEmbeddedFormat As String = "<script src=""http://{0}:9053/e.js?{1}""></script>"
    ''' <summary>
    ''' Host used in both cache templates. It stays the loopback address unless
    ''' ObtainCacheServerDetailsFromRegistry resolves a network card.
    ''' </summary>
    Private cacheServerIp As String = "127.0.0.1"

    ''' <summary>
    ''' Minutes to wait between database connection attempts in Start.
    ''' </summary>
    Private Const RETRY_INTERVAL_TIME As Integer = 5

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.scheduleExportTimer = New System.Timers.Timer()
        '
        'scheduleExportTimer
        '
        Me.scheduleExportTimer.Enabled = True
        Me.scheduleExportTimer.Interval = 60 * 60 * 1000 'every hour
    End Sub

    ''' <summary>
    ''' Runs on the caller's thread and does not return until the database opens, so a long outage
    ''' keeps the caller waiting in the loop below. Registry settings are read before the first
    ''' export because ExportXMLData depends on isExportXML, xmlExportDataPath and baseWebStartURL.
    ''' </summary>
    Public Sub Start()
        ServerLog.Log("Starting ElvaRia Data Feeder Service...")
        RenvoVelServerDatabasePath = PathUtil.DatabaseFilePath
        ServerLog.Log("Data Feeder Service has retrieved the ElvaRia Publisher Database at " & RenvoVelServerDatabasePath)
        ObtainCustomConfigFromRegistry()
        ObtainCacheServerDetailsFromRegistry()

        ' Each pass opens a new test connection. After a failure it sleeps RETRY_INTERVAL_TIME
        ' minutes, 5 * 60 * 1000 = 300000 ms, and tries again without limit.
        Dim allOk As Boolean = False
        While (allOk = False)
            allOk = TestDatabaseConnection()
            If (allOk = False) Then
                ServerLog.Log(Nothing, String.Format("Data Feeder Service is unable to establish a connection to the ElvaRia Publisher database and is attempting to connect to it in {0} minutes...", RETRY_INTERVAL_TIME))
                Threading.Thread.Sleep(RETRY_INTERVAL_TIME * 60 * 1000)
            End If
        End While

        Try
            ' The first export runs right away instead of waiting for the timer. Any failure is
            ' only logged, so startup goes on.
            ExportXMLData()
        Catch ex As Exception
            ServerLog.Log("Error code {BE39E677-0447-47EA-B3C8-92DE19BCD49C}: " & ex.ToString)
        End Try

        ' Set after the startup export so that the timer does not export a second time today.
        lastDayXMLExported = DateTime.Now
        scheduleExportTimer.Start()
        ServerLog.Log("ElvaRia Data Feeder Service successfully started")
    End Sub

    ''' <summary>
    ''' Tests the database connection and returns True if the connection can be established, False if it cannot.
    ''' </summary>
    ''' <returns> True if the database connection can be established, False if not.</returns>
    Private Function TestDatabaseConnection() As Boolean
        Dim _allOk As Boolean = False

        Dim _databaseConnection As Database = Nothing
        Dim _oleDbConnect As OleDbConnection = Nothing

        Try
            _databaseConnection = New Database
            _oleDbConnect = _databaseConnection.GetConnection()

            ' The connection counts as usable only when both objects exist and OpenWithCheck
            ' returns True. In every case the Finally block closes what was opened.
            If (_databaseConnection IsNot Nothing) AndAlso (_oleDbConnect IsNot Nothing) AndAlso (_databaseConnection.OpenWithCheck(_oleDbConnect) = True) Then
                _allOk = True
            End If
        Catch ex As Exception
            ServerLog.Log(String.Format("Error occurred while testing the database connetion: {0}", ex.ToString))
        Finally
            ' GetConnection gives Nothing while the database file is missing.
            If _oleDbConnect IsNot Nothing Then _oleDbConnect.Close()
            _oleDbConnect = Nothing
            _databaseConnection = Nothing
        End Try

        Return _allOk

    End Function

    ''' <summary>
    ''' Picks the host for the wireless cache URLs. The registry value NIC is an index into the list
    ''' from SyncServer.GetInterNetworkAddressList, and 0 is used when NIC is not set.
    ''' </summary>
    Private Sub ObtainCacheServerDetailsFromRegistry()
        Try
            ' Reset first so that a failed lookup, such as a bad index or a non-numeric NIC value,
            ' leaves the loopback address and not the one from an earlier call.
            cacheServerIp = "127.0.0.1"
            Dim networkId As System.Net.IPAddress = SyncServer.GetInterNetworkAddressList()(CInt(RegistryUtil.GetRegistryValue("NIC", "0")))
            cacheServerIp = networkId.ToString()
        Catch ex As Exception
            ServerLog.Log("Error code {26D5862C-6AA2-4271-8CD6-961B77113719}: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the feed switch, output folder and WebStart base URL. A value that cannot be read gets
    ''' a fallback instead of stopping the service. This method is called again before every daily
    ''' export, so registry changes apply without a restart.
    ''' </summary>
    Private Sub ObtainCustomConfigFromRegistry()

        ElvaRia.Resources.InitializeCultureInfo(False)

        Dim key As RegistryKey
        Try
            ' OpenSubKey returns Nothing for a missing key instead of throwing. In that case the
            ' GetValue calls below fail and their Catch blocks use the fallbacks, while
            ' isExportXML keeps its current value.
            key = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library", False)
        Catch ex As Exception
            ServerLog.Log("Error code {5B1BC8FC-DB4C-4BA9-86C7-86CEF7712F63}: " & ex.ToString)
            Exit Sub
        End Try

        Try
            ' Defaults to the application's base directory when FeedXMLPath is absent.
            xmlExportDataPath = CStr(key.GetValue("FeedXMLPath", AppDomain.CurrentDomain.BaseDirectory.ToString))
            ' FeedXMLPath names a folder, and the file name is appended. For example, "D:\Feeds"
            ' becomes "D:\Feeds\ElvaRiaDataFeed.xml".
            If (xmlExportDataPath.EndsWith("\")) Then
                xmlExportDataPath = xmlExportDataPath & "ElvaRiaDataFeed.xml"
            Else
                xmlExportDataPath = xmlExportDataPath & "\ElvaRiaDataFeed.xml"
            End If
            isExportXML = CStr(key.GetValue("FeedXML", "0"))
        Catch ex As Exception
            ' Runs when the key or a value cannot be read. The output then goes to the application
            ' folder.
            xmlExportDataPath = AppDomain.CurrentDomain.BaseDirectory.ToString + "\ElvaRiaDataFeed.xml"
        End Try

        Try
            ' Falls back to ElvaRia.Resources.LinkStart when the value is absent, and to the
            ' hard-coded address when the key itself cannot be read.
            baseWebStartURL = CStr(key.GetValue("WebStartURL", ElvaRia.Resources.LinkStart))
        Catch ex As Exception
            baseWebStartURL = "http://www.vendor.example/LinkStart/"
        End Try

        ' TrimEnd is used only for the test. For example, "LinkStart" becomes "LinkStart/", while
        ' "LinkStart/ " is left as it is, trailing space included.
        If Not (baseWebStartURL.TrimEnd.EndsWith("/")) Then
            baseWebStartURL = baseWebStartURL + "/"
        End If

    End Sub

    ''' <summary>
    ''' Export Server Database into one XML file
    ''' </summary>
    ''' <returns>True if the XML data has been exported properly, False if it has not been exported</returns>
    Private Function ExportXMLData() As Boolean
        ' Checked on every call, so the registry switch can stop or resume the daily export
        ' without restarting the service.
        If (Me.isExportXML = "0") Then
            ServerLog.Log("XML Export is disabled for Data Feeder Service.")
            Return False
        End If

        ' This local cn hides the class field of the same name. Only this connection is opened
        ' here, used for every query in the export and closed in Finally.
        Dim cn As OleDbConnection = Nothing

        Try
            ServerLog.Log("Exporting XML data feed to " & xmlExportDataPath)

            Dim renvoVelServer As New DataSet
            renvoVelServer.DataSetName = "RenvoVelServer"

            ' Row cells below are set by position, so the column order is part of the code's
            ' logic: 0 VideoID, 1 VideoTitle, 2 Publisher, 3 Date, 4 WebStartURL, 5 Description, 6
            ' Subject, 7 ID, 8 Title, 9 GlobalID, 10 Duration, 11 Subtitles, 12 to 15 the Home and
            ' Wireless URLs. Inserting a column shifts every later index.
            Dim dtVideo As New DataTable
            dtVideo.TableName = "Video"
            renvoVelServer.Tables.Add(dtVideo)
            dtVideo.Columns.Add("VideoID")
            dtVideo.Columns.Add("VideoTitle")
            dtVideo.Columns.Add("Publisher")
            dtVideo.Columns.Add("Date")
            dtVideo.Columns.Add("WebStartURL")
            dtVideo.Columns.Add("Description")
            dtVideo.Columns.Add("Subject")
            dtVideo.Columns.Add("ID")
            dtVideo.Columns.Add("Title")
            dtVideo.Columns.Add("GlobalID")
            dtVideo.Columns.Add("Duration")
            dtVideo.Columns.Add("Subtitles")
            dtVideo.Columns.Add("HomeHtmlURL")
            dtVideo.Columns.Add("HomeEmbeddedURL")
            dtVideo.Columns.Add("WirelessHtmlURL")
            dtVideo.Columns.Add("WirelessEmbeddedURL")

            Dim dtAudio As New DataTable
            dtAudio.TableName = "Audio"
            renvoVelServer.Tables.Add(dtAudio)

            ' The Audio, LearningObject and ImageCollection tables share one seven-column layout:
            ' 0 ID, 1 Title, 2 Publisher, 3 Date, 4 WebStartURL, 5 Description, 6 Subject.
            dtAudio.Columns.Add("ID")
            dtAudio.Columns.Add("Title")
            dtAudio.Columns.Add("Publisher")
            dtAudio.Columns.Add("Date")
            dtAudio.Columns.Add("WebStartURL")
            dtAudio.Columns.Add("Description")
            dtAudio.Columns.Add("Subject")

            Dim dtLearningObject As New DataTable
            dtLearningObject.TableName = "LearningObject"
            renvoVelServer.Tables.Add(dtLearningObject)

            dtLearningObject.Columns.Add("ID")
            dtLearningObject.Columns.Add("Title")
            dtLearningObject.Columns.Add("Publisher")
            dtLearningObject.Columns.Add("Date")
            dtLearningObject.Columns.Add("WebStartURL")
            dtLearningObject.Columns.Add("Description")
            dtLearningObject.Columns.Add("Subject")

            Dim dtImageCollection As New DataTable
            dtImageCollection.TableName = "ImageCollection"
            renvoVelServer.Tables.Add(dtImageCollection)

            dtImageCollection.Columns.Add("ID")
            dtImageCollection.Columns.Add("Title")
            dtImageCollection.Columns.Add("Publisher")
            dtImageCollection.Columns.Add("Date")
            dtImageCollection.Columns.Add("WebStartURL")
            dtImageCollection.Columns.Add("Description")
            dtImageCollection.Columns.Add("Subject")

            Dim RenvoVelServerDb As New Database
            cn = RenvoVelServerDb.GetConnection()
            ' If this Open fails, no table is filled, the outer Catch logs the error and the
            ' function returns False without writing the file.
            cn.Open()

            Dim VideosQuery As String = "SELECT * FROM CV_Videos ORDER BY VideoTitle;"
            Dim VideosTable As New DataTable
            Dim VideosDataSet As New DataSet
            VideosDataSet.Tables.Add(VideosTable)
            Dim objCmd As New OleDbCommand(VideosQuery, cn)
            objCmd.CommandTimeout = 30
            Dim oDataAdapter As New OleDbDataAdapter
            oDataAdapter.SelectCommand = objCmd
            oDataAdapter.Fill(VideosDataSet, "Videos")

            ' A row that fails is logged by its own Catch and left out, and the loop moves on, so
            ' one bad record does not stop the feed.
            For Each dr As DataRow In VideosDataSet.Tables("Videos").Rows
                ' The column check gives the same answer for every row. Without ObjectTypeID,
                ' every row goes into Video with only cells 0 to 6 filled. With it, only type
                ' codes 1, 3, 4 and 5 are exported, and rows with any other code are skipped.
                If (Not VideosDataSet.Tables("Videos").Columns.Contains("ObjectTypeID")) Then
                    Try
                        Dim newRow As DataRow = dtVideo.NewRow
                        newRow(0) = dr("ID")
                        newRow(1) = dr("VideoTitle")
                        newRow(2) = dr("Producer")
                        newRow(3) = dr("ProdYear")
                        ' For example, ID 42 gives baseWebStartURL followed by "?videoid=42".
                        newRow(4) = baseWebStartURL + "?videoid=" & dr("ID")
                        newRow(5) = dr("Description")

                        ' A DBNull CategoryID cannot be converted to Integer, so the row goes to
                        ' the outer Catch and is left out. A CategoryID of 0 skips the category
                        ' walk and leaves Subject empty.
                        Dim catid As Integer = dr("CategoryID")
                        ' Walks up the category chain and puts each parent's title in front. For
                        ' example, category 7 "Cells" with ParentID 3 "Biology" with ParentID 0
                        ' gives "Cells" on the first pass, then "Biology - Cells", and the walk
                        ' stops.
                        While Not (catid = 0)
                            Dim catQuery As String = "SELECT * FROM CV_Categories WHERE ID = " + CStr(catid)

                            Dim objCmdCategories As New OleDbCommand(catQuery, cn)
                            objCmdCategories.CommandTimeout = 30

                            Dim dsCategories As New DataSet
                            Dim oDataAdapterCategories As New OleDbDataAdapter
                            oDataAdapterCategories.SelectCommand = objCmdCategories
                            oDataAdapterCategories.Fill(dsCategories, "Categories")
                            Try
                                ' If no category has this ID, Rows(0) throws and catid becomes 0.
                                ' The title lookup just below then throws as well, so the whole
                                ' row is left out.
                                catid = dsCategories.Tables("Categories").Rows(0).Item("ParentID")
                            Catch ex As Exception
                                ServerLog.Log("Error code {B4C3521A-7154-4D61-B023-E98A1DFB4184}: " & ex.ToString)
                                catid = 0
                            End Try

                            If (newRow(6).ToString = "") Then
                                newRow(6) = dsCategories.Tables("Categories").Rows(0).Item("CategoryTitle").ToString()
                            Else
                                newRow(6) = dsCategories.Tables("Categories").Rows(0).Item("CategoryTitle").ToString() & " - " & newRow(6).ToString()
                            End If
                        End While

                        dtVideo.Rows.Add(newRow)
                    Catch ex As Exception
                        ServerLog.Log("Error code {D8D430E2-2F24-4A6E-A10B-43881B131F42}: " & ex.ToString)
                    End Try

                ElseIf (dr.Item("ObjectTypeID").ToString = "1") Then
                    ' If Video , Add to Video Table

                    Try
                        ' Typed video rows fill all sixteen columns; 7 and 8 repeat the ID and
                        ' title from 0 and 1.
                        Dim newRow As DataRow = dtVideo.NewRow
                        newRow(0) = dr("ID")
                        newRow(1) = dr("VideoTitle")
                        newRow(2) = dr("Producer")
                        newRow(3) = dr("ProdYear")
                        newRow(4) = baseWebStartURL + "?videoid=" & dr("ID")
                        newRow(5) = dr("Description")
                        newRow(7) = dr("ID")
                        newRow(8) = dr("VideoTitle")

                        Try
                            ' Columns missing from CV_Videos throw on access, so each Try stores
                            ' an empty string instead of losing the row.
                            newRow(12) = dr("HomeURL")
                        Catch
                            newRow(12) = ""
                        End Try

                        Try
                            newRow(13) = dr("HomeEmbeddedLink")
                        Catch
                            newRow(13) = ""
                        End Try

                        Dim canViewWireless As Boolean = False
                        ' The wireless URLs are produced only when the generator setting is on,
                        ' HomeStatus is not null and its Cached bit is set in the bit mask.
                        ' Otherwise cells 14 and 15 stay null, and WriteXml leaves those elements
                        ' out.
                        If ElvaRia.Settings.Default.EnableWirelessGenerator Then
                            If Not (dr("HomeStatus") Is DBNull.Value) Then
                                Try
                                    canViewWireless = ((dr("HomeStatus") And CInt(FenviNor.CvDbConstants.HomeStatus.Cached)) > 0)
                                Catch

                                End Try
                            End If
                        End If

                        If canViewWireless Then
                            Try
                                newRow(14) = String.Format(cacheServerFormat, cacheServerIp, dr("ID"))
                            Catch
                                newRow(14) = ""
                            End Try

                            Try
                                newRow(15) = String.Format(cacheServerEmbeddedFormat, cacheServerIp, dr("ID"))
                            Catch
                                newRow(15) = ""
                            End Try
                        End If

                        Dim catid As Integer = dr("CategoryID")
                        While Not (catid = 0)
                            Dim catQuery As String = "SELECT * FROM CV_Categories WHERE ID = " + CStr(catid)

                            Dim objCmdCategories As New OleDbCommand(catQuery, cn)
                            objCmdCategories.CommandTimeout = 30

                            Dim dsCategories As New DataSet
                            Dim oDataAdapterCategories As New OleDbDataAdapter
                            oDataAdapterCategories.SelectCommand = objCmdCategories
                            oDataAdapterCategories.Fill(dsCategories, "Categories")
                            Try
                                ' Unlike the other branches, this branch checks the row count, so
                                ' a missing category ends the walk quietly and keeps the Subject
                                ' built up to that point.
                                If dsCategories.Tables("Categories").Rows.Count > 0 Then
                                    catid = dsCategories.Tables("Categories").Rows(0).Item("ParentID")
                                Else
                                    catid = 0
                                End If
                            Catch ex As Exception
                                ServerLog.Log("Error code {53F1A31F-45A7-458A-AE5D-DF03D72ED81C}: " & ex.ToString)
                                catid = 0
                            End Try

                            If dsCategories.Tables("Categories").Rows.Count > 0 Then
                                If (newRow(6).ToString = "") Then
                                    newRow(6) = dsCategories.Tables("Categories").Rows(0).Item("CategoryTitle").ToString()
                                Else
                                    newRow(6) = dsCategories.Tables("Categories").Rows(0).Item("CategoryTitle").ToString() & " - " & newRow(6).ToString()
                                End If
                            End If
                        End While

                        ' GlobalID is written only when it is a positive number. Null, zero or
                        ' negative values leave cell 9 empty.
                        If Not (dr.Item("GlobalID") Is Nothing) AndAlso _
                            Not (Convert.IsDBNull(dr.Item("GlobalID"))) AndAlso _
                            Convert.ToInt64(dr.Item("GlobalID")) > 0 Then
                            newRow(9) = dr.Item("GlobalID")
                        End If

                        newRow(10) = dr("Duration")


                        Try
                            ' OleDb binds parameters by position, so the "?" takes the single
                            ' value added below; the name "@VideoID" has no effect on the binding.
                            Dim subtitleCmd As New OleDbCommand("SELECT SUM(SubtitleAvailable) As SubtitlesCount FROM CV_VideoChapters WHERE VideoID = ?", cn)
                            subtitleCmd.Parameters.AddWithValue("@VideoID", dr("ID"))
                            Dim subtitleObj As Object = subtitleCmd.ExecuteScalar()
                            ' SUM over no chapter rows gives DBNull. Cell 11 is then left empty,
                            ' not set to "0".
                            If (Not IsDBNull(subtitleObj)) Then
                                ' Turns the sum into a 0 or 1 flag. CInt(True) is -1 in VB, so a
                                ' sum of 3 gives True, then -1, then 1; a sum of 0 gives False,
                                ' then 0, then 0.
                                Dim subtitles As Integer = CInt((Convert.ToInt32(subtitleObj) > 0)) * -1
                                newRow(11) = subtitles.ToString()
                            End If
                        Catch ex As Exception
                            newRow(11) = "0"
                            ServerLog.Log("Error code {A1DB1277-6850-4F83-83A2-E6B1645D5AD6}: " & ex.ToString)
                        End Try

                        dtVideo.Rows.Add(newRow)
                    Catch ex As Exception
                        ServerLog.Log("Error code {42BA9663-6674-4BAC-AE0E-76D758126393}: " & ex.ToString)
                    End Try

                ElseIf (dr.Item("ObjectTypeID").ToString = "3") Then
                    'If Audio , add to Audio Table
                    Try
                        ' Audio rows fill cells 0 to 6 the same way as untyped videos, but link
                        ' with "?audioid=" and use the category walk that fails when a category is
                        ' missing.
                        Dim newRow As DataRow = dtAudio.NewRow
                        newRow(0) = dr("ID")
                        newRow(1) = dr("VideoTitle")
                        newRow(2) = dr("Producer")
                        newRow(3) = dr("ProdYear")
                        newRow(4) = baseWebStartURL + "?audioid=" & dr("ID")
                        newRow(5) = dr("Description")

                        Dim catid As Integer = dr("CategoryID")
                        While Not (catid = 0)
                            Dim catQuery As String = "SELECT * FROM CV_Categories WHERE ID = " + CStr(catid)

                            Dim objCmdCategories As New OleDbCommand(catQuery, cn)
                            objCmdCategories.CommandTimeout = 30

                            Dim dsCategories As New DataSet
                            Dim oDataAdapterCategories As New OleDbDataAdapter
                            oDataAdapterCategories.SelectCommand = objCmdCategories
                            oDataAdapterCategories.Fill(dsCategories, "Categories")
                            Try
                                catid = dsCategories.Tables("Categories").Rows(0).Item("ParentID")
                            Catch ex As Exception
                                ServerLog.Log("Error code {F7122D81-6E8A-4D0B-99D2-C21A1C4E0979}: " & ex.ToString)
                                catid = 0
                            End Try

                            If (newRow(6).ToString = "") Then
                                newRow(6) = dsCategories.Tables("Categories").Rows(0).Item("CategoryTitle").ToString()
                            Else
                                newRow(6) = dsCategories.Tables("Categories").Rows(0).Item("CategoryTitle").ToString() & " - " & newRow(6).ToString()
                            End If
                        End While

                        dtAudio.Rows.Add(newRow)
                    Catch ex As Exception
                        ServerLog.Log("Error code {30EF953B-AACC-4F70-9C43-D188142FFF94}: " & ex.ToString)
                    End Try

                ElseIf (dr.Item("ObjectTypeID").ToString = "4") Then
                    'if the item is image collection , add to Image Collection

                    Try
                        ' Image collections follow the Audio pattern with "?imagecollectionid=" in
                        ' the link.
                        Dim newRow As DataRow = dtImageCollection.NewRow
                        newRow(0) = dr("ID")
                        newRow(1) = dr("VideoTitle")
                        newRow(2) = dr("Producer")
                        newRow(3) = dr("ProdYear")
                        newRow(4) = baseWebStartURL + "?imagecollectionid=" & dr("ID")
                        newRow(5) = dr("Description")

                        Dim catid As Integer = dr("CategoryID")
                        While Not (catid = 0)
                            Dim catQuery As String = "SELECT * FROM CV_Categories WHERE ID = " + CStr(catid)

                            Dim objCmdCategories As New OleDbCommand(catQuery, cn)
                            objCmdCategories.CommandTimeout = 30

                            Dim dsCategories As New DataSet
                            Dim oDataAdapterCategories As New OleDbDataAdapter
                            oDataAdapterCategories.SelectCommand = objCmdCategories
                            oDataAdapterCategories.Fill(dsCategories, "Categories")
                            Try
                                catid = dsCategories.Tables("Categories").Rows(0).Item("ParentID")
                            Catch ex As Exception
                                ServerLog.Log("Error code {87D8B1DC-5825-4BFA-A18C-8228F476B2EE}: " & ex.ToString)
                                catid = 0
                            End Try

                            If (newRow(6).ToString = "") Then
                                newRow(6) = dsCategories.Tables("Categories").Rows(0).Item("CategoryTitle").ToString()
                            Else
                                newRow(6) = dsCategories.Tables("Categories").Rows(0).Item("CategoryTitle").ToString() & " - " & newRow(6).ToString()
                            End If
                        End While

                        dtImageCollection.Rows.Add(newRow)
                    Catch ex As Exception
                        ServerLog.Log("Error code {6E20155B-4E91-455A-97C4-4E6A81DE681B}:" & ex.ToString)
                    End Try

                ElseIf (dr.Item("ObjectTypeID").ToString = "5") Then
                    'If the item is Learning Object ,Add to Learning Obejct

                    Try
                        ' Learning objects follow the Audio pattern with "?learningobjectid=" in
                        ' the link.
                        Dim newRow As DataRow = dtLearningObject.NewRow
                        newRow(0) = dr("ID")
                        newRow(1) = dr("VideoTitle")
                        newRow(2) = dr("Producer")
                        newRow(3) = dr("ProdYear")
                        newRow(4) = baseWebStartURL + "?learningobjectid=" & dr("ID")
                        newRow(5) = dr("Description")

                        Dim catid As Integer = dr("CategoryID")
                        While Not (catid = 0)
                            Dim catQuery As String = "SELECT * FROM CV_Categories WHERE ID = " + CStr(catid)

                            Dim objCmdCategories As New OleDbCommand(catQuery, cn)
                            objCmdCategories.CommandTimeout = 30

                            Dim dsCategories As New DataSet
                            Dim oDataAdapterCategories As New OleDbDataAdapter
                            oDataAdapterCategories.SelectCommand = objCmdCategories
                            oDataAdapterCategories.Fill(dsCategories, "Categories")
                            Try
                                catid = dsCategories.Tables("Categories").Rows(0).Item("ParentID")
                            Catch ex As Exception
                                ServerLog.Log("Error code {737E33D4-38FB-4629-9BD1-14BB81F92C50}: " & ex.ToString)
                                catid = 0
                            End Try

                            If (newRow(6).ToString = "") Then
                                newRow(6) = dsCategories.Tables("Categories").Rows(0).Item("CategoryTitle").ToString()
                            Else
                                newRow(6) = dsCategories.Tables("Categories").Rows(0).Item("CategoryTitle").ToString() & " - " & newRow(6).ToString()
                            End If
                        End While

                        dtLearningObject.Rows.Add(newRow)
                    Catch ex As Exception
                        ServerLog.Log("Error code {687589D8-9A57-4EA6-B098-1C57D32CAF25}: " & ex.ToString)
                    End Try
                End If
            Next

            ' Resets attributes such as read-only so that WriteXml can overwrite the previous
            ' day's file.
            If System.IO.File.Exists(xmlExportDataPath) Then
                System.IO.File.SetAttributes(xmlExportDataPath, IO.FileAttributes.Normal)
            End If
            Try
                ' Replaces the whole file with all four tables under the RenvoVelServer root. A
                ' write failure returns False, and the Finally block still closes the connection.
                renvoVelServer.WriteXml(xmlExportDataPath)
            Catch ex As Exception
                ServerLog.Log("Error code {A6DF7474-6482-4687-80F7-A3DEA28A34E2}: " & ex.ToString)
                Return False
            End Try
            renvoVelServer = Nothing
            Return True

        Catch ex As Exception
            ServerLog.Log("Error code {1B61C104-CB85-48BF-B58B-5E200ED10168}: " & ex.ToString)
            Return False
        Finally
            ' Runs on every return path, including the early returns above, so the connection
            ' never stays open between daily runs.
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Handles the timer's Elapsed event, which System.Timers raises on a thread-pool thread. It
    ''' exports only when the date of lastDayXMLExported differs from today's.
    ''' </summary>
    Private Sub scheduleExportTimer_Tick(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles scheduleExportTimer.Elapsed
        ' For example, if the last run was at 23:30 on one day, a tick at 00:30 the next day
        ' exports, and ticks later that same day only log.
        If (lastDayXMLExported.Date <> DateTime.Now.Date) Then
            ServerLog.Log("Ready to commence ElvaRia data export for " & DateTime.Now.Date.ToLongDateString)
            ' Rereads the registry so that changes to the feed switch, folder or URL take effect.
            ' This also replaces any path set through DataXmlPath.
            Me.ObtainCustomConfigFromRegistry()
            ExportXMLData()
            ' Updated whether or not the export succeeded or was turned off, so a failed day is
            ' not retried until the next date.
            lastDayXMLExported = DateTime.Now
            ServerLog.Log("ElvaRia data export complete")
        Else
            ServerLog.Log("Export already completed today")
        End If
    End Sub
    ''' <summary>
    ''' Return the XML path for the data feeder
    ''' </summary>
    ''' <value>XML path for the data feeder</value>
    Public Property DataXmlPath As String
        Get
            Return xmlExportDataPath
        End Get
        Set(ByVal value As String)
            ' The stored path is used by the next export unless ObtainCustomConfigFromRegistry
            ' runs first, and the timer handler always calls it before exporting.
            xmlExportDataPath = value
        End Set
    End Property
End Class

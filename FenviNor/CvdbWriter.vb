' Adds, updates, refreshes and removes library records and their child rows (chapters, images,
' learning objects, podcast episodes, resources, series and tag maps) in the CV_ tables, using the
' inherited Database helpers. An add runs in a fixed order: the main CV_Videos row is inserted
' first and its new ID is written back into the package. Every later step keys its rows on that ID
' and copies the package's PermissionValue into them. Refresh methods fill in missing chapter
' times, checksums and sizes by copying files from BinaryDataPath to temp files and measuring
' them, and then derive an empty Duration from the chapter times. Removal deletes child rows
' before the CV_Videos row, because the series check reads SeriesID from that row. Two Shared
' flags cache whether the series and tag tables exist, and PrimaryKey is set before each insert
' whose generated ID is read back.
Imports System.IO
Imports FenviNor.ActionExtension
Imports FenviNor.Log

''' <summary>
''' Writes package records into the library tables. Most steps come in two overloads. One builds its
''' own ElvaRiaVideo dataset or SQL command per call; the other changes rows of a dataset the
''' caller passes in and saves them with Update.
''' </summary>
Public Class CvdbWriter : Inherits Database

#Region "Private Variables"
    ''' <summary>
    ''' Shared by all instances: it caches whether CV_Series has an ID column. The first series
    ''' update in the process checks this once, and every later call reuses the answer, including
    ''' calls from writers opened on another database path.
    ''' </summary>
    Private Shared seriesTableAvailable As Boolean?
    ''' <summary>
    ''' Shared cache of the tag table check, set by whichever tag update runs first. It is True only
    ''' when both CV_Tags and CV_TagMaps have an ID column, and later calls on any instance reuse
    ''' it.
    ''' </summary>
    Private Shared tagTableAvailable As Boolean?
    ''' <summary>
    ''' Root folder for binary files. Initialize sets it to empty, and otherwise it is set through
    ''' BinaryDataPath as a full path ending in a directory separator. Cover images, chapter files
    ''' and resources are located by appending a subfolder and an ID-based file name to it.
    ''' </summary>
    Private binaryDirPath As String
    ''' <summary>
    ''' Supplies the temp file names used by the refresh methods. It is created in Initialize and
    ''' disposed together with this writer.
    ''' </summary>
    Private ctrlTmpFiles As CvTempFileController
#End Region

#Region "Class Constructor/Destructor"

    Public Sub New()

        MyBase.New()
        ' Both constructors call Initialize after the base constructor, so binaryDirPath and the
        ' temp file controller exist before any method runs. The path overload only differs in the
        ' database path it hands to the base class.
        Initialize()

    End Sub

    Public Sub New(ByVal lpDbPath As String)

        MyBase.New(lpDbPath)
        Initialize()

    End Sub

    Public Overloads Sub Dispose()

        ' Standard dispose pattern: the Boolean overload does the work, and finalization is
        ' suppressed afterwards because nothing is left for a finalizer to release.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' The isDisposed check is read before the base call, so a second Dispose does not dispose
        ' the temp file controller again. The base Dispose runs on every call.
        If Not isDisposed AndAlso ctrlTmpFiles IsNot Nothing Then
            ctrlTmpFiles.Dispose()
        End If
        MyBase.Dispose(disposing)

    End Sub

    Private Sub Initialize()

        Me.binaryDirPath = String.Empty
        Me.ctrlTmpFiles = New CvTempFileController

    End Sub

#End Region

#Region "Write - Add Record to Library"

    ''' <summary>
    ''' Add Record into the video library
    ''' </summary>
    Public Sub AddRecordToLibrary(ByVal categoryId As Integer, _
                                  ByVal clkPkg As ClkPackage)

        ' InsertRecordDetails must run first. It writes the new CV_Videos ID into clkPkg.ID and
        ' settles clkPkg.PermissionValue, and every following step keys its rows on that ID and
        ' copies that permission.
        TryToDo(Sub() InsertRecordDetails(categoryId, clkPkg))
        TryToDo(Sub() UpdateNormalLicenseDetails(clkPkg.ID))
        ' Undefined and any other package type fall through to video chapters. This matches
        ' InsertRecordDetails, which stores an Undefined type as ObjectTypeID Video.
        TryToDo(Sub()
                    If clkPkg.Package_Type = ClkPackage.ObjectType.Audio Then
                        InsertAudioChapterDetails(clkPkg)
                    ElseIf clkPkg.Package_Type = ClkPackage.ObjectType.ImageCollection Then
                        InsertImageCollectionDetails(clkPkg)
                    ElseIf clkPkg.Package_Type = ClkPackage.ObjectType.LearningObject Then
                        InsertLearningObjectDetails(clkPkg)
                    ElseIf clkPkg.Package_Type = ClkPackage.ObjectType.PodcastEpisodes Then
                        InsertPodcastEpisodeDetails(clkPkg)
                    ElseIf clkPkg.Package_Type = ClkPackage.ObjectType.Video Then
                        InsertVideoChapterDetails(clkPkg)
                    Else
                        InsertVideoChapterDetails(clkPkg)
                    End If
                End Sub)
        TryToDo(Sub() InsertResourceDetails(clkPkg))
        ' The series and tag updates come last because they link rows to clkPkg.ID. The tag update
        ' also prunes clkPkg.Tags in place, dropping unnamed and duplicate tags.
        UpdateSeriesDetails(clkPkg)
        UpdateRecordTagDetails(clkPkg)

    End Sub

    ''' <summary>
    ''' Add Record into the video library - CVDB file
    ''' </summary>
    Public Sub AddRecordToLibrary(ByVal clkPkg As ClkPackage, _
                                  ByVal dsLib As ElvaRiaVideo)
        ' Unlike the category overload, this one takes the category from clkPkg.CategoryID and
        ' shares one dataset across every step. Rows saved by earlier steps stay in memory for
        ' later ones, such as the video row that the series and tag steps look up by ID.
        If clkPkg Is Nothing OrElse dsLib Is Nothing Then
            Throw New ArgumentException("clkPkg and dsLib must not be null.")
        End If

        ' Insert Record Main Details
        InsertRecordDetails(clkPkg, dsLib)

        ' Update Normal License
        UpdateNormalLicenseDetails(clkPkg, dsLib)

        ' Check the media/package type and insert type specific frame details
        If clkPkg.Package_Type = ClkPackage.ObjectType.Audio Then
            InsertAudioChapterDetails(clkPkg, dsLib)
        ElseIf clkPkg.Package_Type = ClkPackage.ObjectType.ImageCollection Then
            InsertImageCollectionDetails(clkPkg, dsLib)
        ElseIf clkPkg.Package_Type = ClkPackage.ObjectType.LearningObject Then
            InsertLearningObjectDetails(clkPkg, dsLib)
        ElseIf clkPkg.Package_Type = ClkPackage.ObjectType.PodcastEpisodes Then
            InsertPodcastEpisodeDetails(clkPkg, dsLib)
        ElseIf clkPkg.Package_Type = ClkPackage.ObjectType.Video Then
            ' There is no Else branch here, so an Undefined or unlisted type adds no type-specific
            ' rows at all, although its main row is still saved with ObjectTypeID Video.
            InsertVideoChapterDetails(clkPkg, dsLib)
        End If

        ' Insert Resource Main Details
        InsertResourceDetails(clkPkg, dsLib)

        ' Series & Tag object updates
        UpdateSeriesDetails(clkPkg, dsLib)
        ' Both steps work only on rows already present in dsLib. Tags and series that exist in the
        ' database but were never loaded into the dataset are not matched by name.
        UpdateRecordTagDetails(clkPkg, dsLib)

    End Sub

    ''' <summary>
    ''' Marked obsolete with the error flag, so any call to it fails to compile. Its body forces the
    ''' Video type for the add and then puts the caller's original type back on the package.
    ''' </summary>
    <Obsolete("This method is makred as obsolete. Please use AddRecordToLibrary instead.", True)> _
    Public Sub AddVideoToLibrary(ByVal categoryID As Integer, ByVal clkPkg As ClkPackage)

        Dim intPackageType As ClkPackage.ObjectType

        intPackageType = clkPkg.Package_Type
        ' Switching the type to Video makes AddRecordToLibrary store ObjectTypeID Video and insert
        ' video chapter rows, whatever the package held.
        clkPkg.Package_Type = ClkPackage.ObjectType.Video
        Me.AddRecordToLibrary(categoryID, clkPkg)
        clkPkg.Package_Type = intPackageType

    End Sub

#End Region

#Region "Remove - Delete Video from Library"

    ''' <summary>
    ''' Remove Video from the video library
    ''' </summary>
    ''' <param name="clkPkg">The video library record object</param>
    ''' <remarks></remarks>
    Public Sub RemoveVideoFromLibrary(ByVal clkPkg As ClkPackage)

        ' Children go first and CV_Videos last. RemoveRecordSeries reads SeriesID from the
        ' CV_Videos row, so deleting that row earlier would leave the series check with nothing to
        ' read.
        Try

            ' Remove Video Chapter
            RemoveVideoChapters(clkPkg)

            ' Remove Video Resources
            For Each clkRes In clkPkg.Resources
                ' Each resource is deleted in its own Try. A failed resource is logged, and the
                ' remaining resources, the tags, the series and the record itself are still
                ' removed.
                Try
                    RemoveResourceDetails(clkRes.ID)
                Catch ex As Exception
                    RecordMessage(ex, "Error occurred while removing resource record from database. Resource ID: " & clkRes.ID & ", Resource Title: " & clkRes.Title, "{EF418E12-D194-4d69-8915-F3616E365A4E}")
                End Try
            Next

            ' Remove Tags
            RemoveRecordTags(clkPkg.ID)

            ' Remove Series
            RemoveRecordSeries(clkPkg.ID)

            ' Remove Video
            RemoveVideoDetails(clkPkg.ID)

        Catch ex As Exception
            RecordMessage(ex, "Error occurred while removing video from the library. Record ID: " & clkPkg.ID, "{87C20CAC-05A5-4288-AE72-179F27793E4A}")
            ' A failure outside the resource loop is logged and rethrown, which skips the
            ' remaining steps. RemoveRecordTags and RemoveRecordSeries log their own errors and do
            ' not pass them up here.
            Throw

        End Try

    End Sub

#End Region

#Region "Object Main Details"

    ''' <summary>
    ''' Update the video normal license.
    ''' </summary>
    ''' <param name="recordId">The video library record ID</param>
    ''' <remarks></remarks>
    Public Function UpdateNormalLicenseDetails(ByVal recordId As Integer) As Integer

        ' Writes a new LocationRef and an empty LicenseKey to one CV_Videos row by SQL. It returns
        ' the number of rows changed, which is 0 when the ID does not exist.
        Dim longNewLocation As Long
        Dim longNewNumber As Long
        Dim strLocationRef As String

        Try

            ' The connection object must already exist. OpenConnection only opens it, and the
            ' Finally block closes it on every path, including this early throw.
            If Me.hdlDataConn Is Nothing Then
                Throw New Exception("Cannot connect to database to update the license details for normal video. Database: " & Me.strDataSource)
            End If

            ' Rnd() lies in [0, 1), so Math.Ceiling(Rnd() * 10) is 0 to 10 and longNewNumber is 1
            ' to 11. For example, Rnd() = 0.25 gives Ceiling(2.5) = 3, plus 1 = 4. With recordId 5
            ' and a multiplier of 3, LocationRef becomes 5 * 8379 * 3 = 125685. The L suffix keeps
            ' the product Long, so large IDs do not overflow Integer.
            longNewNumber = Math.Ceiling(Rnd() * 10) + 1
            ' Calculate the new ID for LocationRef
            longNewLocation = recordId * 8379L * longNewNumber
            ' Prepare the SQL command
            strLocationRef = String.Format("UPDATE CV_Videos SET LocationRef={0}, LicenseKey='' WHERE ID={1};", longNewLocation, recordId)
            ' The connection is opened only after the SQL text is ready, so a throw above reaches
            ' CloseConnection without having opened anything.
            Me.OpenConnection()

            ' Define OLEDB objects
            Dim intReturn As Integer = 0
            ' Only numbers go into the SQL text, and the empty LicenseKey is a literal, so no
            ' escaping is needed.
            Using L_oleCmd As New OleDb.OleDbCommand(strLocationRef, Me.hdlDataConn)
                intReturn = L_oleCmd.ExecuteNonQuery()
            End Using

            Return intReturn

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw
        Catch ex As Exception
            ' Other errors are logged with the record ID and rethrown, so the caller sees the
            ' failure. ThreadAbortException is rethrown without logging.
            RecordMessage(ex, "Error occurred while updating the license details. Record ID: " & recordId, "{74D38DE3-58F8-430c-852C-F07CCDCA5D97}")
            Throw

        Finally
            Me.CloseConnection()

        End Try

    End Function

    ''' <summary>
    ''' Dataset variant. It finds the CV_Videos row already loaded in dsLib by ID and returns -1
    ''' when that row is not there. Otherwise it sets the same kind of LocationRef and an empty
    ''' LicenseKey, saves through Update and returns 0.
    ''' </summary>
    Private Function UpdateNormalLicenseDetails(ByVal clkPkg As ClkPackage, _
                                                ByVal dsLib As ElvaRiaVideo) As Integer

        Try
            ' The hdlDataConn check runs before the row lookup. It fails even when the row is
            ' present in dsLib, because Update still needs the connection.
            If Me.hdlDataConn Is Nothing Then
                Throw New Exception("Cannot connect to database to update the license details for normal video. Database: " & Me.strDataSource)
            End If

            Dim v As ElvaRiaVideo.CV_VideosRow = dsLib.CV_Videos.FirstOrDefault(Function(r) r.ID = clkPkg.ID)
            If v Is Nothing Then
                Return -1
            End If

            ' Same range as the SQL variant: the multiplier is 1 to 11. clkPkg.ID 5 with a
            ' multiplier of 2 gives 5 * 8379 * 2 = 83790.
            Dim longNewNumber As Long = Math.Ceiling(Rnd() * 10) + 1
            ' Calculate the new ID for LocationRef
            Dim longNewLocation As Long = clkPkg.ID * 8379L * longNewNumber
            ' Update takes a DataSet, so the typed dataset is passed through this base-typed
            ' reference. The same pattern recurs in every dataset method below.
            Dim dsFile As DataSet = dsLib

            v.LocationRef = longNewLocation
            v.LicenseKey = ""
            Me.Update(dsFile, dsLib.CV_Videos.TableName)
            Return 0

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw
        Catch ex As Exception
            RecordMessage(ex, "Error occurred while updating the license details. Record ID: " & clkPkg.ID, "{74D38DE3-58F8-430c-852C-F07CCDCA5D97}")
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Update the ElvaRia CVDB file license.
    ''' </summary>
    ''' <param name="recordId">The video library record ID</param>
    ''' <remarks></remarks>
    Public Function UpdateElvaRiaLicenseDetails(ByVal recordId As Integer) As Integer

        Dim strLicenseKey As String  ' The new license key
        Dim longNewLocation As Long  ' The new location
        Dim longNewNumber As Long  ' The random long number used to encrypt the ID
        Dim strLocationRef As String

        Try

            If Me.hdlDataConn Is Nothing Then
                Throw New Exception("Cannot connect to database to update the license details for ElvaRia video. Database: " & Me.strDataSource)
            End If

            ' Get a 'ElvaRia' type license key
            Using license As New CvLicense
                ' The key comes from CvLicense for this record ID. Convert.ToString turns the
                ' generated value into text, and a Nothing result is sent as an empty string
                ' further down.
                strLicenseKey = Convert.ToString(license.GenerateCvdbLicenseKey(recordId))
            End Using

            ' The multiplier is 1 to 11, as in UpdateNormalLicenseDetails, but the factor here is
            ' 9138. recordId 5 with a multiplier of 3 gives 5 * 9138 * 3 = 137070.
            longNewNumber = Math.Ceiling(Rnd() * 10) + 1

            ' Calculate the new ID for LocationRef
            longNewLocation = recordId * 9138L * longNewNumber

            ' Prepare the SQL command
            strLocationRef = String.Format("UPDATE CV_Videos SET LocationRef={0}, LicenseKey=? WHERE ID={1};", longNewLocation, recordId)
            Me.OpenConnection()

            ' Define OLEDB objects
            Dim intReturn As Integer = 0
            Using L_oleCmd As New OleDb.OleDbCommand(strLocationRef, Me.hdlDataConn)
                ' The key is bound to the single OleDb positional parameter, the ? in the SQL, so
                ' quotes inside it need no escaping. Only ID and LocationRef, both numeric, are
                ' formatted into the text.
                L_oleCmd.Parameters.AddWithValue("@LicenseKey", If(strLicenseKey, String.Empty))
                intReturn = L_oleCmd.ExecuteNonQuery()
            End Using

            ' The row count tells the caller whether the ID existed: 1 when it did, 0 when it did
            ' not.
            Return intReturn

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw
        Catch ex As Exception
            RecordMessage(ex, String.Format("Error occurred while updating the ElvaRia licence details. Record ID: {0}", recordId), "{9D378DB7-07F8-4d40-957A-54FF76283FCD}")
            Throw

        Finally
            Me.CloseConnection()

        End Try

    End Function

    ''' <summary>
    ''' Refresh the library record details, such as file size, chapter duration etc.
    ''' </summary>
    ''' <param name="recordID">The video library record id</param>
    ''' <param name="mediaType">Media type. Leave it blank if it is uncertain.</param>
    ''' <remarks></remarks>
    Public Function RefreshLibraryRecordDetails(ByVal recordID As Integer, _
                                                ByVal mediaType As ClkPackage.ObjectType) As Boolean

        ' Steps run in order and stop at the first False: chapters, then resources, then main
        ' details. Main details go last because RefreshRecordMainDetails sums ChapterTime from the
        ' database, and the chapter refresh may just have filled those times in.
        Try
            ' Update Chapter Details First
            If mediaType = ClkPackage.ObjectType.Video Then
                If Not Me.RefreshChapterDetails(recordID) Then
                    Return False
                End If
            ElseIf mediaType = ClkPackage.ObjectType.Audio Then
                If Not Me.RefreshAudioChapterDetails(recordID) Then
                    Return False
                End If
            End If

            ' Update Resource Details
            If Not Me.RefreshResourceDetails(recordID) Then
                Return False
            End If

            ' Update Record Main Details
            If Not Me.RefreshRecordMainDetails(recordID) Then
                Return False
            End If

            Return True

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw
        Catch ex As Exception
            RecordMessage(ex, String.Format("An error occurred while updating the library record details. Record ID: {0}", recordID), "{C21443A8-61D0-4263-A196-4F7344165919}")
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Builds one new CV_Videos row from the package in a private dataset, saves it, and writes the
    ''' generated ID back to clkPkg.ID. It throws when no positive ID comes back, so no later step
    ''' gets an ID of 0 from this overload.
    ''' </summary>
    Private Sub InsertRecordDetails(ByVal categoryId As Integer, _
                                    ByVal clkPkg As ClkPackage)

        Using dsLib As New ElvaRiaVideo()
            ' With EnforceConstraints off, a row can be added to this otherwise empty typed
            ' dataset without key or relation checks against tables that hold no rows.
            dsLib.EnforceConstraints = False

            Dim dsFile As DataSet = dsLib
            Dim videoRow As ElvaRiaVideo.CV_VideosRow = Nothing
            videoRow = dsLib.CV_Videos.NewCV_VideosRow
            videoRow.CategoryID = categoryId
            videoRow.VideoTitle = clkPkg.Title
            videoRow.Duration = clkPkg.Duration
            videoRow.ProdYear = clkPkg.Year
            videoRow.Producer = clkPkg.Producer
            videoRow.ItemCode = clkPkg.Identifier
            videoRow.Distributor = clkPkg.Distributor
            ' Line breaks in Description are normalized to CR LF only in this overload. The
            ' dataset overload stores Description as given.
            videoRow.Description = FormatLineBreak(clkPkg.Description)
            videoRow.GradeLevel = clkPkg.GradeLevel
            videoRow.LocationRef = clkPkg.LocationReference
            videoRow.LicenseKey = clkPkg.LicenseKey
            videoRow._Protected = clkPkg.ProtectedValue
            videoRow.ProtectedKey = clkPkg.ProtectedKey
            videoRow.Attributes = clkPkg.Attributes
            ' An Undefined type is saved as Video, which is why AddRecordToLibrary's Else branch
            ' inserts video chapters.
            If clkPkg.Package_Type = ClkPackage.ObjectType.Undefined Then
                videoRow.ObjectTypeID = ClkPackage.ObjectType.Video
            Else
                videoRow.ObjectTypeID = clkPkg.Package_Type
            End If
            videoRow.Publisher = clkPkg.Publisher
            videoRow.Source = clkPkg.Source
            videoRow.IntendedAudienceValue = clkPkg.IntendedAudienceValue
            videoRow.AudienceRatingID = clkPkg.AudienceRatingID
            ' An Undefined permission is inherited from the category through a separate CvdbReader
            ' on the same data source. It is copied back to clkPkg so the chapter, image, episode
            ' and resource inserts, which copy clkPkg.PermissionValue, get the same value.
            If clkPkg.PermissionValue = CvDbConstants.ContentPermissionValue.Undefined Then
                Using cvd As New CvdbReader(Me.strDataSource)
                    Dim categoryInfo As CvCategory = cvd.GetCategoryInfo(categoryId, False)
                    videoRow.PermissionValue = categoryInfo.PermissionValue
                End Using
                clkPkg.PermissionValue = videoRow.PermissionValue
            Else
                videoRow.PermissionValue = clkPkg.PermissionValue
            End If
            videoRow.SourceURL = clkPkg.SourceUrl
            videoRow.CopyrightNotice = clkPkg.CopyrightNotice
            If clkPkg.IsExportable Then
                videoRow.Exportable = 1
            Else
                videoRow.Exportable = 0
            End If
            videoRow.GlobalID = clkPkg.GlobalID
            ' Home links are assigned only when non-empty. Empty input leaves those columns at the
            ' new row's defaults.
            If Not String.IsNullOrEmpty(clkPkg.HomeDirectLink) Then
                videoRow.HomeURL = clkPkg.HomeDirectLink
            End If
            If Not String.IsNullOrEmpty(clkPkg.HomeHtmlLink) Then
                videoRow.HomeEmbeddedLink = clkPkg.HomeHtmlLink
            End If
            videoRow.HomeID = clkPkg.HomeID
            ' A positive HomeStatus from the package wins. Otherwise the category's status is
            ' reduced to Synchronized or Shared by GetCategoryHomeStatus.
            If clkPkg.HomeStatus > 0 Then
                videoRow.HomeStatus = clkPkg.HomeStatus
            Else
                videoRow.HomeStatus = GetCategoryHomeStatus(categoryId)
            End If
            ' CoverImageFile starts empty. It is filled below only after the ID, which forms the
            ' stored file name, is known.
            videoRow.CoverImageFile = String.Empty
            ' SeriesID is set here only for an existing series, one with an ID above 0. A named
            ' series without an ID is resolved later by UpdateSeriesDetails, which looks it up or
            ' creates it.
            If clkPkg.Series IsNot Nothing AndAlso clkPkg.Series.ID > 0 Then
                videoRow.SeriesID = clkPkg.Series.ID
            End If

            dsLib.CV_Videos.AddCV_VideosRow(videoRow)
            ' PrimaryKey is set to the ID column before Update, and the code then reads
            ' videoRow.ID as the new record's key.
            Me.PrimaryKey = dsLib.CV_Videos.IDColumn.ColumnName
            Me.Update(dsFile, dsLib.CV_Videos.TableName)
            If videoRow.ID > 0 Then
                clkPkg.ID = videoRow.ID
            Else
                Throw New Exception("Unable to add video details to data.")
            End If
            ' No cover image, or one without a path, leaves CoverImageFile empty and ends the
            ' insert normally.
            If clkPkg.CoverImage Is Nothing Then
                Exit Sub
            End If
            If String.IsNullOrEmpty(clkPkg.CoverImage.Path) Then
                Exit Sub
            End If

            ' Only the name, the ID followed by the extension, is stored, and this overload copies
            ' no file. For example, ID 12 with the path pictures\front.jpg stores 12.jpg. The
            ' CoverImage object then takes the record ID as its own.
            UpdateCoverImageDetails(clkPkg.ID, clkPkg.CoverImage.Path)
            clkPkg.CoverImage.ID = clkPkg.ID

        End Using

    End Sub

    ''' <summary>
    ''' Dataset variant of the main insert. It reads the category from clkPkg.CategoryID, or from
    ''' clkPkg.Category when that object is attached, and also stores BroadcastDateTime. It leaves
    ''' Description as given and does not throw when no positive ID comes back; clkPkg.ID then keeps
    ''' its previous value.
    ''' </summary>
    Private Sub InsertRecordDetails(ByVal clkPkg As ClkPackage, _
                                    ByVal dsLib As ElvaRiaVideo)

        Dim dsFile As DataSet = dsLib
        Dim rowVideo As ElvaRiaVideo.CV_VideosRow = dsLib.CV_Videos.NewCV_VideosRow
        rowVideo.CategoryID = clkPkg.CategoryID
        rowVideo.VideoTitle = clkPkg.Title
        rowVideo.Duration = clkPkg.Duration
        rowVideo.ProdYear = clkPkg.Year
        rowVideo.Producer = clkPkg.Producer
        rowVideo.ItemCode = clkPkg.Identifier
        rowVideo.Distributor = clkPkg.Distributor
        rowVideo.Description = clkPkg.Description
        rowVideo.GradeLevel = clkPkg.GradeLevel
        rowVideo.LocationRef = clkPkg.LocationReference
        rowVideo.LicenseKey = clkPkg.LicenseKey
        rowVideo._Protected = clkPkg.ProtectedValue
        rowVideo.ProtectedKey = clkPkg.ProtectedKey
        rowVideo.Attributes = clkPkg.Attributes
        If clkPkg.Package_Type = ClkPackage.ObjectType.Undefined Then
            rowVideo.ObjectTypeID = ClkPackage.ObjectType.Video
        Else
            rowVideo.ObjectTypeID = clkPkg.Package_Type
        End If
        rowVideo.Publisher = clkPkg.Publisher
        rowVideo.Source = clkPkg.Source
        rowVideo.IntendedAudienceValue = clkPkg.IntendedAudienceValue
        rowVideo.AudienceRatingID = clkPkg.AudienceRatingID
        ' Permission falls back to the attached Category object when there is one, and only
        ' otherwise queries the database. Either way the result is copied back to clkPkg for the
        ' child inserts.
        If clkPkg.PermissionValue = CvDbConstants.ContentPermissionValue.Undefined Then
            If clkPkg.Category Is Nothing Then
                Using cvd As New CvdbReader(Me.strDataSource)
                    Dim categoryInfo As CvCategory = cvd.GetCategoryInfo(clkPkg.CategoryID, False)
                    rowVideo.PermissionValue = categoryInfo.PermissionValue
                End Using
            Else
                rowVideo.PermissionValue = clkPkg.Category.PermissionValue
            End If

            clkPkg.PermissionValue = rowVideo.PermissionValue
        Else
            rowVideo.PermissionValue = clkPkg.PermissionValue
        End If
        rowVideo.SourceURL = clkPkg.SourceUrl
        rowVideo.CopyrightNotice = clkPkg.CopyrightNotice
        If clkPkg.IsExportable Then
            rowVideo.Exportable = 1
        Else
            rowVideo.Exportable = 0
        End If
        rowVideo.GlobalID = clkPkg.GlobalID
        If Not String.IsNullOrEmpty(clkPkg.HomeDirectLink) Then
            rowVideo.HomeURL = clkPkg.HomeDirectLink
        End If
        If Not String.IsNullOrEmpty(clkPkg.HomeHtmlLink) Then
            rowVideo.HomeEmbeddedLink = clkPkg.HomeHtmlLink
        End If
        rowVideo.HomeID = clkPkg.HomeID
        ' HomeStatus is chosen in this order: the package value if positive, else a category
        ' lookup when no Category object is attached, else the attached Category's HomeStatus as
        ' it stands, not reduced to Synchronized or Shared.
        If clkPkg.HomeStatus > 0 Then
            rowVideo.HomeStatus = clkPkg.HomeStatus
        ElseIf clkPkg.Category Is Nothing Then
            rowVideo.HomeStatus = GetCategoryHomeStatus(clkPkg.CategoryID)
        Else
            rowVideo.HomeStatus = clkPkg.Category.HomeStatus
        End If
        rowVideo.CoverImageFile = String.Empty
        If clkPkg.Series IsNot Nothing AndAlso clkPkg.Series.ID > 0 Then
            rowVideo.SeriesID = clkPkg.Series.ID
        End If
        ' BroadcastDateTime is written only when the package has a date. Otherwise the column
        ' keeps the new row's default.
        If clkPkg.DateBroadcast.HasValue Then
            rowVideo.BroadcastDateTime = clkPkg.DateBroadcast.Value
        End If

        dsLib.CV_Videos.AddCV_VideosRow(rowVideo)
        Me.PrimaryKey = dsLib.CV_Videos.IDColumn.ColumnName
        ' The row is saved before the cover image step because the stored image name and the
        ' copied file are both named after the generated ID.
        Me.Update(dsFile, dsLib.CV_Videos.TableName)
        If rowVideo.ID > 0 Then
            clkPkg.ID = rowVideo.ID
        End If

        ' The stored name is updated in the dataset first. The image file itself is copied only
        ' when it exists on disk, so a path to a missing file still records a name.
        If clkPkg.CoverImage IsNot Nothing AndAlso Not String.IsNullOrEmpty(clkPkg.CoverImage.Path) Then
            Me.UpdateCoverImageDetails(clkPkg.ID, clkPkg.CoverImage.Path, dsLib)
            clkPkg.CoverImage.ID = clkPkg.ID

            If System.IO.File.Exists(clkPkg.CoverImage.Path) Then
                ' The copy goes to BinaryDataPath, then CoverImages\, then the ID and the
                ' extension; for example, record 12 with a .jpg image goes to CoverImages\12.jpg.
                ' BinaryDataPath already ends in a separator, the folder is created if missing,
                ' and an existing file is overwritten.
                Dim tmpCoverImagePath As String = String.Format("{0}{1}{2}{3}", BinaryDataPath, "CoverImages\", clkPkg.CoverImage.ID, clkPkg.CoverImage.Extension)
                CvTempFileController.CreateDirectoryIfNotExists(Path.GetDirectoryName(tmpCoverImagePath))
                System.IO.File.Copy(clkPkg.CoverImage.Path, tmpCoverImagePath, True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the category's HomeStatus flags with a scalar query and reduces them to two values:
    ''' Synchronized if that bit is set, Shared otherwise. A value holding the Synchronized bit
    ''' together with others returns Synchronized, and 0 returns Shared. Errors other than
    ''' ThreadAbortException are logged and also give Shared, so an insert does not fail on this
    ''' lookup.
    ''' </summary>
    Private Function GetCategoryHomeStatus(ByVal categoryID As Integer) As CvDbConstants.HomeStatus

        Try
            Dim strSQL As String = String.Format("SELECT HomeStatus FROM CV_Categories WHERE ID={0};", categoryID)
            Dim i As Integer
            i = ExecuteScalar(Of Integer)(strSQL)

            If (i And CInt(CvDbConstants.HomeStatus.Synchronized)) > 0 Then
                Return CvDbConstants.HomeStatus.Synchronized
            Else
                Return CvDbConstants.HomeStatus.[Shared]
            End If
        Catch ex As System.Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw
        Catch ex As Exception
            RecordMessage(ex, Nothing, "{4DEE301A-5D6D-4035-AF7D-F0786BD4E533}")
            Return CvDbConstants.HomeStatus.[Shared]
        End Try

    End Function

    ''' <summary>
    ''' Normalizes every line break to CR LF in three passes whose order matters. For example, a LF
    ''' b CR LF c CR d becomes a LF b CR c CR d, then a CR b CR c CR d, and finally every CR becomes
    ''' CR LF. Replacing CR with CR LF first would turn an existing CR LF into CR LF LF. Nothing and
    ''' empty strings come back unchanged.
    ''' </summary>
    Private Function FormatLineBreak(ByVal text As String) As String

        Dim result As String = text
        If Not String.IsNullOrEmpty(result) Then
            result = result.Replace(Chr(13) & Chr(10), Chr(13))
            result = result.Replace(Chr(10), Chr(13))
            result = result.Replace(Chr(13), Chr(13) & Chr(10))
        End If

        Return result

    End Function

    ''' <summary>
    ''' Update the library record main details
    ''' </summary>
    ''' <param name="clkPkg">The video library record object</param>
    Public Function UpdateLibraryRecordMainDetails(ByVal clkPkg As ClkPackage) As Boolean

        ' Reloads the record's CV_Videos row, overwrites its descriptive fields from the package
        ' and saves it, then syncs the cover image, series and tags. CategoryID, ObjectTypeID,
        ' LocationRef, LicenseKey, PermissionValue, BroadcastDateTime and the home fields stay as
        ' stored.
        Dim dsLib As ElvaRiaVideo = Nothing
        Dim cvLib As ElvaRiaVideo.CV_VideosRow = Nothing, strSQL As String

        Try

            ' A missing package, or an ID of 0 or less, returns False without touching the
            ' database.
            If clkPkg Is Nothing OrElse clkPkg.ID <= 0 Then
                Return False
            End If

            dsLib = New ElvaRiaVideo()
            dsLib.EnforceConstraints = False
            Dim dsFile As DataSet = dsLib
            strSQL = String.Format("SELECT * FROM {0} WHERE {1}={2}", dsLib.CV_Videos.TableName, dsLib.CV_Videos.IDColumn.ColumnName, clkPkg.ID)

            ' The dataset holds at most the one row with this ID, so Rows(0) below is that record.
            Fill(dsLib, dsLib.CV_Videos.TableName, strSQL)
            ' When no row has this ID, nothing is saved and the cover, series and tag steps are
            ' skipped, yet the method still returns True.
            If dsLib.CV_Videos.Rows.Count > 0 Then

                cvLib = dsLib.CV_Videos.Rows(0)

                cvLib.VideoTitle = clkPkg.Title
                cvLib.Duration = clkPkg.Duration
                cvLib.ProdYear = clkPkg.Year
                cvLib.Producer = clkPkg.Producer
                cvLib.ItemCode = clkPkg.Identifier
                cvLib.Distributor = clkPkg.Distributor
                cvLib.Description = clkPkg.Description
                cvLib.GradeLevel = clkPkg.GradeLevel
                ' Protected is written through Item by column name. It is the same column the
                ' insert sets through _Protected.
                cvLib.Item("Protected") = clkPkg.ProtectedValue
                cvLib.ProtectedKey = clkPkg.ProtectedKey
                cvLib.Attributes = clkPkg.Attributes
                cvLib.Publisher = clkPkg.Publisher
                cvLib.Source = clkPkg.Source
                cvLib.IntendedAudienceValue = clkPkg.IntendedAudienceValue
                cvLib.AudienceRatingID = clkPkg.AudienceRatingID
                cvLib.SourceURL = clkPkg.SourceUrl
                cvLib.CopyrightNotice = clkPkg.CopyrightNotice
                If clkPkg.IsExportable Then
                    cvLib.Exportable = 1
                Else
                    cvLib.Exportable = 0
                End If
                ' With no series, or one not yet saved, SeriesID is reset to 0.
                ' UpdateSeriesDetails below may then set a real ID for a named new series.
                If clkPkg.Series Is Nothing OrElse clkPkg.Series.ID <= 0 Then
                    cvLib.SeriesID = 0
                Else
                    cvLib.SeriesID = clkPkg.Series.ID
                End If

                Update(dsFile, dsLib.CV_Videos.TableName)

                ' Runs after the row is saved and receives the CoverImageFile value read from the
                ' loaded row. It can therefore compare the stored cover with the incoming one and
                ' write the new name itself by SQL.
                Me.UpdateRecordCoverImage(cvLib.CoverImageFile, clkPkg)
                Me.UpdateSeriesDetails(clkPkg)
                Me.UpdateRecordTagDetails(clkPkg)

            End If

            Return True

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw

        Catch ex As Exception
            If clkPkg Is Nothing Then
                RecordMessage(ex, "Error occurred while updating record main details.", "{ED874C40-9B41-42c2-A908-B714946ECF5E}")
            Else
                RecordMessage(ex, "Error occurred while updating record main details. Record ID: " & clkPkg.ID, "{A991EF56-0144-480c-88D0-684ACF204DAF}")
            End If
            Throw

        Finally
            If dsLib IsNot Nothing Then
                dsLib.Dispose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Dataset variant. The row is looked up in the caller's dsLib rather than loaded, and
    ''' BroadcastDateTime is also copied when the package has one. The caller's dsLib is disposed in
    ''' Finally on every path, so it must not be used after this call.
    ''' </summary>
    Public Function UpdateLibraryRecordMainDetails(ByVal clkPkg As ClkPackage, _
                                                   ByVal dsLib As ElvaRiaVideo) As Boolean

        Try

            If clkPkg Is Nothing OrElse clkPkg.ID <= 0 Then
                Return False
            End If

            Dim dsFile As DataSet = dsLib

            ' Only rows already in dsLib are found. A record not loaded into it leaves everything
            ' untouched but still returns True.
            Dim cvLib As ElvaRiaVideo.CV_VideosRow = dsLib.CV_Videos.FirstOrDefault(Function(r) r.ID = clkPkg.ID)
            If cvLib IsNot Nothing Then
                cvLib.VideoTitle = clkPkg.Title
                cvLib.Duration = clkPkg.Duration
                cvLib.ProdYear = clkPkg.Year
                cvLib.Producer = clkPkg.Producer
                cvLib.ItemCode = clkPkg.Identifier
                cvLib.Distributor = clkPkg.Distributor
                cvLib.Description = clkPkg.Description
                cvLib.GradeLevel = clkPkg.GradeLevel
                cvLib.Item("Protected") = clkPkg.ProtectedValue
                cvLib.ProtectedKey = clkPkg.ProtectedKey
                cvLib.Attributes = clkPkg.Attributes
                cvLib.Publisher = clkPkg.Publisher
                If clkPkg.DateBroadcast.HasValue Then
                    cvLib.BroadcastDateTime = clkPkg.DateBroadcast.Value
                End If
                cvLib.Source = clkPkg.Source
                cvLib.IntendedAudienceValue = clkPkg.IntendedAudienceValue
                cvLib.AudienceRatingID = clkPkg.AudienceRatingID
                cvLib.SourceURL = clkPkg.SourceUrl
                cvLib.CopyrightNotice = clkPkg.CopyrightNotice
                If clkPkg.IsExportable Then
                    cvLib.Exportable = 1
                Else
                    cvLib.Exportable = 0
                End If
                If clkPkg.Series Is Nothing OrElse clkPkg.Series.ID <= 0 Then
                    cvLib.SeriesID = 0
                Else
                    cvLib.SeriesID = clkPkg.Series.ID
                End If

                Update(dsFile, dsLib.CV_Videos.TableName)

                ' The cover, series and tag steps use the same dsLib before the Finally block
                ' disposes it.
                Me.UpdateRecordCoverImage(cvLib.CoverImageFile, clkPkg, dsLib)
                Me.UpdateSeriesDetails(clkPkg, dsLib)
                Me.UpdateRecordTagDetails(clkPkg, dsLib)
            End If

            Return True

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw

        Catch ex As Exception
            If clkPkg Is Nothing Then
                RecordMessage(ex, "Error occurred while updating record main details.", "{ED874C40-9B41-42c2-A908-B714946ECF5E}")
            Else
                RecordMessage(ex, "Error occurred while updating record main details. Record ID: " & clkPkg.ID, "{A991EF56-0144-480c-88D0-684ACF204DAF}")
            End If
            Throw

        Finally
            If dsLib IsNot Nothing Then
                dsLib.Dispose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Copies the three home fields from the package into the record's row in dsLib and saves it.
    ''' Unlike the insert, empty links are written as given. The passed dsLib is disposed in
    ''' Finally, as in the other dataset update methods.
    ''' </summary>
    Public Function UpdateVideoSyncStatus(ByVal clkPkg As ClkPackage, _
                                              ByVal dsLib As ElvaRiaVideo) As Boolean

        Try

            If clkPkg Is Nothing OrElse clkPkg.ID <= 0 Then
                Return False
            End If

            Dim dsFile As DataSet = dsLib


            Dim cvLib As ElvaRiaVideo.CV_VideosRow = dsLib.CV_Videos.FirstOrDefault(Function(r) r.ID = clkPkg.ID)
            If cvLib IsNot Nothing Then
                cvLib.HomeURL = clkPkg.HomeDirectLink
                cvLib.HomeEmbeddedLink = clkPkg.HomeHtmlLink
                cvLib.HomeStatus = clkPkg.HomeStatus
                ' The save runs only when the row was found. An ID that is not in dsLib still
                ' returns True.
                Update(dsFile, dsLib.CV_Videos.TableName)
            End If
            Return True

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw

        Catch ex As Exception
            If clkPkg Is Nothing Then
                RecordMessage(ex, "Error occurred while updating video online sync status.", "{D6A9AFAB-AD91-44D2-82EB-594706B0B5CC}")
            Else
                RecordMessage(ex, "Error occurred while updating video online sync status. Record ID: " & clkPkg.ID.ToString, "{D8F4FCF7-F86B-4359-A3B7-C520C25660C2}")
            End If
            Throw

        Finally
            If dsLib IsNot Nothing Then
                dsLib.Dispose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Loads the record by videoId, sets HomeStatus and saves. A missing row still leads to Update
    ''' and a True result. Errors are logged and return False instead of being rethrown, and there
    ''' is no separate ThreadAbortException handler here.
    ''' </summary>
    Public Function UpdateVideoHomeStatus(ByVal videoId As Integer, ByVal homeStatus As Integer) As Boolean

        Dim dsLib As ElvaRiaVideo = Nothing
        Dim dsLibFile As DataSet = Nothing, strSQL As String

        Try
            ' Initialize
            dsLib = New ElvaRiaVideo
            dsLib.EnforceConstraints = False
            dsLibFile = dsLib

            ' Get the object file info
            strSQL = String.Format("SELECT * FROM {0} WHERE ID = {1}", dsLib.CV_Videos.TableName, videoId)
            Fill(dsLibFile, dsLib.CV_Videos.TableName, strSQL)
            Dim cvRow As ElvaRiaVideo.CV_VideosRow = dsLib.CV_Videos.FirstOrDefault(Function(r) r.ID = videoId)
            If cvRow IsNot Nothing Then
                cvRow.HomeStatus = homeStatus
            End If
            ' Update runs even when the row was not found. The dataset then holds no changes to
            ' send.
            Update(dsLibFile, dsLib.CV_Videos.TableName)
            Return True

        Catch ex As Exception
            RecordMessage(ex, String.Format("An error occurred while updating video home status. VideoID: {0}", videoId), "{FC0DFBCD-7211-4036-8AE6-0A2BF48BD51F}")

        Finally
            If dsLib IsNot Nothing Then
                dsLib.Dispose()
            End If

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Sets the Duration text of a row already loaded in dsLib. A videoId of 0 or less returns
    ''' False, and a row that is not in dsLib is skipped with a True result. The passed dsLib is
    ''' disposed afterwards on every path.
    ''' </summary>
    Public Function UpdateVideoDuration(ByVal videoId As Integer, _
                                        ByVal videoTotalDuration As String, _
                                        ByVal dsLib As ElvaRiaVideo) As Boolean

        Try

            If videoId <= 0 Then
                Return False
            End If

            Dim dsFile As DataSet = dsLib

            Dim cvLib As ElvaRiaVideo.CV_VideosRow = dsLib.CV_Videos.FirstOrDefault(Function(r) r.ID = videoId)
            If cvLib IsNot Nothing Then
                cvLib.Duration = videoTotalDuration
                Update(dsFile, dsLib.CV_Videos.TableName)
            End If
            Return True

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw

        Catch ex As Exception
            RecordMessage(ex, "Error occurred while updating video duration. Record ID: " & videoId, "{6DFA0857-2B03-4C87-80FC-291D9F96C6EC}")
            Throw

        Finally
            If dsLib IsNot Nothing Then
                dsLib.Dispose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Decides the stored cover name from two files. fileContainer is the current cover, if it
    ''' exists on disk; fileIncoming is the new image, if it exists. New only: copied as
    ''' "&lt;ID&gt;&lt;ext&gt;". Old only: the old file is deleted and CoverImageFile cleared. Same
    ''' full path: kept. Both present but different: the old file is deleted and the new one copied.
    ''' Errors are logged and give False.
    ''' </summary>
    Private Function UpdateRecordCoverImage(ByVal originalFileName As String, ByVal clkPkg As ClkPackage) As Boolean

        If clkPkg Is Nothing OrElse clkPkg.ID <= 0 Then
            Return False
        End If

        Dim fileContainer As String = String.Empty
        Dim fileIncoming As String = String.Empty
        Dim fileSaved As String = String.Empty
        Dim savedFileName As String = String.Empty

        Try

            ' fileContainer names the current cover only when the stored name is non-empty and the
            ' file exists under BinaryDataPath\CoverImages. Otherwise it stays empty, and the
            ' record is treated as having no old cover.
            If Not String.IsNullOrEmpty(originalFileName) Then
                fileContainer = Me.binaryDirPath & "CoverImages\" & originalFileName
                If Not File.Exists(fileContainer) Then fileContainer = String.Empty
            End If
            If clkPkg.CoverImage IsNot Nothing AndAlso Not String.IsNullOrEmpty(clkPkg.CoverImage.Path) Then

                ' The check uses the file name part of the path, so a path ending in a separator
                ' counts as no incoming image. fileIncoming holds the full path so it can be
                ' compared with fileContainer below.
                Dim fileExtension As String = Path.GetFileName(clkPkg.CoverImage.Path)
                If fileExtension.Length > 0 Then
                    If File.Exists(clkPkg.CoverImage.Path) Then
                        fileIncoming = Path.GetFullPath(clkPkg.CoverImage.Path)
                        ' The target name is the record ID plus the incoming image's extension.
                        ' For example, record 12 with a .png upload gives CoverImages\12.png.
                        fileSaved = Me.binaryDirPath & "CoverImages\" & clkPkg.ID & clkPkg.CoverImage.Extension
                    End If
                End If
            End If

            If String.IsNullOrEmpty(fileContainer) Then
                If Not String.IsNullOrEmpty(fileIncoming) Then

                    ' A leftover file at the target is made writable and deleted first, since
                    ' File.Copy here is called without the overwrite flag.
                    If File.Exists(fileSaved) Then
                        Dim myFile As New FileInfo(fileSaved)
                        myFile.Attributes = FileAttributes.Normal
                        myFile.Delete()
                    End If
                    File.Copy(fileIncoming, fileSaved)
                    savedFileName = clkPkg.ID & clkPkg.CoverImage.Extension
                End If
            Else
                ' Old cover but no new one: the file is deleted and CoverImageFile is cleared
                ' directly by SQL. savedFileName stays empty, so the final UpdateCoverImageDetails
                ' returns False, and so does this method, even though the cover was removed.
                If String.IsNullOrEmpty(fileIncoming) Then
                    Dim myFile As New FileInfo(fileContainer)
                    myFile.Attributes = FileAttributes.Normal
                    myFile.Delete()
                    Try
                        Me.OpenConnection()
                        Using L_oleCmd As New OleDb.OleDbCommand("UPDATE CV_Videos SET CoverImageFile = '' WHERE ID = ?", Me.hdlDataConn)
                            L_oleCmd.Parameters.AddWithValue("@ID", clkPkg.ID)
                            L_oleCmd.ExecuteNonQuery()
                        End Using
                    Finally
                        Me.CloseConnection()
                    End Try
                ElseIf String.Compare(fileContainer, fileIncoming, True) = 0 Then
                    ' The incoming path is the stored file itself (compared ignoring case), so
                    ' nothing is copied and the same name is written again.
                    savedFileName = clkPkg.ID & clkPkg.CoverImage.Extension
                Else
                    ' Replacement: the old file may have another extension, for example 12.png
                    ' replaced by an upload saved as 12.jpg. It is therefore deleted under its own
                    ' name before the copy.
                    If File.Exists(fileContainer) Then
                        Dim myFile As New FileInfo(fileContainer)
                        myFile.Attributes = FileAttributes.Normal
                        myFile.Delete()
                    End If
                    File.Copy(fileIncoming, fileSaved)
                    savedFileName = clkPkg.ID & clkPkg.CoverImage.Extension
                End If
            End If

            ' Passes the bare name. UpdateCoverImageDetails rebuilds it as the ID plus the
            ' extension, which gives the same text here.
            Return Me.UpdateCoverImageDetails(clkPkg.ID, savedFileName)

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw

        Catch ex As Exception
            RecordMessage(ex, "Error occurred while updating library record cover image details.", "{F79FCFB5-5F13-402a-8143-B030C4362CBA}")
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Dataset variant with the same four cases, without the null or ID guard. When the old cover
    ''' is removed with no replacement, CoverImageFile is cleared through the dataset:
    ''' UpdateCoverImageDetails with dsLib stores an empty name instead of returning False.
    ''' </summary>
    Private Function UpdateRecordCoverImage(ByVal originalFileName As String, _
                                            ByVal clkPkg As ClkPackage, _
                                            ByVal dsLib As ElvaRiaVideo) As Boolean

        Dim fileContainer As String = String.Empty ' Target file
        Dim fileIncoming As String = String.Empty ' New file (image uploaded will be stored here)
        Dim fileSaved As String = String.Empty  ' Path saved name to store in database
        Dim savedFileName As String = String.Empty ' New file name

        Try

            If Not String.IsNullOrEmpty(originalFileName) Then
                fileContainer = Me.binaryDirPath & "CoverImages\" & originalFileName
                If Not File.Exists(fileContainer) Then
                    fileContainer = String.Empty
                End If
            End If
            If clkPkg.CoverImage IsNot Nothing AndAlso Not String.IsNullOrEmpty(clkPkg.CoverImage.Path) Then

                Dim fileExtension As String = Path.GetFileName(clkPkg.CoverImage.Path)
                If fileExtension.Length > 0 Then
                    If File.Exists(clkPkg.CoverImage.Path) Then
                        fileIncoming = Path.GetFullPath(clkPkg.CoverImage.Path)
                        fileSaved = Me.binaryDirPath & "CoverImages\" & clkPkg.ID & clkPkg.CoverImage.Extension
                    End If
                End If
            End If


            ' The record cover image does not exists yet, but the user uploads this image
            If String.IsNullOrEmpty(fileContainer) Then

                ' Does the user upload a new cover image?
                If Not String.IsNullOrEmpty(fileIncoming) Then
                    ' Handle the new image
                    If File.Exists(fileSaved) Then
                        Dim myFile As New FileInfo(fileSaved)
                        myFile.Attributes = FileAttributes.Normal
                        myFile.Delete()
                    End If
                    File.Copy(fileIncoming, fileSaved)
                    savedFileName = clkPkg.ID & clkPkg.CoverImage.Extension
                End If

            Else
                ' The record cover image exists, but no new image is given.
                ' Remove the previous image.
                If String.IsNullOrEmpty(fileIncoming) Then
                    ' No SQL here. Clearing the column is left to the dataset update at the end,
                    ' which receives the empty savedFileName.
                    Dim myFile As New FileInfo(fileContainer)
                    myFile.Attributes = FileAttributes.Normal
                    myFile.Delete()

                ElseIf String.Compare(fileContainer, fileIncoming, True) = 0 Then
                    ' The same image, keep it
                    savedFileName = clkPkg.ID & clkPkg.CoverImage.Extension
                Else
                    ' Replace with the new image
                    If File.Exists(fileContainer) Then
                        Dim myFile As New FileInfo(fileContainer)
                        myFile.Attributes = FileAttributes.Normal
                        myFile.Delete()
                    End If
                    File.Copy(fileIncoming, fileSaved)
                    savedFileName = clkPkg.ID & clkPkg.CoverImage.Extension
                End If
            End If

            ' Update the database table
            Return UpdateCoverImageDetails(clkPkg.ID, savedFileName, dsLib)

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw

        Catch ex As Exception
            RecordMessage(ex, "Error occurred while updating library record cover image details.", "{F79FCFB5-5F13-402a-8143-B030C4362CBA}")
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Fills in an empty Duration from the chapter times of a video or audio record. A Duration
    ''' that already has text is not replaced by this method.
    ''' </summary>
    Private Function RefreshRecordMainDetails(ByVal intRecordID As Integer) As Boolean

        Dim blnLoop As Boolean = True
        Dim intSecs As Integer = 0, intMins As Integer = 0
        Dim strSQL As String = String.Empty
        Dim dsFile As DataSet, dsLib As ElvaRiaVideo = Nothing
        Dim intObjectTypeID As ClkPackage.ObjectType = ClkPackage.ObjectType.Undefined

        Try

            ' Retrieve Video Object
            dsLib = New ElvaRiaVideo
            dsLib.EnforceConstraints = False
            dsFile = dsLib
            Try
                strSQL = "SELECT * FROM {0} WHERE ID = {1}"
                strSQL = String.Format(strSQL, dsLib.CV_Videos.TableName, intRecordID)
                ' The video row is loaded into the same dataset that later receives the chapters,
                ' so one Update at the end can save the new Duration.
                Fill(dsLib, dsLib.CV_Videos.TableName, strSQL)
                If dsLib.CV_Videos.Rows.Count > 0 Then
                    intObjectTypeID = CType(dsLib.CV_Videos.Rows(0), ElvaRiaVideo.CV_VideosRow).ObjectTypeID
                End If
                ' An Undefined type is logged and returns False, which stops
                ' RefreshLibraryRecordDetails. This includes a record ID that does not exist,
                ' where no row is loaded and the type stays Undefined.
                If intObjectTypeID = ClkPackage.ObjectType.Undefined Then
                    RecordMessage(Nothing, String.Format("This content has unknown object typeo. Record ID: {0}", intRecordID), "{053ACE0A-5327-4DBA-AB9D-6BEF011D25E5}")
                    Return False
                End If
            Catch ex As Threading.ThreadAbortException
                ' Do nothing (exception usually arise from Response.End())
                Throw
            Catch ex As Exception
                RecordMessage(ex, String.Format("An error occurred while getting record main info. ID: {0}", intRecordID), "{556CBA5A-BD30-403c-936B-D3A14E61AA82}")
                Throw
            End Try

            ' Retrieve video chapter info
            Try
                ' Chapters load in ChapterNumber order. Other object types load none, leave
                ' intSecs at 0, and so get "1 Minute" when their Duration is empty.
                If intObjectTypeID = ClkPackage.ObjectType.Video Then
                    strSQL = "SELECT * FROM {0} WHERE VideoID = {1} ORDER BY ChapterNumber, ID"
                    strSQL = String.Format(strSQL, dsLib.CV_VideoChapters.TableName, intRecordID)
                    Fill(dsFile, dsLib.CV_VideoChapters.TableName, strSQL)
                ElseIf intObjectTypeID = ClkPackage.ObjectType.Audio Then
                    strSQL = "SELECT * FROM {0} WHERE AudioID = {1} ORDER BY ChapterNumber, ID"
                    strSQL = String.Format(strSQL, dsLib.CV_AudioChapters.TableName, intRecordID)
                    Fill(dsFile, dsLib.CV_AudioChapters.TableName, strSQL)
                End If
            Catch ex As Threading.ThreadAbortException
                ' Do nothing (exception usually arise from Response.End())
                Throw
            Catch ex As Exception
                RecordMessage(ex, String.Format("An error occurred while getting record chapter info. Record ID: {0}", intRecordID), "{80C7DC74-999C-4a38-A84B-726EF1C5C1BD}")
                Throw
            End Try


            ' Calculate Total Duration
            If intObjectTypeID = ClkPackage.ObjectType.Video Then
                For Each cvChapter As ElvaRiaVideo.CV_VideoChaptersRow In dsLib.CV_VideoChapters.Rows
                    ' Check and update each chapter, if necessary
                    Try
                        ' The sum counts only if every chapter has a positive time. The first
                        ' chapter with 0 or less clears blnLoop and ends the loop, so a partly
                        ' known length is not written.
                        If cvChapter.ChapterTime > 0 Then
                            intSecs += cvChapter.ChapterTime
                        Else
                            blnLoop = False
                        End If
                        If Not blnLoop Then
                            Exit For
                        End If
                    Catch ex As Threading.ThreadAbortException
                        ' Do nothing (exception usually arise from Response.End())
                        blnLoop = False
                        Throw
                    Catch ex As Exception
                        ' An error while reading a chapter is logged and also clears blnLoop, so
                        ' Duration is left unchanged.
                        blnLoop = False
                        RecordMessage(ex, String.Format("An error occurred while calcuating the video's total duration. Record ID: {0}", intRecordID), "{DBE2B6F4-23BA-471b-8510-4593C31A7D1C}")
                    End Try
                Next
            ElseIf intObjectTypeID = ClkPackage.ObjectType.Audio Then
                For Each cvChapter As ElvaRiaVideo.CV_AudioChaptersRow In dsLib.CV_AudioChapters.Rows
                    ' Check and update each chapter, if necessary
                    Try
                        If cvChapter.ChapterTime > 0 Then
                            intSecs += cvChapter.ChapterTime
                        Else
                            blnLoop = False
                        End If
                        If Not blnLoop Then
                            Exit For
                        End If
                    Catch ex As Threading.ThreadAbortException
                        ' Do nothing (exception usually arise from Response.End())
                        blnLoop = False
                        Throw
                    Catch ex As Exception
                        blnLoop = False
                        RecordMessage(ex, String.Format("An error occurred while calcuating the audio's total duration. Record ID: {0}", intRecordID), "{2769E0B9-046D-4E03-8791-2AE5FABEFD52}")
                    End Try
                Next
            End If

            If blnLoop Then
                If dsLib.CV_Videos.Rows.Count > 0 Then
                    Dim cvVideo As ElvaRiaVideo.CV_VideosRow
                    cvVideo = dsLib.CV_Videos.Rows(0)
                    If String.IsNullOrEmpty(cvVideo.Duration) Then
                        ' Seconds become whole minutes through Math.Round, which rounds halves to
                        ' the even number. For example, chapters of 90 + 200 + 30 = 320 s give
                        ' 5.33, so "5 Minutes". 150 s gives 2.5, which rounds to 2, and 210 s
                        ' gives 3.5, which rounds to 4.
                        intMins = Math.Round(intSecs / 60)
                        ' One minute or less, including no chapters at all, is written as the
                        ' singular "1 Minute". For example, 80 s rounds to 1.
                        If intMins <= 1 Then
                            cvVideo.Duration = "1 Minute"
                        Else
                            cvVideo.Duration = intMins & " Minutes"
                        End If
                        Update(dsFile, dsLib.CV_Videos.TableName)
                    End If
                End If
            End If

            Return True

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw

        Catch ex As Exception
            RecordMessage(ex, String.Format("An error occurred while updating the record main details. Record ID: {0}", intRecordID), "{8B04E4E3-EC80-4cc4-AB8C-DF3FC4798D44}")
            Return False

        Finally
            ' Nullable System Objects
            If dsLib IsNot Nothing Then
                dsLib.Dispose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Stores the record ID followed by the extension of imageFilePath in CoverImageFile by SQL,
    ''' and returns True when a row changed. An empty path returns False without touching the
    ''' database. For example, record 12 with front.JPG stores 12.JPG. Errors are not caught: the
    ''' connection is closed and the exception goes to the caller.
    ''' </summary>
    Private Function UpdateCoverImageDetails(ByVal intRecordID As Integer, _
                                             ByVal imageFilePath As String) As Boolean

        Dim intRowNum As Integer = 0, strImageFileName As String = String.Empty
        Dim strSQL As String = String.Empty

        Try

            If String.IsNullOrEmpty(imageFilePath) Then
                Return False
            End If
            strImageFileName = intRecordID & System.IO.Path.GetExtension(imageFilePath)

            ' Update the Cover Image File Name
            strSQL = "UPDATE CV_Videos SET CoverImageFile = '{0}' WHERE ID = {1} "
            ' Single quotes in the extension are doubled so the name stays inside the SQL string
            ' literal.
            strSQL = String.Format(strSQL, strImageFileName.Replace("'", "''"), intRecordID)
            Me.OpenConnection()

            Using L_oleCmd As New OleDb.OleDbCommand(strSQL, Me.hdlDataConn)
                intRowNum = L_oleCmd.ExecuteNonQuery()
            End Using

            Return (intRowNum > 0)

        Finally
            Me.CloseConnection()

        End Try

    End Function

    ''' <summary>
    ''' Dataset variant. It sets CoverImageFile on the row in dsLib, to an empty string when the
    ''' path is empty, and saves. It returns False only when the row is not in dsLib.
    ''' </summary>
    Private Function UpdateCoverImageDetails(ByVal recordId As Integer, _
                                             ByVal imageFilePath As String, _
                                             ByVal dsLib As ElvaRiaVideo) As Boolean

        Dim video As ElvaRiaVideo.CV_VideosRow = dsLib.CV_Videos.FirstOrDefault(Function(r) r.ID = recordId)
        If video IsNot Nothing Then
            Dim dsFile As DataSet = dsLib

            Dim imageFileName As String = String.Empty
            If Not String.IsNullOrEmpty(imageFilePath) Then
                imageFileName = recordId & Path.GetExtension(imageFilePath)
            End If
            video.CoverImageFile = imageFileName

            Update(dsFile, dsLib.CV_Videos.TableName)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Refresh the resource details, such as file size and checksum
    ''' </summary>
    ''' <param name="intRecordID">The video object record ID</param>
    Private Function RefreshResourceDetails(ByVal intRecordID As Integer) As Boolean

        ' Class variable objects
        Dim strSQL As String = String.Empty

        ' Fills in FileSize and Checksum for the record's resources by measuring temp copies of
        ' their files under BinaryDataPath\Resources.
        Dim dsLib As ElvaRiaVideo = Nothing
        Dim calculator As CvCalculator = Nothing
        Dim fileCopier As CvFileCopier = Nothing

        Try

            dsLib = New ElvaRiaVideo
            dsLib.EnforceConstraints = False
            Dim dsFile As DataSet = dsLib
            calculator = New CvCalculator
            fileCopier = New CvFileCopier

            strSQL = "SELECT * FROM {0} WHERE VideoID = {1} ORDER BY ResourceOrder, ID "
            strSQL = String.Format(strSQL, dsLib.CV_Resources.TableName, intRecordID)
            Fill(dsLib, dsLib.CV_Resources.TableName, strSQL)
            ' Only resources with an empty checksum are examined. Rows that already have one are
            ' left as they are, including their FileSize.
            For Each resourceRow As ElvaRiaVideo.CV_ResourcesRow In dsLib.CV_Resources.Rows

                Dim isUnknownInfo As Boolean = False
                Dim resourceFilePath As String = Nothing
                Dim tmpResourceFilePath As String = Nothing
                Dim fileInfo As System.IO.FileInfo = Nothing

                Try

                    If String.IsNullOrEmpty(resourceRow.Checksum) Then
                        isUnknownInfo = True
                    End If

                    If isUnknownInfo Then
                        ' Resource files are named by the ID followed by the Filename column,
                        ' which InsertResourceDetails fills with the resource's extension. For
                        ' example, resource 40 with .pdf is Resources\40.pdf.
                        resourceFilePath = Path.Combine(Me.binaryDirPath, "Resources\", String.Format("{0}{1}", resourceRow.ID, resourceRow.Filename))
                        If File.Exists(resourceFilePath) Then
                            ' All measuring works on the temp copy, which the inner Finally
                            ' deletes. A missing library file leaves tmpResourceFilePath as
                            ' Nothing, and the row is skipped.
                            tmpResourceFilePath = Me.ctrlTmpFiles.GetTempFile
                            fileCopier.CopyFile(resourceFilePath, tmpResourceFilePath, True)
                        End If
                    End If

                    ' Update the details
                    If Not String.IsNullOrEmpty(tmpResourceFilePath) AndAlso File.Exists(tmpResourceFilePath) Then
                        fileInfo = New System.IO.FileInfo(tmpResourceFilePath)
                        ' FileSize is stored in whole kilobytes by integer division: 5000 bytes
                        ' gives 4, and anything under 1024 bytes gives 0.
                        resourceRow.FileSize = fileInfo.Length \ 1024

                        If String.IsNullOrEmpty(resourceRow.Checksum) Then
                            Dim tmpFileChecksum As String = calculator.MD5CalcFile(tmpResourceFilePath)
                            If Not String.IsNullOrEmpty(tmpFileChecksum) Then
                                resourceRow.Checksum = tmpFileChecksum
                            End If
                        End If
                    End If

                Catch ex As Threading.ThreadAbortException
                    ' Do nothing (exception usually arise from Response.End())
                    Throw

                Catch ex As Exception
                    ' A failure on one resource is logged and the loop moves on. That row keeps
                    ' whatever was changed before the error.
                    RecordMessage(ex, String.Format("An error occurred while getting resource's info. Resource ID: {0}", resourceRow.ID), "{1C5E4C7D-01DB-4140-AEDC-8BC815DB8C9F}")
                Finally
                    Try
                        If File.Exists(tmpResourceFilePath) Then
                            File.Delete(tmpResourceFilePath)
                        End If
                    Catch ex As Exception
                        RecordMessage(ex, String.Format("Failed to delete the resource temp file. Resource file temp path: {0}", tmpResourceFilePath), "{4D91205E-0146-4666-80AF-7F67187F7528}")
                    End Try
                End Try

            Next
            ' All changed rows are saved with one Update after the loop.
            Update(dsFile, dsLib.CV_Resources.TableName)
            Return True

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw

        Catch ex As Exception
            RecordMessage(ex, String.Format("Error occurred while updating resource details. ID: {0}", intRecordID), "{4C7AA254-AEFF-4937-B4A2-FF1F20950835}")
            Return False

        Finally
            If fileCopier IsNot Nothing Then
                fileCopier.Dispose()
            End If
            If calculator IsNot Nothing Then
                calculator.Dispose()
            End If
            If dsLib IsNot Nothing Then
                dsLib.Dispose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Remove the record from the library
    ''' </summary>
    ''' <param name="recordId">The ElvaRia record ID</param>
    Private Function RemoveVideoDetails(ByVal recordId As Integer) As Integer

        ' Deletes the CV_Videos row and returns the affected count, 0 if the ID did not exist.
        ' Errors are logged and rethrown after the connection is closed.
        Dim intRowsAffected As Integer = 0, strSQL As String = String.Empty

        Try

            strSQL = String.Format("DELETE FROM CV_Videos WHERE ID = {0} ", recordId)
            Using olecmd As New OleDb.OleDbCommand(strSQL, Me.hdlDataConn)
                Me.OpenConnection()
                intRowsAffected = olecmd.ExecuteNonQuery()
            End Using

            Return intRowsAffected

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw

        Catch ex As Exception
            RecordMessage(ex, "Error occurred while removing the video details. Record ID: " & recordId, "{241B909A-9F81-4e33-949E-2A16377EB59A}")
            Throw

        Finally
            Me.CloseConnection()

        End Try

    End Function

#End Region

#Region "Object Type Details"

    ''' <summary>
    ''' Adds one CV_AudioChapters row per audio item under clkPkg.ID and saves each row as soon as
    ''' it is added, so its generated ID can be copied back before the next item. Each item first
    ''' takes the package's PermissionValue. Returns False for a missing or empty list; errors
    ''' propagate after the dataset is disposed.
    ''' </summary>
    Private Function InsertAudioChapterDetails(ByVal clkPkg As ClkPackage) As Boolean

        Dim dsLib As ElvaRiaVideo = Nothing

        Try
            If clkPkg Is Nothing OrElse clkPkg.Audios Is Nothing OrElse clkPkg.Audios.Count = 0 Then
                Return False
            End If

            dsLib = New ElvaRiaVideo
            dsLib.EnforceConstraints = False
            Dim dsFile As DataSet = dsLib

            Me.PrimaryKey = "ID"
            For Each clkAudio In clkPkg.Audios
                clkAudio.Permission = clkPkg.PermissionValue

                Dim audioChapterRow As ElvaRiaVideo.CV_AudioChaptersRow = dsLib.CV_AudioChapters.NewCV_AudioChaptersRow
                audioChapterRow.AudioID = clkPkg.ID
                audioChapterRow.ChapterNumber = clkAudio.Number
                audioChapterRow.ChapterTime = clkAudio.Time
                audioChapterRow.ChapterTitle = clkAudio.Title
                audioChapterRow.FileExtension = clkAudio.Extension
                ' Size goes from bytes to whole kilobytes by integer division. For example,
                ' 3,500,000 bytes becomes 3417.
                audioChapterRow.FileSize = clkAudio.Size \ 1024
                audioChapterRow.FileStatus = clkAudio.FileStatus
                audioChapterRow.PermissionValue = clkAudio.Permission
                audioChapterRow.Checksum = clkAudio.Checksum

                dsLib.CV_AudioChapters.AddCV_AudioChaptersRow(audioChapterRow)
                ' Saving inside the loop is what makes audioChapterRow.ID available for this item.
                ' An ID of 0 or less leaves the item's ID as it was.
                Me.Update(dsFile, dsLib.CV_AudioChapters.TableName)
                If audioChapterRow.ID > 0 Then
                    clkAudio.ID = audioChapterRow.ID
                End If
            Next

            Return True

        Finally
            If dsLib IsNot Nothing Then dsLib.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Dataset variant: the same per-row insert into the caller's dsLib, without a Nothing check on
    ''' clkPkg.
    ''' </summary>
    Private Function InsertAudioChapterDetails(ByVal clkPkg As ClkPackage, _
                                               ByVal dsLib As ElvaRiaVideo) As Boolean

        Dim dsFile As DataSet = dsLib

        If clkPkg.Audios Is Nothing OrElse clkPkg.Audios.Count <= 0 Then
            Return False
        End If

        Me.PrimaryKey = "ID"
        For Each clkAudio In clkPkg.Audios
            clkAudio.Permission = clkPkg.PermissionValue

            Dim audioChapterRow As ElvaRiaVideo.CV_AudioChaptersRow = dsLib.CV_AudioChapters.NewCV_AudioChaptersRow
            audioChapterRow.AudioID = clkPkg.ID
            audioChapterRow.ChapterNumber = clkAudio.Number
            audioChapterRow.ChapterTime = clkAudio.Time
            audioChapterRow.ChapterTitle = clkAudio.Title
            audioChapterRow.FileExtension = clkAudio.Extension
            audioChapterRow.FileSize = clkAudio.Size \ 1024
            audioChapterRow.FileStatus = clkAudio.FileStatus
            audioChapterRow.PermissionValue = clkAudio.Permission
            audioChapterRow.Checksum = clkAudio.Checksum

            dsLib.CV_AudioChapters.AddCV_AudioChaptersRow(audioChapterRow)
            Me.Update(dsFile, dsLib.CV_AudioChapters.TableName)
            If audioChapterRow.ID > 0 Then
                clkAudio.ID = audioChapterRow.ID
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Adds one CV_ImageFiles row per image under clkPkg.ID, including its Rotate value. Each row
    ''' is saved as it is added so its ID can be copied back to the image. A missing or empty list
    ''' returns False.
    ''' </summary>
    Private Function InsertImageCollectionDetails(ByVal clkPkg As ClkPackage) As Boolean

        Dim calculator As CvCalculator = Nothing
        Dim dsLib As ElvaRiaVideo = Nothing

        Try
            If clkPkg Is Nothing OrElse clkPkg.Images Is Nothing OrElse clkPkg.Images.Count = 0 Then
                Return False
            End If

            calculator = New CvCalculator
            dsLib = New ElvaRiaVideo
            dsLib.EnforceConstraints = False
            Dim dsFile As DataSet = dsLib

            Me.PrimaryKey = "ID"
            For Each clkImage In clkPkg.Images
                clkImage.Permission = clkPkg.PermissionValue

                Dim imageFileRow As ElvaRiaVideo.CV_ImageFilesRow = dsLib.CV_ImageFiles.NewCV_ImageFilesRow
                imageFileRow.ImageID = clkPkg.ID
                imageFileRow.ImageNumber = clkImage.Number
                imageFileRow.ImageTitle = clkImage.Title
                imageFileRow.FileExtension = clkImage.Extension
                imageFileRow.FileSize = clkImage.Size \ 1024
                imageFileRow.FileStatus = clkImage.FileStatus
                imageFileRow.Rotate = clkImage.Rotate
                imageFileRow.PermissionValue = clkImage.Permission

                dsLib.CV_ImageFiles.AddCV_ImageFilesRow(imageFileRow)
                Me.Update(dsFile, dsLib.CV_ImageFiles.TableName)
                If imageFileRow.ID > 0 Then
                    clkImage.ID = imageFileRow.ID
                End If
            Next

            Return True

        Finally
            If dsLib IsNot Nothing Then dsLib.Dispose()
            If calculator IsNot Nothing Then calculator.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Dataset variant of the image insert, using the caller's dsLib and saving row by row.
    ''' </summary>
    Private Function InsertImageCollectionDetails(ByVal clkPkg As ClkPackage, _
                                                  ByVal dsLib As ElvaRiaVideo) As Boolean

        Dim dsFile As DataSet = dsLib

        If clkPkg.Images Is Nothing OrElse clkPkg.Images.Count <= 0 Then
            Return False
        End If

        Me.PrimaryKey = "ID"
        For Each clkImage In clkPkg.Images
            clkImage.Permission = clkPkg.PermissionValue

            Dim imageFileRow As ElvaRiaVideo.CV_ImageFilesRow = dsLib.CV_ImageFiles.NewCV_ImageFilesRow
            imageFileRow.ImageID = clkPkg.ID
            imageFileRow.ImageNumber = clkImage.Number
            imageFileRow.ImageTitle = clkImage.Title
            imageFileRow.FileExtension = clkImage.Extension
            imageFileRow.FileSize = clkImage.Size \ 1024
            imageFileRow.FileStatus = clkImage.FileStatus
            imageFileRow.Rotate = clkImage.Rotate
            imageFileRow.PermissionValue = clkImage.Permission

            dsLib.CV_ImageFiles.AddCV_ImageFilesRow(imageFileRow)
            Me.Update(dsFile, dsLib.CV_ImageFiles.TableName)
            If imageFileRow.ID > 0 Then
                clkImage.ID = imageFileRow.ID
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Adds one CV_LearningObjectFiles row per learning object, carrying EntryPoint, LORAXID and
    ''' VersionID. Each generated ID is copied back to its learning object. A missing or empty list
    ''' returns False.
    ''' </summary>
    Private Function InsertLearningObjectDetails(ByVal clkPkg As ClkPackage) As Boolean

        Dim calculator As CvCalculator = Nothing
        Dim dsLib As ElvaRiaVideo = Nothing

        Try
            If clkPkg Is Nothing OrElse clkPkg.LearningObjects Is Nothing OrElse clkPkg.LearningObjects.Count = 0 Then
                Return False
            End If

            calculator = New CvCalculator
            dsLib = New ElvaRiaVideo
            dsLib.EnforceConstraints = False
            Dim dsFile As DataSet = dsLib

            Me.PrimaryKey = "ID"
            For Each clkLearningObject In clkPkg.LearningObjects
                clkLearningObject.Permission = clkPkg.PermissionValue

                Dim learningObjectRow As ElvaRiaVideo.CV_LearningObjectFilesRow = dsLib.CV_LearningObjectFiles.NewCV_LearningObjectFilesRow
                learningObjectRow.LearningObjectID = clkPkg.ID
                learningObjectRow.FileExtension = clkLearningObject.Extension
                learningObjectRow.FileSize = clkLearningObject.Size \ 1024
                learningObjectRow.FileStatus = clkLearningObject.FileStatus
                learningObjectRow.EntryPoint = clkLearningObject.EntryPoint
                learningObjectRow.LORAXID = clkLearningObject.LoraxID
                learningObjectRow.VersionID = clkLearningObject.VersionID
                learningObjectRow.PermissionValue = clkLearningObject.Permission

                dsLib.CV_LearningObjectFiles.AddCV_LearningObjectFilesRow(learningObjectRow)
                Me.Update(dsFile, dsLib.CV_LearningObjectFiles.TableName)
                If learningObjectRow.ID > 0 Then
                    clkLearningObject.ID = learningObjectRow.ID
                End If
            Next

            Return True

        Finally
            If dsLib IsNot Nothing Then dsLib.Dispose()
            If calculator IsNot Nothing Then calculator.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Dataset variant of the learning object insert, using the caller's dsLib.
    ''' </summary>
    Private Function InsertLearningObjectDetails(ByVal clkPkg As ClkPackage, _
                                                 ByVal dsLib As ElvaRiaVideo) As Boolean

        Dim dsFile As DataSet = dsLib

        If clkPkg.LearningObjects Is Nothing OrElse clkPkg.LearningObjects.Count <= 0 Then
            Return False
        End If

        Me.PrimaryKey = "ID"
        For Each clkLearningObject In clkPkg.LearningObjects
            clkLearningObject.Permission = clkPkg.PermissionValue

            Dim learningObjectRow As ElvaRiaVideo.CV_LearningObjectFilesRow = dsLib.CV_LearningObjectFiles.NewCV_LearningObjectFilesRow
            learningObjectRow.LearningObjectID = clkPkg.ID
            learningObjectRow.FileExtension = clkLearningObject.Extension
            learningObjectRow.FileSize = clkLearningObject.Size \ 1024
            learningObjectRow.FileStatus = clkLearningObject.FileStatus
            learningObjectRow.EntryPoint = clkLearningObject.EntryPoint
            learningObjectRow.LORAXID = clkLearningObject.LoraxID
            learningObjectRow.VersionID = clkLearningObject.VersionID
            learningObjectRow.PermissionValue = clkLearningObject.Permission

            dsLib.CV_LearningObjectFiles.AddCV_LearningObjectFilesRow(learningObjectRow)
            Me.Update(dsFile, dsLib.CV_LearningObjectFiles.TableName)
            If learningObjectRow.ID > 0 Then
                clkLearningObject.ID = learningObjectRow.ID
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Adds one CV_PodcastEpisodes row per episode, keyed by VideoID = clkPkg.ID. Each row is saved
    ''' immediately so its ID can be copied back to the episode.
    ''' </summary>
    Private Function InsertPodcastEpisodeDetails(ByVal clkPkg As ClkPackage) As Boolean

        Dim calculator As CvCalculator = Nothing
        Dim dsLib As ElvaRiaVideo = Nothing

        Try
            If clkPkg Is Nothing OrElse clkPkg.PodcastEpisodes Is Nothing OrElse clkPkg.PodcastEpisodes.Count = 0 Then
                Return False
            End If

            calculator = New CvCalculator
            dsLib = New ElvaRiaVideo
            dsLib.EnforceConstraints = False
            Dim dsFile As DataSet = dsLib

            Me.PrimaryKey = "ID"
            For Each clkEpisode In clkPkg.PodcastEpisodes
                clkEpisode.Permission = clkPkg.PermissionValue

                Dim episodeRow As ElvaRiaVideo.CV_PodcastEpisodesRow = dsLib.CV_PodcastEpisodes.NewCV_PodcastEpisodesRow
                episodeRow.VideoID = clkPkg.ID
                episodeRow.SourceURL = clkEpisode.SourceURL
                episodeRow.Title = clkEpisode.Title
                episodeRow.PublishDate = clkEpisode.PublishDate
                episodeRow.Description = clkEpisode.Description
                ' Enabled is stored as 1 or 0 rather than as a Boolean.
                episodeRow.Enabled = IIf(clkEpisode.Enabled, 1, 0)
                episodeRow.Status = clkEpisode.Status
                episodeRow.PermissionValue = clkEpisode.Permission

                dsLib.CV_PodcastEpisodes.AddCV_PodcastEpisodesRow(episodeRow)
                Me.Update(dsFile, dsLib.CV_PodcastEpisodes.TableName)
                If episodeRow.ID > 0 Then
                    clkEpisode.ID = episodeRow.ID
                End If
            Next

            Return True

        Finally
            If dsLib IsNot Nothing Then dsLib.Dispose()
            If calculator IsNot Nothing Then calculator.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Dataset variant of the episode insert, using the caller's dsLib.
    ''' </summary>
    Private Function InsertPodcastEpisodeDetails(ByVal clkPkg As ClkPackage, _
                                                 ByVal dsLib As ElvaRiaVideo) As Boolean

        Dim dsFile As DataSet = dsLib

        If clkPkg.PodcastEpisodes Is Nothing OrElse clkPkg.PodcastEpisodes.Count <= 0 Then
            Return False
        End If

        Me.PrimaryKey = "ID"
        For Each clkEpisode In clkPkg.PodcastEpisodes
            clkEpisode.Permission = clkPkg.PermissionValue

            Dim episodeRow As ElvaRiaVideo.CV_PodcastEpisodesRow = dsLib.CV_PodcastEpisodes.NewCV_PodcastEpisodesRow
            episodeRow.VideoID = clkPkg.ID
            episodeRow.SourceURL = clkEpisode.SourceURL
            episodeRow.Title = clkEpisode.Title
            episodeRow.PublishDate = clkEpisode.PublishDate
            episodeRow.Description = clkEpisode.Description
            episodeRow.Enabled = IIf(clkEpisode.Enabled, 1, 0)
            episodeRow.Status = clkEpisode.Status
            episodeRow.PermissionValue = clkEpisode.Permission

            dsLib.CV_PodcastEpisodes.AddCV_PodcastEpisodesRow(episodeRow)
            Me.Update(dsFile, dsLib.CV_PodcastEpisodes.TableName)
            If episodeRow.ID > 0 Then
                clkEpisode.ID = episodeRow.ID
            End If
        Next

        Return True

    End Function

#End Region

#Region "Resource Information"

    ''' <summary>
    ''' Unlike the per-row inserts, all resource rows are added first and saved with a single
    ''' Update. The IDs are then copied back by position.
    ''' </summary>
    Private Function InsertResourceDetails(ByVal clkPkg As ClkPackage) As Boolean

        Dim calculator As CvCalculator = Nothing
        Dim dsLib As ElvaRiaVideo = Nothing

        Try
            If clkPkg Is Nothing OrElse clkPkg.Resources Is Nothing OrElse clkPkg.Resources.Count = 0 Then
                Return False
            End If

            calculator = New CvCalculator
            dsLib = New ElvaRiaVideo
            dsLib.EnforceConstraints = False
            Dim dsFile As DataSet = dsLib

            Me.PrimaryKey = "ID"
            For Each clkResource In clkPkg.Resources
                clkResource.Permission = clkPkg.PermissionValue

                Dim resourceRow As ElvaRiaVideo.CV_ResourcesRow = dsLib.CV_Resources.NewCV_ResourcesRow
                resourceRow.VideoID = clkPkg.ID
                resourceRow.ResourceTitle = clkResource.Title
                ' The Filename column receives only the extension. The disk name is later formed
                ' as the ID plus this value.
                resourceRow.Filename = clkResource.Extension
                resourceRow.FileSize = clkResource.Size \ 1024
                resourceRow.ResourceOrder = clkResource.Number
                ' A Nothing checksum is stored as an empty string, which RefreshResourceDetails
                ' treats as unknown and fills in later.
                resourceRow.Checksum = IIf(String.IsNullOrEmpty(clkResource.Checksum), String.Empty, clkResource.Checksum)
                resourceRow.PermissionValue = clkResource.Permission
                dsLib.CV_Resources.AddCV_ResourcesRow(resourceRow)
            Next
            Me.Update(dsFile, dsLib.CV_Resources.TableName)

            ' Update resource id in clkPkg
            For i As Integer = 0 To clkPkg.Resources.Count - 1
                ' Row i belongs to Resources(i) because the dataset is new and rows were added in
                ' list order. This relies on Update having written the generated IDs into the
                ' rows.
                Dim cvResourceRow As ElvaRiaVideo.CV_ResourcesRow = dsLib.CV_Resources.Rows(i)
                clkPkg.Resources(i).ID = cvResourceRow.ID
            Next

            Return True

        Finally
            If dsLib IsNot Nothing Then dsLib.Dispose()
            If calculator IsNot Nothing Then calculator.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Dataset variant. It saves each resource row as it is added and copies its ID only when the
    ''' ID is positive.
    ''' </summary>
    Private Function InsertResourceDetails(ByVal clkPkg As ClkPackage, _
                                           ByVal dsLib As ElvaRiaVideo) As Boolean

        Dim dsFile As DataSet = dsLib

        If clkPkg.Resources Is Nothing OrElse clkPkg.Resources.Count <= 0 Then
            Return False
        End If

        Me.PrimaryKey = "ID"
        For Each clkResource In clkPkg.Resources
            clkResource.Permission = clkPkg.PermissionValue

            Dim resourceRow As ElvaRiaVideo.CV_ResourcesRow = dsLib.CV_Resources.NewCV_ResourcesRow
            resourceRow.VideoID = clkPkg.ID
            resourceRow.ResourceTitle = clkResource.Title
            resourceRow.Filename = clkResource.Extension
            resourceRow.FileSize = clkResource.Size \ 1024
            resourceRow.ResourceOrder = clkResource.Number
            resourceRow.Checksum = IIf(String.IsNullOrEmpty(clkResource.Checksum), String.Empty, clkResource.Checksum)
            resourceRow.PermissionValue = clkResource.Permission

            dsLib.CV_Resources.AddCV_ResourcesRow(resourceRow)
            Me.Update(dsFile, dsLib.CV_Resources.TableName)
            If resourceRow.ID > 0 Then
                clkResource.ID = resourceRow.ID
            End If
        Next

        Return True

    End Function

#End Region

#Region "Series Information"

    ''' <summary>
    ''' Acts only on a package whose series has a name but no ID yet. It finds the series by name or
    ''' inserts it, links the record, and then stores the ID on clkPkg.Series. A series that already
    ''' has an ID was linked by the main-row insert or update, so this returns False.
    ''' </summary>
    Private Function UpdateSeriesDetails(ByVal clkPkg As ClkPackage) As Boolean

        If clkPkg Is Nothing OrElse clkPkg.Series Is Nothing Then
            Return False
        ElseIf clkPkg.Series.ID > 0 Then
            Return False
        ElseIf String.IsNullOrEmpty(clkPkg.Series.Name) Then
            Return False
        End If

        ' The table check runs once per process, and later calls reuse the Shared result.
        If Not seriesTableAvailable.HasValue Then
            seriesTableAvailable = HasColumn("CV_Series", "ID")
        End If
        If Not seriesTableAvailable Then
            Return False
        End If

        Dim seriesId As Integer = 0
        ' The name lookup comes first, so repeated names reuse one series row. A new row is added
        ' only when no match comes back (ID 0).
        seriesId = GetSeriesIdByName(clkPkg.Series.Name)
        If seriesId <= 0 Then
            seriesId = InsertNewSeries(clkPkg.Series.Name)
        End If
        ' clkPkg.Series.ID changes only when the record row was really updated, so a failed link
        ' leaves the series marked as unsaved.
        If seriesId > 0 AndAlso UpdateRecordSeriesId(clkPkg.ID, seriesId) Then
            clkPkg.Series.ID = seriesId
        End If

        Return True

    End Function

    ''' <summary>
    ''' Dataset variant. The name match ignores case but only covers CV_Series rows already in
    ''' dsLib, and nothing changes unless the record's row is in dsLib too.
    ''' </summary>
    Private Function UpdateSeriesDetails(ByVal clkPkg As ClkPackage, _
                                         ByVal dsLib As ElvaRiaVideo) As Boolean

        If clkPkg Is Nothing OrElse clkPkg.Series Is Nothing Then
            Return False
        ElseIf clkPkg.Series.ID > 0 Then
            Return False
        ElseIf String.IsNullOrEmpty(clkPkg.Series.Name) Then
            Return False
        End If

        If Not seriesTableAvailable.HasValue Then
            seriesTableAvailable = HasColumn("CV_Series", "ID")
        End If
        If Not seriesTableAvailable Then
            Return False
        End If

        Dim seriesName As String = clkPkg.Series.Name
        Dim videoRow As ElvaRiaVideo.CV_VideosRow = dsLib.CV_Videos.FirstOrDefault(Function(r) clkPkg.ID = r.ID)
        Dim seriesRow As ElvaRiaVideo.CV_SeriesRow = dsLib.CV_Series.FirstOrDefault(Function(r) String.Compare(seriesName, r.SeriesTitle, True) = 0)
        If videoRow IsNot Nothing Then
            Dim dsFile As DataSet = dsLib
            ' A new series row is saved first, so its generated ID exists before it is written
            ' into the video row.
            If seriesRow Is Nothing Then
                seriesRow = dsLib.CV_Series.NewCV_SeriesRow
                seriesRow.SeriesTitle = seriesName
                dsLib.CV_Series.AddCV_SeriesRow(seriesRow)
                Update(dsFile, dsLib.CV_Series.TableName)
            End If
            videoRow.SeriesID = seriesRow.ID
            Update(dsFile, dsLib.CV_Videos.TableName)
            ' Both SeriesID and Series.ID on the package receive the ID, keeping the two in step.
            clkPkg.SeriesID = seriesRow.ID
            clkPkg.Series.ID = seriesRow.ID
        End If

        Return True

    End Function

    ''' <summary>
    ''' Inserts one CV_Series row through a private dataset and returns its generated ID, or 0 for
    ''' an empty name.
    ''' </summary>
    Private Function InsertNewSeries(ByVal seriesName As String) As Integer

        If String.IsNullOrEmpty(seriesName) Then
            Return 0
        End If

        Dim seriesId As Integer = 0
        Me.PrimaryKey = "ID"
        Using dsLib As New ElvaRiaVideo
            dsLib.EnforceConstraints = False
            Dim dsFile As DataSet = dsLib

            Dim seriesRow As ElvaRiaVideo.CV_SeriesRow = dsLib.CV_Series.NewCV_SeriesRow
            seriesRow.SeriesTitle = seriesName
            dsLib.CV_Series.AddCV_SeriesRow(seriesRow)
            Update(dsFile, dsLib.CV_Series.TableName)
            seriesId = seriesRow.ID
        End Using

        Return seriesId

    End Function

    Private Function UpdateRecordSeriesId(ByVal recordId As Integer, ByVal seriesId As Integer) As Boolean

        Dim intRowNum As Integer = 0
        Dim strSQL As String = Nothing

        Try
            ' Sets SeriesID on one CV_Videos row by SQL and reports whether a row changed. The
            ' connection is closed in Finally, and errors reach the caller.
            strSQL = String.Format("UPDATE CV_Videos SET SeriesID={0} WHERE ID={1}", seriesId, recordId)
            Me.OpenConnection()

            Using olecmd As New OleDb.OleDbCommand(strSQL, Me.hdlDataConn)
                intRowNum = olecmd.ExecuteNonQuery()
            End Using

            Return (intRowNum > 0)

        Finally
            Me.CloseConnection()

        End Try

    End Function

    Private Function GetSeriesIdByName(ByVal seriesName As String) As Integer

        Dim seriesId As Integer = 0
        Dim strSQL As String = Nothing

        Try
            ' Matches titles through LIKE and returns the first row's ID, or 0 when none matches.
            ' Double quotes in the name are doubled to keep it inside the quoted literal.
            strSQL = String.Format("SELECT * FROM CV_Series WHERE SeriesTitle LIKE ""{0}""", seriesName.Replace("""", """"""))
            Me.OpenConnection()

            Using olecmd As New OleDb.OleDbCommand(strSQL, Me.hdlDataConn)
                Using reader As OleDb.OleDbDataReader = olecmd.ExecuteReader()
                    If reader IsNot Nothing AndAlso reader.Read() Then
                        CvdbReader.TryToGetIntValue(reader, "ID", seriesId)
                    End If
                End Using
            End Using

            Return seriesId

        Finally
            Me.CloseConnection()

        End Try

    End Function

#End Region

#Region "Tag Information"

    ''' <summary>
    ''' Update the record tag details
    ''' </summary>
    ''' <param name="recordId">The record id</param>
    ''' <param name="newTagList">The record tag list</param>
    Public Function UpdateRecordTagDetails(ByVal recordId As Integer, _
                                           ByVal newTagList As List(Of CvTag)) As Boolean

        ' Makes the record's tag maps match newTagList: each named tag is found or created and
        ' mapped to the record, and any existing map whose tag is no longer listed is deleted.
        ' newTagList is edited in place, so the caller's list ends up holding only distinct tags
        ' that have IDs.
        Dim index As Integer = 0
        Dim existingTagList As New List(Of Integer)
        Dim tagList As New Dictionary(Of Integer, CvTag)
        Dim dsLib As New ElvaRiaVideo
        dsLib.EnforceConstraints = False

        ' An invalid ID or a Nothing list returns False before any database access.
        If recordId <= 0 OrElse newTagList Is Nothing Then
            Return False
        End If

        If Not tagTableAvailable.HasValue Then
            tagTableAvailable = HasColumn("CV_Tags", "ID") AndAlso HasColumn("CV_TagMaps", "ID")
        End If
        If Not tagTableAvailable Then
            Return False
        End If

        ' The whole library tag list is loaded once and shared by every CreateTagIfNotExists call
        ' in the loop, which also adds newly created tags to it.
        Using collectionReader As New CvdbCollectionReader(DataSource)
            tagList = collectionReader.GetLibraryTagList()
        End Using

        ' The index moves forward only when a tag is kept, because RemoveAt shifts the next entry
        ' into the same index. For example, [x, x, unnamed] keeps the first x (say ID 5), drops
        ' the second x because 5 is already in existingTagList, and drops the unnamed entry.
        While index < newTagList.Count
            Dim newTag As CvTag = newTagList(index)
            If newTag IsNot Nothing AndAlso Not String.IsNullOrEmpty(newTag.Name) Then
                UpdateRecordTagDetails(recordId, newTag, dsLib, tagList)
                If newTag.ID > 0 AndAlso Not existingTagList.Contains(newTag.ID) Then
                    existingTagList.Add(newTag.ID)
                    index += 1
                Else
                    newTagList.RemoveAt(index)
                End If
            Else
                newTagList.RemoveAt(index)
            End If
        End While

        ' existingTagList now holds the tag IDs to keep, and every other map for this record is
        ' deleted.
        RemoveDeletedRecordTags(recordId, existingTagList, dsLib)
        Return True

    End Function

    Public Function UpdateRecordTagDetails(ByVal clkPkg As ClkPackage) As Boolean

        ' Delegates with the package's own Tags list, which is therefore pruned in place.
        Return UpdateRecordTagDetails(clkPkg.ID, clkPkg.Tags)

    End Function

    ''' <summary>
    ''' Dataset variant that works only on the CV_Tags and CV_TagMaps rows already in dsLib. New
    ''' tags are matched by title, missing tags and maps are added, and maps for tags no longer
    ''' listed are deleted.
    ''' </summary>
    Private Function UpdateRecordTagDetails(ByVal clkPkg As ClkPackage, _
                                            ByVal dsLib As ElvaRiaVideo) As Boolean

        Dim dsFile As DataSet = dsLib

        If Not tagTableAvailable.HasValue Then
            tagTableAvailable = HasColumn("CV_Tags", "ID") AndAlso HasColumn("CV_TagMaps", "ID")
        End If
        If Not tagTableAvailable Then
            Return False
        End If

        ' Match the new tags with the existing tags by title
        For Each newTag In clkPkg.Tags.Where(Function(t) t.ID <= 0)
            ' A new tag whose title matches a loaded tag, ignoring case, takes that tag's ID and
            ' stored spelling, so no second tag row is created for it.
            Dim tagName As String = newTag.Name
            Dim existingTagRow As ElvaRiaVideo.CV_TagsRow = dsLib.CV_Tags.FirstOrDefault(Function(r) String.Compare(tagName, r.TagTitle, True) = 0)
            If existingTagRow IsNot Nothing Then
                newTag.ID = existingTagRow.ID
                newTag.Name = existingTagRow.TagTitle
            End If
        Next

        ' Add the tags that are not mapped to the record yet
        Dim tagMapRows As IEnumerable(Of ElvaRiaVideo.CV_TagMapsRow) = dsLib.CV_TagMaps.Where(Function(r) clkPkg.ID = r.VideoID)
        ' Left outer join of the package's tags with this record's maps, keeping only tags that
        ' have no map row. These are the tags still to link.
        Dim unmappedTags As IEnumerable(Of CvTag) = From tag In clkPkg.Tags _
                                                    Group Join tagMapRow In tagMapRows On tag.ID Equals tagMapRow.TagID Into tagMapGroup = Group _
                                                    From tagMapRowInGroup In tagMapGroup.DefaultIfEmpty() _
                                                    Where tagMapRowInGroup Is Nothing _
                                                    Select tag
        For Each newTag In unmappedTags
            ' A tag still without an ID is inserted and saved on its own, so its generated ID can
            ' go into the map row.
            If newTag.ID <= 0 Then
                Dim newTagRow As ElvaRiaVideo.CV_TagsRow = dsLib.CV_Tags.NewCV_TagsRow
                newTagRow.TagTitle = newTag.Name
                dsLib.CV_Tags.AddCV_TagsRow(newTagRow)
                Update(dsFile, dsLib.CV_Tags.TableName)
                newTag.ID = newTagRow.ID
            End If

            Dim newMapRow As ElvaRiaVideo.CV_TagMapsRow = dsLib.CV_TagMaps.NewCV_TagMapsRow
            newMapRow.VideoID = clkPkg.ID
            newMapRow.TagID = newTag.ID
            dsLib.CV_TagMaps.AddCV_TagMapsRow(newMapRow)
        Next
        ' New map rows are saved together after the loop.
        Update(dsFile, dsLib.CV_TagMaps.TableName)

        ' Remove the tag maps that are no longer in the tag list
        tagMapRows = dsLib.CV_TagMaps.Where(Function(r) r.VideoID = clkPkg.ID)
        ' The reverse join keeps map rows whose TagID matches no package tag. The maps added above
        ' match their tags and so are not deleted.
        Dim removedTagMaps As IEnumerable(Of ElvaRiaVideo.CV_TagMapsRow) = From tagMapRow In tagMapRows _
                                                                             Group Join tag In clkPkg.Tags On tagMapRow.TagID Equals tag.ID Into tagGroup = Group _
                                                                             From tagInGroup In tagGroup.DefaultIfEmpty() _
                                                                             Where tagInGroup Is Nothing _
                                                                             Select tagMapRow
        For Each removedMapRow In removedTagMaps
            removedMapRow.Delete()
        Next
        Update(dsFile, dsLib.CV_TagMaps.TableName)

        Return True

    End Function

    ''' <summary>
    ''' Gives a tag without an ID the ID of a library tag with the same Name from tagList, or
    ''' creates a CV_Tags row for it. Returns True only when a row was created; a tag that already
    ''' had an ID, or was found in the list, gives False.
    ''' </summary>
    Private Function CreateTagIfNotExists(ByVal newClkTag As CvTag, _
                                          ByVal dsLib As ElvaRiaVideo, _
                                          ByVal tagList As Dictionary(Of Integer, CvTag)) As Boolean

        If newClkTag.ID <= 0 Then
            ' Look for the tag in the library tag list
            If tagList IsNot Nothing Then
                For Each tagItem In tagList
                    If tagItem.Value.Name = newClkTag.Name Then
                        newClkTag.ID = tagItem.Value.ID
                        Exit For
                    End If
                Next
            End If

            ' Create a new tag
            If newClkTag.ID <= 0 Then
                Dim dsFile As DataSet = dsLib
                Dim tagRow As ElvaRiaVideo.CV_TagsRow = Nothing
                tagRow = dsLib.CV_Tags.NewCV_TagsRow
                tagRow.TagTitle = newClkTag.Name
                dsLib.CV_Tags.AddCV_TagsRow(tagRow)
                Me.PrimaryKey = "ID"
                Update(dsFile, dsLib.CV_Tags.TableName)
                newClkTag.ID = tagRow.ID
                ' Adding the new tag to tagList lets a later tag with the same name in the same
                ' call reuse it instead of creating another row.
                tagList.Add(newClkTag.ID, newClkTag)
                Return True
            End If
        End If

        Return False

    End Function

    Private Function UpdateRecordTagDetails(ByVal intRecordId As Integer, _
                                            ByVal newClkTag As CvTag, _
                                            ByVal dsLib As ElvaRiaVideo, _
                                            ByVal tagList As Dictionary(Of Integer, CvTag)) As Boolean

        ' Ensures the tag exists, then adds a map row only when a COUNT query finds none for this
        ' tag and record, so repeating the same pair adds one map. The result is True in every
        ' case.
        CreateTagIfNotExists(newClkTag, dsLib, tagList)

        If intRecordId > 0 AndAlso newClkTag.ID > 0 Then
            Dim strSQL As String = String.Empty
            Dim dsFile As DataSet = dsLib

            strSQL = String.Format("SELECT COUNT(ID) FROM CV_TagMaps WHERE TagID = {0} AND VideoID = {1} ", newClkTag.ID, intRecordId)
            If ExecuteScalar(Of Integer)(strSQL) = 0 Then
                Dim tagMapRow As ElvaRiaVideo.CV_TagMapsRow = Nothing
                tagMapRow = dsLib.CV_TagMaps.NewCV_TagMapsRow
                tagMapRow.VideoID = intRecordId
                tagMapRow.TagID = newClkTag.ID
                dsLib.CV_TagMaps.AddCV_TagMapsRow(tagMapRow)
                Me.PrimaryKey = "ID"
                ' Each map row is saved at once, so the COUNT query for the next tag already sees
                ' it in the database.
                Update(dsFile, dsLib.CV_TagMaps.TableName)
            End If
        End If

        Return True

    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Delete the record tags, and the tags that no other record uses
    ''' </summary>
    ''' <param name="intRecordId">The record id</param>
    Private Sub RemoveRecordTags(ByVal intRecordId As Integer)

        Dim tagId As Integer = 0
        Dim strSQL As String = Nothing
        Dim objX As Object = Nothing

        Try
            ' Walks the record's tags one at a time in ascending TagID order, using the last TagID
            ' as a cursor. For example, tags 3 and 7 give TOP 1 with TagID > 0, which is 3, then
            ' TagID > 3, which is 7, then no row, and the loop ends.
            Do
                ' Get the next tag of the record
                strSQL = String.Format("SELECT TOP 1 TagID FROM CV_TagMaps WHERE VideoID = {0} AND TagID > {1} ORDER BY TagID ASC", intRecordId, tagId)
                objX = ExecuteScalar(strSQL)
                If objX Is Nothing OrElse Not IsNumeric(objX) Then
                    Exit Do
                End If

                Dim intRecordCount As Integer = 0
                tagId = Integer.Parse(objX.ToString)

                ' Check whether other records use the same tag
                strSQL = String.Format("SELECT COUNT(ID) FROM CV_TagMaps WHERE VideoID <> {0} AND TagID = {1} GROUP BY TagID", intRecordId, tagId)
                ' With GROUP BY, a tag that no other record uses returns no row rather than 0. A
                ' non-numeric result leaves intRecordCount at 0, so the tag is deleted.
                objX = ExecuteScalar(strSQL)
                If objX IsNot Nothing AndAlso IsNumeric(objX) Then
                    intRecordCount = Integer.Parse(objX.ToString)
                End If

                If intRecordCount = 0 Then
                    ' No other record found. Delete the tag.
                    strSQL = String.Format("DELETE FROM CV_Tags WHERE ID = {0}", tagId)
                    ExecuteNonQuery(strSQL)
                End If

                ' The map is deleted in every case, whether or not the tag itself was kept.
                strSQL = String.Format("DELETE FROM CV_TagMaps WHERE VideoID = {0} AND TagID = {1}", intRecordId, tagId)
                ExecuteNonQuery(strSQL)
            Loop

        Catch ex As Exception
            ' Errors end the walk and are logged but not rethrown, so RemoveVideoFromLibrary
            ' carries on to the series and the record.
            RecordMessage(ex, Nothing, "{7240D879-0155-4415-9172-A8F589FEEA81}")
        End Try

    End Sub

    ''' <summary>
    ''' Delete the record series info, if necessary
    ''' </summary>
    ''' <param name="intRecordId">The record id</param>
    Private Sub RemoveRecordSeries(ByVal intRecordId As Integer)

        ' Deletes the record's series only when no other CV_Videos row refers to it. The record's
        ' own row is left for RemoveVideoDetails.
        Dim objX As Object = Nothing
        Dim seriesId As Integer = 0, intRecordCount As Integer = 0
        Dim strSQL As String = Nothing

        Try
            ' Get the series id from Video table
            strSQL = String.Format("SELECT SeriesID FROM CV_Videos WHERE ID = {0}", intRecordId)
            objX = ExecuteScalar(strSQL)

            ' A SeriesID that is not numeric, as with a missing row or a null value, skips the
            ' series check entirely.
            If objX IsNot Nothing AndAlso IsNumeric(objX) Then
                ' Check whether there are other records within the same series
                seriesId = Integer.Parse(objX.ToString)
                ' As in RemoveRecordTags, GROUP BY returns no row when no other record matches.
                ' That leaves the count at 0, and the series is deleted.
                strSQL = String.Format("SELECT COUNT(ID) FROM CV_Videos WHERE ID <> {0} AND SeriesID = {1} GROUP BY SeriesID", intRecordId, seriesId)
                objX = ExecuteScalar(strSQL)

                If objX IsNot Nothing AndAlso IsNumeric(objX) Then
                    intRecordCount = Integer.Parse(objX.ToString)
                End If

                If intRecordCount = 0 Then
                    ' No other record found. Delete the series.
                    strSQL = String.Format("DELETE FROM CV_Series WHERE ID = {0}", seriesId)
                    ExecuteNonQuery(strSQL)
                End If
            End If

        Catch ex As Exception
            ' Logged but not rethrown, so removal of the record continues.
            RecordMessage(ex, Nothing, "{9D3B08CE-EC2E-46c3-B9C9-204C1E2CD642}")
        End Try

    End Sub

    ''' <summary>
    ''' Remove a resource/attachement from the database
    ''' </summary>
    ''' <param name="resourceId">The resource id</param>
    ''' <remarks></remarks>
    Private Function RemoveResourceDetails(ByVal resourceId As Integer) As Integer

        ' Deletes one CV_Resources row by ID and returns the affected count. Failures are logged
        ' and rethrown, and RemoveVideoFromLibrary catches them per resource.
        Dim intRowsAffected As Integer = 0, strSQL As String = String.Empty

        Try

            strSQL = "DELETE FROM CV_Resources WHERE ID = " & resourceId & " "
            Using olecmd As New OleDb.OleDbCommand(strSQL, Me.hdlDataConn)
                Me.OpenConnection()
                intRowsAffected = olecmd.ExecuteNonQuery()
            End Using

            Return intRowsAffected

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw

        Catch ex As Exception
            RecordMessage(ex, "Error occurred while removing the resource details. Record ID: " & resourceId, "{617FBAC9-7620-4a82-83C4-390B899E6C83}")
            Throw

        Finally
            Me.CloseConnection()

        End Try

    End Function

    ''' <summary>
    ''' Remove the deleted tag map details from database
    ''' </summary>
    ''' <param name="recordId"></param>
    ''' <param name="existingTagList"></param>
    ''' <param name="dsLib"></param>
    Private Function RemoveDeletedRecordTags(ByVal recordId As Integer, _
                                             ByVal existingTagList As List(Of Integer), _
                                             ByVal dsLib As ElvaRiaVideo) As Boolean

        ' Reloads this record's maps from the database and deletes those whose TagID is not in
        ' existingTagList. A Nothing list returns False.
        Dim strSQL As String = String.Empty

        ' Remove the deleted tag list
        If existingTagList Is Nothing Then
            Return False
        End If

        Dim dsFile As DataSet = dsLib
        ' Rows.Clear drops the map rows added earlier in memory, which were already saved one by
        ' one. The Fill that follows then starts from an empty table, and each stored map appears
        ' once.
        dsLib.CV_TagMaps.Rows.Clear()

        strSQL = String.Format("SELECT * FROM CV_TagMaps WHERE VideoID = {0} ORDER BY TagID ASC", recordId)
        Fill(dsFile, dsLib.CV_TagMaps.TableName, strSQL)
        For Each tagMapRow As ElvaRiaVideo.CV_TagMapsRow In dsLib.CV_TagMaps.Rows
            If Not existingTagList.Contains(tagMapRow.TagID) Then
                tagMapRow.Delete()
            End If
        Next

        Me.Update(dsFile, dsLib.CV_TagMaps.TableName)
        Return True

    End Function

#End Region

#Region "Chapter Information"

    ''' <summary>
    ''' Adds all chapter rows first and saves them with one Update, then copies the generated IDs
    ''' back by position.
    ''' </summary>
    Private Function InsertVideoChapterDetails(ByVal clkPkg As ClkPackage) As Boolean

        ' Initialize calculator
        Dim calculator As New CvCalculator
        Dim dsLib As ElvaRiaVideo = New ElvaRiaVideo
        dsLib.EnforceConstraints = False
        Dim dsFile As DataSet = dsLib

        Try
            If clkPkg Is Nothing OrElse clkPkg.Chapters Is Nothing OrElse clkPkg.Chapters.Count = 0 Then
                Return False
            End If

            Me.PrimaryKey = "ID"
            For Each clkChapter In clkPkg.Chapters
                clkChapter.Permission = clkPkg.PermissionValue
                Dim videoChapterRow As ElvaRiaVideo.CV_VideoChaptersRow = dsLib.CV_VideoChapters.NewCV_VideoChaptersRow
                videoChapterRow.VideoID = clkPkg.ID
                videoChapterRow.ChapterNumber = clkChapter.Number
                videoChapterRow.ChapterTime = clkChapter.Time
                videoChapterRow.ChapterTitle = clkChapter.Title
                videoChapterRow.FileExtension = clkChapter.Extension
                videoChapterRow.FileSize = clkChapter.Size \ 1024
                videoChapterRow.Checksum = IIf(String.IsNullOrEmpty(clkChapter.Checksum), String.Empty, clkChapter.Checksum)
                videoChapterRow.PermissionValue = clkChapter.Permission
                ' SubtitleAvailable is 1 when the chapter has a subtitle file object, and 0
                ' otherwise.
                videoChapterRow.SubtitleAvailable = IIf(clkChapter.SubtitleFile Is Nothing, 0, 1)
                dsLib.CV_VideoChapters.AddCV_VideoChaptersRow(videoChapterRow)
            Next
            Me.Update(dsFile, dsLib.CV_VideoChapters.TableName)

            ' Update chapter id in clkPkg
            For i As Integer = 0 To clkPkg.Chapters.Count - 1
                Dim cvChapterRow As ElvaRiaVideo.CV_VideoChaptersRow = dsLib.CV_VideoChapters.Rows(i)
                Dim clkChapter As ClkPackage.Chapter = clkPkg.Chapters(i)
                ' The position mapping is checked by comparing titles, ignoring case. A mismatch
                ' throws rather than give a chapter another chapter's ID.
                If String.Compare(cvChapterRow.ChapterTitle, clkChapter.Title, True) <> 0 Then
                    Throw New Exception("Chapter insert order is changed.")
                Else
                    clkChapter.ID = cvChapterRow.ID
                End If
            Next

            Return True

        Finally
            If dsLib IsNot Nothing Then dsLib.Dispose()
            If calculator IsNot Nothing Then calculator.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Dataset variant. It saves each chapter row as it is added and copies its ID only when the ID
    ''' is positive.
    ''' </summary>
    Private Function InsertVideoChapterDetails(ByVal clkPkg As ClkPackage, _
                                               ByVal dsLib As ElvaRiaVideo) As Boolean

        Dim dsFile As DataSet = dsLib

        If clkPkg.Chapters Is Nothing OrElse clkPkg.Chapters.Count <= 0 Then
            Return False
        End If

        Me.PrimaryKey = "ID"
        For Each clkChapter In clkPkg.Chapters
            clkChapter.Permission = clkPkg.PermissionValue

            Dim videoChapterRow As ElvaRiaVideo.CV_VideoChaptersRow = dsLib.CV_VideoChapters.NewCV_VideoChaptersRow
            videoChapterRow.VideoID = clkPkg.ID
            videoChapterRow.ChapterNumber = clkChapter.Number
            videoChapterRow.ChapterTime = clkChapter.Time
            videoChapterRow.ChapterTitle = clkChapter.Title
            videoChapterRow.FileExtension = clkChapter.Extension
            videoChapterRow.FileSize = clkChapter.Size \ 1024
            videoChapterRow.Checksum = IIf(String.IsNullOrEmpty(clkChapter.Checksum), String.Empty, clkChapter.Checksum)
            videoChapterRow.PermissionValue = clkChapter.Permission
            videoChapterRow.SubtitleAvailable = IIf(clkChapter.SubtitleFile Is Nothing, 0, 1)

            dsLib.CV_VideoChapters.AddCV_VideoChaptersRow(videoChapterRow)
            Me.Update(dsFile, dsLib.CV_VideoChapters.TableName)
            If videoChapterRow.ID > 0 Then
                clkChapter.ID = videoChapterRow.ID
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Refresh the chapter details, such as file size, chapter duration etc.
    ''' </summary>
    '''<param name="recordId">The video object record ID</param>
    Private Function RefreshChapterDetails(ByVal recordId As Integer) As Boolean

        ' Class variable objects
        Dim strSQL As String = String.Empty

        ' Fills in ChapterTime, FileSize and Checksum for the record's video chapters from the
        ' chapter files under BinaryDataPath\Files, working on decrypted temp copies.
        Dim dsLib As ElvaRiaVideo = Nothing
        Dim decrypter As CvCrypto = Nothing
        Dim calculator As CvCalculator = Nothing
        Dim fileCopier As CvFileCopier = Nothing

        Try

            dsLib = New ElvaRiaVideo
            dsLib.EnforceConstraints = False
            Dim dsFile As DataSet = dsLib

            decrypter = New CvCrypto
            calculator = New CvCalculator
            fileCopier = New CvFileCopier

            strSQL = "SELECT * FROM {0} WHERE VideoID = {1} ORDER BY ChapterNumber, ID "
            strSQL = String.Format(strSQL, dsLib.CV_VideoChapters.TableName, recordId)
            Fill(dsFile, dsLib.CV_VideoChapters.TableName, strSQL)
            For Each chapterRow As ElvaRiaVideo.CV_VideoChaptersRow In dsLib.CV_VideoChapters.Rows

                Dim isUnknownInfo As Boolean = False
                Dim tmpChapterTime As Integer = 0
                Dim chapterFilePath As String = Nothing
                Dim tmpChapterFilePath As String = Nothing
                Dim tmpFileChecksum As String = Nothing
                Dim fileInfo As System.IO.FileInfo = Nothing

                Try

                    ' A chapter is examined when its time is 0 or less or its checksum is empty.
                    ' Otherwise it is skipped, and its size is not rechecked either.
                    If chapterRow.ChapterTime <= 0 OrElse String.IsNullOrEmpty(chapterRow.Checksum) Then
                        isUnknownInfo = True
                    End If

                    If isUnknownInfo Then
                        ' Chapter files are named by the ID plus the extension. For example,
                        ' chapter 31 with .mp4 is Files\31.mp4.
                        chapterFilePath = Path.Combine(Me.binaryDirPath, "Files\", String.Format("{0}{1}", chapterRow.ID, chapterRow.FileExtension))
                        If File.Exists(chapterFilePath) Then
                            tmpChapterFilePath = Me.ctrlTmpFiles.GetTempFile
                            fileCopier.CopyFile(chapterFilePath, tmpChapterFilePath, True)
                            ' Decryption acts on the temp copy, not the library file, so the time,
                            ' size and checksum below all describe the decrypted content.
                            decrypter.DecryptFile(tmpChapterFilePath)
                        End If
                    End If

                    ' Update the details
                    If Not String.IsNullOrEmpty(tmpChapterFilePath) AndAlso File.Exists(tmpChapterFilePath) Then
                        If chapterRow.ChapterTime <= 0 Then
                            ' Duration is recalculated only when missing, and a result of 0 or
                            ' less leaves ChapterTime unchanged.
                            tmpChapterTime = calculator.CalculateVideoDuration(tmpChapterFilePath)
                            If tmpChapterTime > 0 Then
                                chapterRow.ChapterTime = tmpChapterTime
                            End If
                        End If

                        fileInfo = New System.IO.FileInfo(tmpChapterFilePath)
                        ' FileSize is rewritten for every examined chapter, even when only the
                        ' checksum was missing.
                        chapterRow.FileSize = fileInfo.Length \ 1024

                        If String.IsNullOrEmpty(chapterRow.Checksum) Then
                            tmpFileChecksum = calculator.MD5CalcFile(tmpChapterFilePath)
                            If Not String.IsNullOrEmpty(tmpFileChecksum) Then
                                chapterRow.Checksum = tmpFileChecksum
                            End If
                        End If
                    End If

                Catch ex As Threading.ThreadAbortException
                    ' Do nothing (exception usually arise from Response.End())
                    Throw

                Catch ex As Exception
                    ' A per-chapter error is logged and the loop goes on. The temp file is removed
                    ' in Finally either way.
                    RecordMessage(ex, String.Format("An error occurred while getting video chapter's info. Chapter ID: {0}", chapterRow.ID), "{3720C991-6680-4f1b-97C7-F81D4745C751}")

                Finally
                    Try
                        If File.Exists(tmpChapterFilePath) Then
                            File.Delete(tmpChapterFilePath)
                        End If
                    Catch ex As Exception
                        RecordMessage(ex, String.Format("Failed to delete the video chapter temp file. Video chapter temp path: {0}", tmpChapterFilePath), "{1F129363-9554-4F5B-A558-0BCD3E4FD386}")
                    End Try
                End Try

            Next

            ' All chapter rows are saved in one Update, and RefreshRecordMainDetails then reads
            ' these times from the database.
            Update(dsFile, dsLib.CV_VideoChapters.TableName)
            Return True

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw

        Catch ex As Exception
            RecordMessage(ex, String.Format("An error occurred while updating video chapter details. Record ID: {0}", recordId), "{755C1E4E-D0E7-4486-B050-94B51F1FF123}")
            Return False

        Finally
            If fileCopier IsNot Nothing Then
                fileCopier.Dispose()
            End If
            If decrypter IsNot Nothing Then
                decrypter.Dispose()
            End If
            If calculator IsNot Nothing Then
                calculator.Dispose()
            End If
            If dsLib IsNot Nothing Then
                dsLib.Dispose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Refresh the audio chapter details, such as file size, chapter duration etc.
    ''' </summary>
    '''<param name="recordId">The audio object record ID</param>
    Private Function RefreshAudioChapterDetails(ByVal recordId As Integer) As Boolean

        ' Class variable objects
        Dim strSQL As String = Nothing

        ' Same procedure as RefreshChapterDetails, but for CV_AudioChapters. It reads files from
        ' BinaryDataPath\Audio and times them with CalculateAudioDuration.
        Dim calculator As New CvCalculator
        Dim decrypter As CvCrypto = Nothing
        Dim fileCopier As CvFileCopier = Nothing
        Dim dsLib As New ElvaRiaVideo
        dsLib.EnforceConstraints = False
        Dim dsFile As DataSet = dsLib

        Try

            decrypter = New CvCrypto
            fileCopier = New CvFileCopier

            strSQL = String.Format("SELECT * FROM {0} WHERE AudioID = {1} ORDER BY ChapterNumber, ID ", dsLib.CV_AudioChapters.TableName, recordId)
            Fill(dsFile, dsLib.CV_AudioChapters.TableName, strSQL)
            For Each chapterRow As ElvaRiaVideo.CV_AudioChaptersRow In dsLib.CV_AudioChapters.Rows

                Dim isUnknownInfo As Boolean = False
                Dim tmpChapterTime As Integer = 0
                Dim chapterFilePath As String = Nothing
                Dim tmpChapterFilePath As String = Nothing
                Dim tmpFileChecksum As String = Nothing
                Dim fileInfo As System.IO.FileInfo = Nothing

                Try

                    If chapterRow.ChapterTime <= 0 OrElse String.IsNullOrEmpty(chapterRow.Checksum) Then
                        isUnknownInfo = True
                    End If

                    ' The rule for which chapters are examined, and the name formed from ID plus
                    ' extension, match the video refresh, only in the Audio folder.
                    If isUnknownInfo Then
                        chapterFilePath = Path.Combine(Me.binaryDirPath, "Audio\", String.Format("{0}{1}", chapterRow.ID, chapterRow.FileExtension))
                        If File.Exists(chapterFilePath) Then
                            tmpChapterFilePath = Me.ctrlTmpFiles.GetTempFile
                            fileCopier.CopyFile(chapterFilePath, tmpChapterFilePath, True)
                            decrypter.DecryptFile(tmpChapterFilePath)
                        End If
                    End If

                    ' Update the details
                    If Not String.IsNullOrEmpty(tmpChapterFilePath) AndAlso File.Exists(tmpChapterFilePath) Then
                        If chapterRow.ChapterTime <= 0 Then
                            tmpChapterTime = calculator.CalculateAudioDuration(tmpChapterFilePath)
                            If tmpChapterTime > 0 Then
                                chapterRow.ChapterTime = tmpChapterTime
                            End If
                        End If

                        fileInfo = New System.IO.FileInfo(tmpChapterFilePath)
                        chapterRow.FileSize = fileInfo.Length \ 1024

                        If String.IsNullOrEmpty(chapterRow.Checksum) Then
                            tmpFileChecksum = calculator.MD5CalcFile(tmpChapterFilePath)
                            If Not String.IsNullOrEmpty(tmpFileChecksum) Then
                                chapterRow.Checksum = tmpFileChecksum
                            End If
                        End If
                    End If

                Catch ex As Threading.ThreadAbortException
                    ' Do nothing (exception usually arise from Response.End())
                    Throw

                Catch ex As Exception
                    RecordMessage(ex, String.Format("An error occurred while getting audio chapter's info. Chapter ID: {0}", chapterRow.ID), "{B85791E5-9AAD-4A85-A2E0-EF3BE367B5DC}")

                Finally
                    Try
                        If File.Exists(tmpChapterFilePath) Then
                            File.Delete(tmpChapterFilePath)
                        End If
                    Catch ex As Exception
                        RecordMessage(ex, String.Format("Failed to delete the audio chapter temp file. Audio chapter temp path: {0}", tmpChapterFilePath), "{1C5A2611-8409-4356-A090-ECA881F42857}")
                    End Try
                End Try

            Next

            Update(dsFile, dsLib.CV_AudioChapters.TableName)
            Return True

        Catch ex As Threading.ThreadAbortException
            ' Do nothing (exception usually arise from Response.End())
            Throw

        Catch ex As Exception
            RecordMessage(ex, String.Format("An error occurred while updating audio chapter details. Record ID: {0}", recordId), "{C33F3C6E-7B93-4D7D-9062-C047FF0365CD}")
            Return False

        Finally
            If fileCopier IsNot Nothing Then
                fileCopier.Dispose()
            End If
            If decrypter IsNot Nothing Then
                decrypter.Dispose()
            End If
            If calculator IsNot Nothing Then
                calculator.Dispose()
            End If
            If dsLib IsNot Nothing Then
                dsLib.Dispose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Add the given file status flags to all chapters of the video
    ''' </summary>
    ''' <param name="videoId">The video record ID</param>
    ''' <param name="fileStatus">The file status flags</param>
    Public Function UpdateChapterFileStatus(ByVal videoId As Integer, ByVal fileStatus As Integer) As Boolean

        Dim strSQL As String = Nothing
        Dim dsLib As ElvaRiaVideo = Nothing
        Dim dsFile As DataSet = Nothing

        Try
            dsLib = New ElvaRiaVideo
            dsLib.EnforceConstraints = False
            dsFile = dsLib

            strSQL = String.Format("SELECT * FROM {0} WHERE VideoID = {1} ORDER BY ChapterNumber, ID", dsLib.CV_VideoChapters.TableName, videoId)
            Fill(dsFile, dsLib.CV_VideoChapters.TableName, strSQL)

            Dim isChanged As Boolean = False
            For Each chapterRow As ElvaRiaVideo.CV_VideoChaptersRow In dsLib.CV_VideoChapters.Rows
                If chapterRow IsNot Nothing Then
                    Dim oldFileStatus As Integer = chapterRow.FileStatus
                    ' Flags are combined with OR, so existing flags are kept. For example, status
                    ' 5 (binary 101) with fileStatus 2 becomes 7 and counts as a change; with
                    ' fileStatus 4 it stays 5.
                    chapterRow.FileStatus = chapterRow.FileStatus Or fileStatus
                    Dim newFileStatus As Integer = chapterRow.FileStatus
                    If oldFileStatus <> newFileStatus Then
                        isChanged = True
                    End If
                End If
            Next

            ' Update runs only when at least one chapter gained a flag. A video with no chapters
            ' returns True with nothing saved.
            If isChanged Then
                Update(dsFile, dsLib.CV_VideoChapters.TableName)
            End If

            Return True

        Catch ex As Exception
            RecordMessage(ex, String.Format("Error occurred while updating chapter FileStatus. VideoID: {0}", videoId), "{C2EA3095-BED9-4C86-A56E-8338DC18F3F0}")
            Return False

        Finally
            If dsLib IsNot Nothing Then
                dsLib.Dispose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Update the chapter time, checksum and file size
    ''' </summary>
    ''' <param name="chapters">The chapters to update</param>
    Public Function UpdateVideoChapterTimeChecksumAndSize(ByVal chapters As IEnumerable(Of ClkPackage.Chapter)) As Boolean

        ' Copies Time, Checksum and Size from chapters matched by ID. Size is stored in kilobytes,
        ' with the \ 1024 applied when chapters are inserted. Errors are logged and give False.
        Dim dsLib As ElvaRiaVideo = Nothing
        Dim dsFile As DataSet = Nothing

        Try
            dsLib = New ElvaRiaVideo
            dsLib.EnforceConstraints = False
            dsFile = dsLib

            ' The IN list comes from GetFlatVideoChapterIds. Chapters with IDs 3 and 8 give ID IN
            ' (3,8).
            Dim strSQL As String = String.Format("SELECT * FROM {0} WHERE ID IN ({1}) ORDER BY ID", dsLib.CV_VideoChapters.TableName, GetFlatVideoChapterIds(chapters))
            Fill(dsFile, dsLib.CV_VideoChapters.TableName, strSQL)

            For Each chapterRow As ElvaRiaVideo.CV_VideoChaptersRow In dsLib.CV_VideoChapters.Rows
                If chapterRow IsNot Nothing Then
                    ' Each loaded row is matched back to its chapter by ID. Checksum is copied as
                    ' given, even when empty.
                    Dim clkChapter As ClkPackage.Chapter = chapters.Where(Function(c) c.ID = chapterRow.ID).FirstOrDefault()
                    If clkChapter IsNot Nothing Then
                        chapterRow.ChapterTime = clkChapter.Time
                        chapterRow.Checksum = clkChapter.Checksum
                        chapterRow.FileSize = clkChapter.Size \ 1024
                    End If
                End If
            Next

            Update(dsFile, dsLib.CV_VideoChapters.TableName)
            Return True

        Catch ex As Exception
            RecordMessage(ex, String.Format("An error occurred while updating chapter info, such as checksum and file size etc. VideoID: {0}", chapters.Select(Function(c) c.RecordID).FirstOrDefault()), "{11B8817D-E26D-4632-943E-E526A581E9A4}")

        Finally
            If dsLib IsNot Nothing Then
                dsLib.Dispose()
            End If

        End Try

        ' Reached only after an error, since the success path returns inside Try.
        Return False

    End Function

    Private Function GetFlatVideoChapterIds(ByVal chapters As IEnumerable(Of ClkPackage.Chapter)) As String

        Dim defaultIds As String = "0"

        Try
            ' Joins the chapter IDs with commas for the SQL IN list. An empty sequence yields an
            ' empty string. If building the list throws, the error is logged and "0" is returned.
            Return String.Join(",", chapters.Select(Function(c) c.ID).ToArray())

        Catch ex As Exception
            RecordMessage(ex, String.Format("An error occurred while generating flat chapter Ids. VideoID: {0}", chapters.FirstOrDefault().RecordID), "{4B63042A-8692-488A-9C18-C27A7D60E790}")

        End Try

        Return defaultIds

    End Function

    Private Sub RemoveVideoChapters(ByVal clkPkg As ClkPackage)

        Try

            ' Deletes chapter rows one by one by the IDs held in clkPkg.Chapters, over one
            ' connection opened before the loop and closed in Finally. Chapters not in the package
            ' are not touched, and errors go to the caller.
            Me.OpenConnection()
            For Each chapter In clkPkg.Chapters
                Dim strSQL As String = Nothing
                strSQL = String.Format("DELETE FROM CV_VideoChapters WHERE ID = {0} ", chapter.ID)
                Using olecmd As New OleDb.OleDbCommand(strSQL, Me.hdlDataConn)
                    olecmd.ExecuteNonQuery()
                End Using
            Next

        Finally
            Me.CloseConnection()

        End Try

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The Binary Data Root Path - Attachment, Chapter videos/audios & Images
    ''' </summary>
    Public Property BinaryDataPath() As String
        Get
            ' The getter returns an empty string rather than Nothing.
            If Me.binaryDirPath Is Nothing Then
                Me.binaryDirPath = String.Empty
            End If
            Return Me.binaryDirPath
        End Get
        Set(ByVal value As String)
            Dim dLib As DirectoryInfo = Nothing

            If value Is Nothing Then
                Me.binaryDirPath = String.Empty
            Else
                ' Nothing, empty and whitespace-only values all clear the path. Files are then
                ' looked up relative to the current directory.
                If value.Trim.Length = 0 Then
                    Me.binaryDirPath = String.Empty
                Else
                    ' Trailing separators are trimmed and exactly one is added, then DirectoryInfo
                    ' resolves the full path and keeps that separator. For example, data\lib\\
                    ' becomes the current directory followed by data\lib\. The trailing separator
                    ' lets other methods append CoverImages\ and similar names directly.
                    value = value.TrimEnd(System.IO.Path.DirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
                    dLib = New DirectoryInfo(value)
                    Me.binaryDirPath = dLib.FullName
                End If
            End If
        End Set
    End Property

#End Region

End Class

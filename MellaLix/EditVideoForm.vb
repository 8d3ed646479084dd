' Provides a dialog for adding a new media record or editing an existing one in the CV_Videos
' table, with the visible fields chosen by object type. Callers pick the add or edit constructor,
' may call SetEditFormAttributes, and then show the form. The Load handler hides fields, stacks
' the visible rows, fills lookup lists and, when editing, copies the stored row into the controls.
' OK sends control to AddMovie or Editmovie, which build an UPDATE from the controls and copy or
' delete cover image files. After closing, callers read the outcome through Ident, Title, hasAdded
' and doesExist.
Imports System.Data.OleDb
Imports System.IO
Imports ElvaRia.Components.CommonFolder
''' <summary>
''' Passing True to ObsoleteAttribute turns any reference to this class from other code into a
''' compile error, not just a warning.
''' </summary>
<Obsolete("Please use Class EditVideoAdvancedForm instead", True)> _
Friend Class EditVideoForm

    ''' <summary>
    ''' Holds the record ID as text; "-1" means no row is known yet. AddMovie's catch block checks
    ''' for this value before it deletes a row, and Ident returns it.
    ''' </summary>
    Private videoId As String = "-1"
    ''' <summary>
    ''' Set only by the add constructor, so it stays 0 in edit mode; only the add path's UPDATE and
    ''' GetPermissionValFromCategory read it.
    ''' </summary>
    Private category As Integer
    ''' <summary>
    ''' Set to the title text box's value only after a save succeeds, so a cancelled form still
    ''' reports "-1" through Title.
    ''' </summary>
    Private videoTitle As String = "-1"
    ''' <summary>
    ''' Set to True by both AddMovie and Editmovie after the UPDATE runs, so it marks any successful
    ''' save, including an edit.
    ''' </summary>
    Private videoAdded As Boolean = False
    ''' <summary>
    ''' Cleared by the Load handler when the edit-mode SELECT finds no row for videoId; callers read
    ''' it through doesExist.
    ''' </summary>
    Private videoExists As Boolean = True
    ''' <summary>
    ''' Chosen by the constructor and read by the OK handler and the Load handler to pick between
    ''' the add and edit paths.
    ''' </summary>
    Private editing As Boolean = False
    ''' <summary>
    ''' Set by the browse and remove buttons. Both save paths use it to decide whether the UPDATE
    ''' writes CoverImageFile and whether image files are copied or deleted.
    ''' </summary>
    Private imagechanged As Boolean = False
    ''' <summary>
    ''' Full path of the image file behind the picture box: the chosen file after browsing, or the
    ''' stored cover path after loading in edit mode. Its extension names the copy in the
    ''' CoverImages folder.
    ''' </summary>
    Private fileobject As String
    ''' <summary>
    ''' Typed as Object, so the ImportVideoModule calls on it are late-bound and resolved at run
    ''' time.
    ''' </summary>
    Private base As Object
    ''' <summary>
    ''' Folder of the library database with a trailing backslash; only its drive root is used, to
    ''' reset the current directory.
    ''' </summary>
    Private AppPath As String = IO.Path.GetDirectoryName(LibraryMain.LibraryDatabasePath) & "\"
    ''' <summary>
    ''' Holds the cover file name as loaded or as picked; it is cleared when the image is removed.
    ''' </summary>
    Private vidCover As String
    ''' <summary>
    ''' Starts as Video so a form shown without calling SetEditFormAttributes behaves as the Video
    ''' case; AddMovie writes it into the new row.
    ''' </summary>
    Private ObjectTypeID As Integer = ClkPackage.ObjectType.Video
    ''' <summary>
    ''' Each show flag below decides in the Load handler whether its label and control get a row in
    ''' the layout or are hidden, and whether edit mode fills them from the record.
    ''' </summary>
    Private GroupBoxTitle As String = "Video Details"
    Private showTitle As Boolean = True
    Private showDuration As Boolean = True
    Private showYear As Boolean = True
    Private showAudience As Boolean = True
    Private showRating As Boolean = True
    Private showIdentifier As Boolean = True
    Private showProducer As Boolean = True
    Private showPublisher As Boolean = True
    Private showDistributor As Boolean = True
    Private showCoverImage As Boolean = True
    Private showDescription As Boolean = True
    Private showSource As Boolean = True
    Private showScreenrightsNotice As Boolean = True
    Private showPasswordProtect As Boolean = True
    Private showExportable As Boolean = True

    ''' <summary>
    ''' Returns the record ID as text, so "-1" means no row was added or loaded.
    ''' </summary>
    ReadOnly Property Ident() As String
        Get
            Return videoId
        End Get
    End Property

    ReadOnly Property Title() As String
        Get
            Return videoTitle
        End Get
    End Property

    ''' <summary>
    ''' The Boolean field is converted on return, so callers get the text "True" or "False" rather
    ''' than a Boolean.
    ''' </summary>
    ReadOnly Property hasAdded() As String
        Get
            Return videoAdded
        End Get
    End Property

    ReadOnly Property doesExist() As Boolean
        Get
            Return videoExists
        End Get
    End Property

    ''' <summary>
    ''' Add-mode constructor. editing stays False and videoId stays "-1", so OK leads to AddMovie.
    ''' Exportable starts checked because Load only ever sets this box, never clears it.
    ''' </summary>
    Public Sub New(ByVal cat As Integer, ByVal baseForm As Object)
        MyBase.New()

        'Required for Windows Form Designer support
        InitializeComponent()
        base = baseForm
        category = cat
        Me.Text = "ElvaRia - Add Video"
        Me.exportableCheckBox.Checked = True
    End Sub

    ''' <summary>
    ''' Edit-mode constructor. The Integer ID is stored as text and later pasted into SQL. The
    ''' import button is hidden because importing only makes sense when adding, and Enter is bound
    ''' to OK.
    ''' </summary>
    Public Sub New(ByVal Id As Integer, ByVal cat As Integer, ByVal baseForm As Object)
        MyBase.New()

        'Required for Windows Form Designer support
        InitializeComponent()
        videoId = Id
        editing = True
        base = baseForm
        importVideoButtonImage.Visible = False
        Me.AcceptButton = okButton
    End Sub

    ''' <summary>
    ''' Must run before the form loads, because the Load handler reads these flags only once. An
    ''' ObjectTypeID that matches no case leaves every flag and the type as they were.
    ''' </summary>
    Public Sub SetEditFormAttributes(ByVal ObjectTypeID As Integer)
        Select Case ObjectTypeID

            Case ClkPackage.ObjectType.Video
                Me.ObjectTypeID = ClkPackage.ObjectType.Video
                GroupBoxTitle = "Video Details"
                showTitle = True
                showDuration = True
                showYear = True
                showAudience = True
                showRating = True
                showIdentifier = True
                showProducer = True
                showPublisher = True
                showDistributor = True
                showCoverImage = True
                showDescription = True
                showSource = True
                showScreenrightsNotice = True
                showPasswordProtect = True
                showExportable = True
            Case ClkPackage.ObjectType.Audio
                Me.ObjectTypeID = ClkPackage.ObjectType.Audio
                GroupBoxTitle = "Audio Details"
                showTitle = True
                showDuration = True
                showYear = True
                showAudience = True
                showRating = False
                showIdentifier = True
                showProducer = True
                showPublisher = True
                showDistributor = True
                showCoverImage = True
                showDescription = True
                showSource = True
                showScreenrightsNotice = True
                showPasswordProtect = True
                showExportable = False
            Case ClkPackage.ObjectType.ImageCollection
                Me.ObjectTypeID = ClkPackage.ObjectType.ImageCollection
                GroupBoxTitle = "Image Collection Details"
                showTitle = True
                showDuration = False
                showYear = True
                showAudience = True
                showRating = False
                showIdentifier = True
                showProducer = True
                showPublisher = False
                showDistributor = False
                showCoverImage = False
                showDescription = True
                showSource = True
                showScreenrightsNotice = False
                showPasswordProtect = True
                showExportable = False
            Case ClkPackage.ObjectType.LearningObject
                Me.ObjectTypeID = ClkPackage.ObjectType.LearningObject
                GroupBoxTitle = "Learning Object Details"
                showTitle = True
                showDuration = False
                showYear = True
                showAudience = True
                showRating = False
                showIdentifier = True
                showProducer = True
                showPublisher = True
                showDistributor = True
                showCoverImage = False
                showDescription = True
                showSource = True
                showScreenrightsNotice = False
                showPasswordProtect = True
                showExportable = False
            ' The podcast case never assigns showDistributor, so the distributor row keeps
            ' whatever value it had before, which is True for a fresh form. It is also the only
            ' case that relabels a control directly.
            Case ClkPackage.ObjectType.PodcastEpisodes
                Me.ObjectTypeID = ClkPackage.ObjectType.PodcastEpisodes
                GroupBoxTitle = "Podcast Details"
                showTitle = True
                showDuration = False
                showYear = False
                showAudience = True
                showRating = False
                showIdentifier = True
                showProducer = True
                showPublisher = True
                showCoverImage = False
                showDescription = True
                showSource = True
                showScreenrightsNotice = False
                showPasswordProtect = True
                sourceLabel.Text = "Podcast URL:"
                showExportable = False
        End Select
    End Sub

    ''' <summary>
    ''' Edit mode goes to Editmovie; otherwise AddMovie inserts a new row. Each one closes the form
    ''' itself only when it succeeds.
    ''' </summary>
    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles okButton.Click

        If editing Then
            Editmovie()
        Else
            AddMovie()
        End If
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles cancelButton.Click

        Me.Close()
    End Sub

    ''' <summary>
    ''' Creates the record in two steps. An INSERT of a placeholder row with "-1" markers produces
    ''' an ID, and a full UPDATE of that row follows once the cover image has been copied under that
    ''' ID's name.
    ''' </summary>
    Private Sub AddMovie()
        Dim addItem As String
        Dim conn As OleDbConnection = Nothing

        Try
            ' Only the type is known at insert time. The "-1" title and cover values let the
            ' following SELECT find this row again without relying on a provider-specific identity
            ' query.
            addItem = "INSERT INTO CV_Videos (VideoTitle, CoverImageFile, ObjectTypeID) VALUES " & _
                "('-1','-1', " & ObjectTypeID & ");"
            Dim connect As New Database
            conn = connect.GetConnection
            Dim addItemCmd As New OleDbCommand(addItem, conn)
            addItemCmd.Connection.Open()
            addItemCmd.ExecuteNonQuery()
            addItemCmd.Connection.Close()
            ' Takes the newest row that still carries both markers. The UPDATE below overwrites
            ' them, so a saved row stops matching. If a step after the INSERT throws once the ID
            ' is known, the catch below deletes the row.
            addItem = "SELECT ID FROM CV_Videos WHERE VideoTitle = '-1' AND " & _
                        "CoverImageFile = '-1' ORDER BY ID DESC;"
            ' Selects the ID of the record that was just inserted
            Dim SelectVideoID As New OleDbCommand(addItem, conn)
            SelectVideoID.CommandTimeout = 30

            Dim VideoIDDataAdapter As New OleDbDataAdapter
            VideoIDDataAdapter.SelectCommand = SelectVideoID
            Dim VideoIDSet As DataSet = New DataSet
            VideoIDDataAdapter.Fill(VideoIDSet, "ChapterID")
            Dim VideoIDTable As DataTable = VideoIDSet.Tables("ChapterID")

            ' Takes the first row, which is the highest ID because of ORDER BY ID DESC. If nothing
            ' matches, Rows(0) throws while videoId is still "-1", so the catch block deletes
            ' nothing.
            videoId = VideoIDTable.Rows(0)("ID")
            SelectVideoID.Connection.Close()

            'copy image file to resource folder
            Dim saveimage As String
            ' The copy is named after the new ID plus the source extension, so ID 42 with a chosen
            ' "cover.jpg" becomes "42.jpg" in CoverImages, overwriting any existing file. The
            ' attribute reset clears read-only or hidden flags that File.Copy carries over from
            ' the source.
            If fileobject <> "" Then
                saveimage = videoId & Path.GetExtension(fileobject)
                File.Copy(fileobject, LibraryMain.DataPath + "CoverImages" + _
                    "\" + videoId & Path.GetExtension(fileobject), True)
                File.SetAttributes(LibraryMain.DataPath + "CoverImages" + _
                    "\" & videoId & Path.GetExtension(fileobject), FileAttributes.Normal)
            Else
                saveimage = ""
            End If

            ' The three check boxes map to 0 or 1 in integer columns; the Load handler later
            ' compares those columns with the text "1".
            Dim screenRightVal As Integer = 0
            Dim protectedVal As Integer = 0
            Dim exportVal As Integer = 0

            If screenrightsCheckBox.Checked = True Then
                screenRightVal = 1
            End If
            If protectedCheckBox.Checked = True Then
                protectedVal = 1
            End If
            If exportableCheckBox.Checked = True Then
                exportVal = 1
            End If

            ' SelectedItem.ID is late-bound, so when nothing is selected the access throws and the
            ' empty catch keeps the rating at 0.
            Dim ratingVal As Integer = 0
            Try
                ratingVal = CInt(ratingComboBox.SelectedItem.ID)
            Catch ex As Exception

            End Try

            ' The stored audience value is the sum of the From and To items' IDs. Load decodes it
            ' as powers of two, highest set bit as To and the next as From, for example 1024 + 4 =
            ' 1028. If either box has no selection the value stays 0.
            Dim audienceVal As Integer = 0
            Try
                audienceVal = CInt(audienceFromComboBox.SelectedItem.ID) + _
                    CInt(audienceToComboBox.SelectedItem.ID)
            Catch ex As Exception
                'Masking error (audience value wrong)
            End Try

            Dim addmov As String
            If imagechanged Then
                ' Every text field is written with single quotes doubled so it fits inside the
                ' quoted SQL literal. LocationRef multiplies a value from 1 to 11 (Ceiling of
                ' Rnd()*10, plus 1) by 8379 and by the ID: a Rnd of 0.32 gives Ceiling 4, plus 1
                ' is 5, and for ID 12 the result is 5 * 8379 * 12 = 502740.
                addmov = "UPDATE CV_Videos SET " + _
                "VideoTitle ='" & Replace(videoTitleTextBox.Text, "'", "''") & _
                "', CoverImageFile = '" & saveimage & "'" + _
                ", Duration ='" & Replace(durationTextBox.Text, "'", "''") & _
                "', ProdYear ='" & Replace(yearTextBox.Text, "'", "''") & _
                "', Producer ='" & Replace(producerTextBox.GetTextBoxValue(), "'", "''") & _
                "',ItemCode ='" & Replace(txtItemCode.Text, "'", "''") & _
                "', Distributor ='" & Replace(distributorTextBox.GetTextBoxValue(), "'", "''") & _
                "', Description ='" & Replace(descTextBox.Text, "'", "''") & _
                "', IntendedAudienceValue=" & audienceVal & _
                ", AudienceRatingID = " & ratingVal & _
                ", Publisher = '" & Replace(publisherTextBox.GetTextBoxValue(), "'", "''") & _
                "', Source = '" & Replace(sourceTextBox.GetTextBoxValue(), "'", "''") & _
                "', GradeLevel ='" & Replace(ageGroupTextBox.Text, "'", "''") & _
                "', [Exists] = 0" & _
                ", LocationRef = '" & CStr(CLng(Math.Ceiling(Rnd() * 10) + 1) * 8379 * CLng(videoId)) & _
                "', CategoryID =" & category & _
                ", PermissionValue = " & GetPermissionValFromCategory() & _
                ", Attributes = " & screenRightVal & ", Protected = " & protectedVal & _
                ", ProtectedKey = '" & Replace(protectedKeyTextBox.Text, "'", "''") & _
                "', Exportable = " & exportVal & " WHERE ID =" & videoId & ";"
            Else
                addmov = "UPDATE CV_Videos SET " + _
                "VideoTitle ='" & Replace(videoTitleTextBox.Text, "'", "''") & _
                "', CoverImageFile = ''" & _
                ", Duration ='" & Replace(durationTextBox.Text, "'", "''") & _
                "', ProdYear ='" & Replace(yearTextBox.Text, "'", "''") & _
                "', Producer ='" & Replace(producerTextBox.GetTextBoxValue(), "'", "''") & _
                "', ItemCode ='" & Replace(txtItemCode.Text, "'", "''") & _
                "', Distributor ='" & Replace(distributorTextBox.GetTextBoxValue(), "'", "''") & _
                "', Description ='" & Replace(descTextBox.Text, "'", "''") & _
                "', IntendedAudienceValue=" & audienceVal & _
                ", AudienceRatingID = " & ratingVal & _
                ", Publisher = '" & Replace(publisherTextBox.GetTextBoxValue(), "'", "''") & _
                "', Source = '" & Replace(sourceTextBox.GetTextBoxValue(), "'", "''") & _
                "', GradeLevel ='" & Replace(ageGroupTextBox.Text, "'", "''") & _
                "', [Exists] = 0" & _
                ", LocationRef = '" & CStr(CLng(Math.Ceiling(Rnd() * 10) + 1) * 8379 * CLng(videoId)) & _
                "', CategoryID =" & category & _
                ", PermissionValue = " & GetPermissionValFromCategory() & _
                ", Attributes = " & screenRightVal & ", Protected = " & protectedVal & _
                ", ProtectedKey = '" & Replace(protectedKeyTextBox.Text, "'", "''") & _
                "', Exportable = " & exportVal & " WHERE ID =" & videoId & ";"

            End If

            ' The same connection object serves the INSERT, the SELECT and this UPDATE, each
            ' opened and closed around its own command. Title and the added flag are set only
            ' after ExecuteNonQuery returns without throwing.
            Dim addmovcmd As New OleDbCommand(addmov, conn)
            addmovcmd.Connection.Open()
            addmovcmd.ExecuteNonQuery()
            addmovcmd.Connection.Close()
            conn.Close()
            videoTitle = videoTitleTextBox.Text
            videoAdded = True
            Me.Close()

        Catch ex As Exception

            ' conn is Nothing only if the failure came before GetConnection. Closing first makes
            ' sure the delete command can open the connection again.
            If conn IsNot Nothing Then
                conn.Close()
                ' videoId differs from "-1" only once the placeholder's ID was read, so a failed
                ' INSERT or SELECT never deletes another row. This delete is the only statement
                ' here that passes its value as an OleDb parameter.
                If videoId <> "-1" Then
                    Try
                        Dim delItemCmd As New OleDbCommand("DELETE FROM CV_Videos WHERE ID = ?;", conn)
                        delItemCmd.Parameters.AddWithValue("@ID", CInt(videoId))
                        delItemCmd.Connection.Open()
                        delItemCmd.ExecuteNonQuery()
                        conn.Close()
                    Catch exDel As Exception
                        conn.Close()
                    End Try
                    videoId = "-1"
                End If
            End If
            MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation, "ElvaRia Publisher")

        End Try

    End Sub

    ''' <summary>
    ''' Updates the existing row in place. Unlike AddMovie it leaves LocationRef, CategoryID and
    ''' PermissionValue unchanged and never inserts or deletes the row.
    ''' </summary>
    Private Sub Editmovie()

        Try
            Dim edititem As String
            Dim conn As OleDbConnection
            Dim connect As New Database
            conn = connect.GetConnection

            Dim screenRightVal As Integer = 0
            Dim protectedVal As Integer = 0
            Dim exportVal As Integer = 0

            If screenrightsCheckBox.Checked = True Then
                screenRightVal = 1
            End If
            If protectedCheckBox.Checked = True Then
                protectedVal = 1
            End If
            If exportableCheckBox.Checked = True Then
                exportVal = 1
            End If

            Dim saveimage As String
            ' An image change means either a new file was picked, so the picture box holds an
            ' image, or the image was removed, so the picture box is empty.
            If imagechanged = True Then

                ' The new file is copied over "<ID><extension>" in CoverImages, the same name
                ' AddMovie uses, so a later edit overwrites the earlier copy when the extension
                ' matches.
                If coverImagePic.Image IsNot Nothing Then
                    saveimage = videoId & Path.GetExtension(fileobject)
                    File.Copy(fileobject, LibraryMain.DataPath + "CoverImages" + _
                        "\" + videoId & Path.GetExtension(fileobject), True)
                    File.SetAttributes(LibraryMain.DataPath + "CoverImages" + _
                        "\" & videoId & Path.GetExtension(fileobject), FileAttributes.Normal)
                Else

                    ' After a removal, fileobject still holds the stored cover path set by Load,
                    ' so its extension rebuilds the stored file's name. Removing the image
                    ' disposed the Image that Image.FromFile was keeping open, which lets the file
                    ' be deleted.
                    If File.Exists(LibraryMain.DataPath + "CoverImages" + "\" & videoId & _
                Path.GetExtension(fileobject)) Then

                        File.SetAttributes(LibraryMain.DataPath + "CoverImages" + "\" & videoId & _
                Path.GetExtension(fileobject), FileAttributes.Normal)
                        File.Delete(LibraryMain.DataPath + "CoverImages" + "\" & videoId _
                            & Path.GetExtension(fileobject))
                        ' saveimage is never assigned on this branch. An unassigned String local
                        ' is Nothing, which & treats as an empty string, so the UPDATE writes
                        ' CoverImageFile = ''.
                        fileobject = ""
                    End If

                End If

            End If

            Dim ratingVal As Integer = 0
            Try
                ratingVal = CInt(ratingComboBox.SelectedItem.ID)
            Catch ex As Exception

            End Try

            Dim audienceVal As Integer = 0
            Try
                audienceVal = CInt(audienceFromComboBox.SelectedItem.ID) + _
                    CInt(audienceToComboBox.SelectedItem.ID)
            Catch ex As Exception
                'Masking error (audience value wrong)
            End Try

            Dim addmov As String
            ' Only this branch writes CoverImageFile. The other leaves the stored file name
            ' untouched when the picture was neither browsed nor removed.
            If imagechanged = True Then
                addmov = "UPDATE CV_Videos SET " + _
                "VideoTitle ='" & Replace(videoTitleTextBox.Text, "'", "''") & _
                "', CoverImageFile = '" & saveimage & "'" + _
                ", Duration ='" & Replace(durationTextBox.Text, "'", "''") & _
                "', ProdYear ='" & Replace(yearTextBox.Text, "'", "''") & _
                "', Producer ='" & Replace(producerTextBox.GetTextBoxValue(), "'", "''") & _
                "', ItemCode ='" & Replace(txtItemCode.Text, "'", "''") & _
                "', Distributor ='" & Replace(distributorTextBox.GetTextBoxValue(), "'", "''") & _
                "', Description ='" & Replace(descTextBox.Text, "'", "''") & _
                "', IntendedAudienceValue=" & audienceVal & _
                ", AudienceRatingID = " & ratingVal & _
                ", Publisher = '" & Replace(publisherTextBox.GetTextBoxValue(), "'", "''") & _
                "', Source = '" & Replace(sourceTextBox.GetTextBoxValue(), "'", "''") & _
                "', GradeLevel ='" & Replace(ageGroupTextBox.Text, "'", "''") & _
                "', [Exists] = 0" & _
                ", Attributes = " & screenRightVal & ", Protected = " & protectedVal & _
                ", ProtectedKey = '" & Replace(protectedKeyTextBox.Text, "'", "''") & _
                "', Exportable = " & exportVal & " WHERE ID =" & videoId & ";"
            Else
                'don't change image file
                addmov = "UPDATE CV_Videos SET " + _
                "VideoTitle ='" & Replace(videoTitleTextBox.Text, "'", "''") & _
                "', Duration ='" & Replace(durationTextBox.Text, "'", "''") & _
                "', ProdYear ='" & Replace(yearTextBox.Text, "'", "''") & _
                "', Producer ='" & Replace(producerTextBox.GetTextBoxValue(), "'", "''") & _
                "', ItemCode ='" & Replace(txtItemCode.Text, "'", "''") & _
                "', Distributor ='" & Replace(distributorTextBox.GetTextBoxValue(), "'", "''") & _
                "', Description ='" & Replace(descTextBox.Text, "'", "''") & _
                "', IntendedAudienceValue=" & audienceVal & _
                ", AudienceRatingID = " & ratingVal & _
                ", Publisher = '" & Replace(publisherTextBox.GetTextBoxValue(), "'", "''") & _
                "', Source = '" & Replace(sourceTextBox.GetTextBoxValue(), "'", "''") & _
                "', GradeLevel ='" & Replace(ageGroupTextBox.Text, "'", "''") & _
                "', [Exists] = 0" & _
                    ", Attributes = " & screenRightVal & ", Protected = " & protectedVal & _
                ", ProtectedKey = '" & Replace(protectedKeyTextBox.Text, "'", "''") & _
                "', Exportable = " & exportVal & " WHERE ID =" & videoId & ";"
            End If

            ' The Finally closes the connection even when ExecuteNonQuery throws; the outer catch
            ' then shows the message and the form stays open.
            Dim addmovcmd As New OleDbCommand(addmov, conn)
            addmovcmd.Connection.Open()
            Try
                addmovcmd.ExecuteNonQuery()
            Finally
                addmovcmd.Connection.Close()
            End Try
            conn.Close()
            videoTitle = videoTitleTextBox.Text
            videoAdded = True
            Me.Close()
            ' The file dialog can move the process's current directory, so both the success and
            ' the failure path reset it to the drive root of the library database folder.
            Directory.SetCurrentDirectory(Path.GetPathRoot(AppPath))
        Catch ex As Exception
            Directory.SetCurrentDirectory(Path.GetPathRoot(AppPath))
            MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation, "ElvaRia Publisher")

        End Try
    End Sub

    ''' <summary>
    ''' Lays out the form from the show flags, fills lookup lists from the database, and in edit
    ''' mode copies the stored row into the controls. Layout runs first, so the button positions are
    ''' known before the edit-only extra offset is added.
    ''' </summary>
    Private Sub EditVideoForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'change title of groupbox
        manualAddGroupBox.Text = GroupBoxTitle

        Dim conn As OleDbConnection
        Dim connect As New Database
        conn = connect.GetConnection

        ' currentY is the top of the next visible row. Each shown field takes its place and moves
        ' it down, so hidden fields leave no gap. For the Video type with every row shown, the
        ' buttons land at 556, the group box is 592 high and the client area is 608 high.
        Dim currentY As Integer = 24

        'show/hide controls, move up
        If showTitle Then            'VideoTitle
            videoTitleLabel.Location = New Point(videoTitleLabel.Location.X, currentY)
            videoTitleTextBox.Location = New Point(videoTitleTextBox.Location.X, currentY)
            currentY += 24
        Else
            videoTitleLabel.Visible = False
            videoTitleTextBox.Visible = False
        End If

        If showDuration Then            'Duration
            durationLabel.Location = New Point(durationLabel.Location.X, currentY)
            durationTextBox.Location = New Point(durationTextBox.Location.X, currentY)
            currentY += 24
        Else
            durationLabel.Visible = False
            durationTextBox.Visible = False
        End If

        If showYear Then            'Year
            yearLabel.Location = New Point(yearLabel.Location.X, currentY)
            yearTextBox.Location = New Point(yearTextBox.Location.X, currentY)
            currentY += 24
        Else
            yearLabel.Visible = False
            yearTextBox.Visible = False
        End If

        Dim audienceLevelInfoList As List(Of ElvaRia.Level)
        Dim audienceLevelInfoFromList As List(Of ElvaRia.Level)
        Dim levelInfoFrom, levelInfoTo As ElvaRia.Level
        ' The audience row holds two alternative controls in the same place: a free-text grade box
        ' and a panel with From and To combo boxes. toggleAudienceModeButton switches between
        ' them.
        If showAudience Then        'Audience level
            ageGroupLabel.Location = New Point(ageGroupLabel.Location.X, currentY)
            ageGroupTextBox.Location = New Point(ageGroupTextBox.Location.X, currentY)
            audienceTogglePanel.Location = New Point(audienceTogglePanel.Location.X, currentY)
            toggleAudienceModeButton.Location = New Point(toggleAudienceModeButton.Location.X, currentY)

            'get list from database and (if available) fill combobox using list
            audienceLevelInfoFromList = ElvaRia.Resources.GetAudienceLevelInfo(ElvaRia.Level.RangePosition.Lower)
            audienceFromComboBox.Items.Clear()
            For Each levelInfoFrom In audienceLevelInfoFromList
                audienceFromComboBox.Items.Add(levelInfoFrom)
            Next

            audienceLevelInfoList = ElvaRia.Resources.GetAudienceLevelInfo(ElvaRia.Level.RangePosition.Upper)
            audienceToComboBox.Items.Clear()
            For Each levelInfoTo In audienceLevelInfoList
                audienceToComboBox.Items.Add(levelInfoTo)
            Next
            currentY += 24
        Else
            ageGroupLabel.Visible = False
            ageGroupTextBox.Visible = False
            audienceTogglePanel.Visible = False
            toggleAudienceModeButton.Visible = False
        End If

        'Listing of ratings is
        'restricted to video/audio

        Dim ratingList As List(Of ElvaRia.Rating)
        If showRating Then           'AudienceRatingID
            ratingLabel.Location = New Point(ratingLabel.Location.X, currentY)
            ratingComboBox.Location = New Point(ratingComboBox.Location.X, currentY)

            ' GetRatingsInfo may return Nothing, in which case the combo box stays empty and the
            ' saved rating falls back to 0. Each entry is added as a new Rating built from the
            ' listed one's ID, Title and Description.
            ratingList = ElvaRia.Resources.GetRatingsInfo()
            If Not ratingList Is Nothing Then
                Dim rating As ElvaRia.Rating
                For Each rating In ratingList
                    Me.ratingComboBox.Items.Add(New ElvaRia.Rating(rating.ID, rating.Title, rating.Description))
                Next
            End If
            ratingComboBox.DisplayMember = "Title"
            ratingComboBox.ValueMember = "ID"
            currentY += 24
        Else
            ratingLabel.Visible = False
            ratingComboBox.Visible = False
        End If


        If showIdentifier Then           'Identifier
            itemCodeLabel.Location = New Point(itemCodeLabel.Location.X, currentY)
            txtItemCode.Location = New Point(txtItemCode.Location.X, currentY)
            currentY += 24
        Else
            itemCodeLabel.Visible = False
            txtItemCode.Visible = False
        End If

        If showProducer Then            'Producer
            producerLabel.Location = New Point(producerLabel.Location.X, currentY)
            producerTextBox.Location = New Point(producerTextBox.Location.X, currentY)
            currentY += 24
            ' Fills the producer box's suggestion list with the distinct non-empty producers
            ' already in CV_Videos. Any failure is ignored, so the field still works as plain
            ' text; publisher, distributor and source below follow the same pattern.
            Try
                Dim CmdString As String = "SELECT DISTINCT Producer FROM CV_Videos" + _
                            " WHERE Producer <> '' ORDER BY Producer;"
                Dim SearchCmd As New OleDbCommand(CmdString, conn)
                SearchCmd.CommandTimeout = 30
                Dim SearchDataAdapter As New OleDbDataAdapter
                SearchDataAdapter.SelectCommand = SearchCmd
                Dim set2 As New DataSet
                SearchDataAdapter.Fill(set2, "Results")
                Dim Videos As DataTable
                Videos = set2.Tables("Results")
                Dim ProducerRows As DataRow() = Videos.Select()
                ' The String array is sized from the row count, so each distinct value gets one
                ' slot and an empty result passes an empty array.
                Dim producerArray As Array = Array.CreateInstance(GetType(String), ProducerRows.Length)

                Dim i As Integer = 0
                Dim Producer As DataRow
                For Each Producer In ProducerRows
                    producerArray(i) = Producer.Item("Producer")
                    i += 1
                Next
                producerTextBox.AddListBoxItems(producerArray)
            Catch ex As Exception

            End Try
        Else
            producerLabel.Visible = False
            producerTextBox.Visible = False
        End If

        If showPublisher Then            'Publisher
            publisherLabel.Location = New Point(publisherLabel.Location.X, currentY)
            publisherTextBox.Location = New Point(publisherTextBox.Location.X, currentY)
            currentY += 24

            Try

                Dim CmdString As String = "SELECT DISTINCT Publisher FROM CV_Videos" + _
                            " WHERE Publisher <> '' ORDER BY Publisher;"
                Dim SearchCmd As New OleDbCommand(CmdString, conn)
                SearchCmd.CommandTimeout = 30
                Dim SearchDataAdapter As New OleDbDataAdapter
                SearchDataAdapter.SelectCommand = SearchCmd
                Dim set2 As New DataSet
                SearchDataAdapter.Fill(set2, "Results")
                Dim Videos As DataTable
                Videos = set2.Tables("Results")
                Dim PublisherRows As DataRow() = Videos.Select()
                Dim publisherArray As Array = Array.CreateInstance(GetType(String), PublisherRows.Length)

                Dim i As Integer = 0
                Dim Publisher As DataRow
                For Each Publisher In PublisherRows
                    publisherArray(i) = Publisher.Item("Publisher")
                    i += 1
                Next
                publisherTextBox.AddListBoxItems(publisherArray)
            Catch ex2 As Exception

            End Try
        Else
            publisherLabel.Visible = False
            publisherTextBox.Visible = False
        End If

        If showDistributor Then            'Distributor
            distributorLabel.Location = New Point(distributorLabel.Location.X, currentY)
            distributorTextBox.Location = New Point(distributorTextBox.Location.X, currentY)
            currentY += 24

            Try

                Dim CmdString As String = "SELECT DISTINCT Distributor FROM CV_Videos" + _
                            " WHERE Distributor <> '' ORDER BY Distributor;"
                Dim SearchCmd As New OleDbCommand(CmdString, conn)
                SearchCmd.CommandTimeout = 30
                Dim SearchDataAdapter As New OleDbDataAdapter
                SearchDataAdapter.SelectCommand = SearchCmd
                Dim set2 As New DataSet
                SearchDataAdapter.Fill(set2, "Results")
                Dim Videos As DataTable
                Videos = set2.Tables("Results")
                Dim DistributorRows As DataRow() = Videos.Select()
                Dim distributorArray As Array = Array.CreateInstance(GetType(String), DistributorRows.Length)

                Dim i As Integer = 0
                Dim Distributor As DataRow
                For Each Distributor In DistributorRows
                    distributorArray(i) = Distributor.Item("Distributor")
                    i += 1
                Next
                distributorTextBox.AddListBoxItems(distributorArray)
            Catch excvc As Exception

            End Try
        Else
            distributorLabel.Visible = False
            distributorTextBox.Visible = False
        End If

        ' The cover row is taller than a text row. The browse and remove buttons sit 8 and 40
        ' pixels into it, and the row takes 80 pixels.
        If showCoverImage Then            'CoverImage
            coverImageLabel.Location = New Point(coverImageLabel.Location.X, currentY)
            coverImagePic.Location = New Point(coverImagePic.Location.X, currentY)
            imageBrowseButton.Location = New Point(imageBrowseButton.Location.X, currentY + 8)
            removeImageButton.Location = New Point(removeImageButton.Location.X, currentY + 40)
            currentY += 80
        Else
            coverImageLabel.Visible = False
            coverImagePic.Visible = False
            imageBrowseButton.Visible = False
            removeImageButton.Visible = False
        End If

        If showDescription Then            'Description
            descLabel.Location = New Point(descLabel.Location.X, currentY)
            descTextBox.Location = New Point(descTextBox.Location.X, currentY)
            ' The description box takes 124 pixels, several text rows high.
            currentY += 124
        Else
            descLabel.Visible = False
            descTextBox.Visible = False
        End If

        If showSource Then            'Source
            sourceLabel.Location = New Point(sourceLabel.Location.X, currentY)
            sourceTextBox.Location = New Point(sourceTextBox.Location.X, currentY)
            currentY += 24

            Try
                Dim CmdString As String = "SELECT DISTINCT Source FROM CV_Videos" + _
                            " WHERE Source <> '' ORDER BY Source;"
                Dim SearchCmd As New OleDbCommand(CmdString, conn)
                SearchCmd.CommandTimeout = 30
                Dim SearchDataAdapter As New OleDbDataAdapter
                SearchDataAdapter.SelectCommand = SearchCmd
                Dim set2 As New DataSet
                SearchDataAdapter.Fill(set2, "Results")
                Dim Videos As DataTable
                Videos = set2.Tables("Results")
                Dim SourceRows As DataRow() = Videos.Select()
                Dim sourceArray As Array = Array.CreateInstance(GetType(String), SourceRows.Length)

                Dim i As Integer = 0
                Dim Source As DataRow
                For Each Source In SourceRows
                    sourceArray(i) = Source.Item("Source")
                    i += 1
                Next
                sourceTextBox.AddListBoxItems(sourceArray)
            Catch exc As Exception

            End Try
        Else
            sourceLabel.Visible = False
            sourceTextBox.Visible = False
        End If

        ' The check box gets 12 extra pixels above it, so it sits apart from the text fields.
        If showScreenrightsNotice Then          '(C) screenrights
            currentY += 12
            screenrightsCheckBox.Location = New Point(screenrightsCheckBox.Location.X, currentY)
            currentY += 24
        Else
            screenrightsCheckBox.Visible = False
        End If

        If showPasswordProtect Then          'Password
            protectedCheckBox.Location = New Point(protectedCheckBox.Location.X, currentY)
            protectedKeyTextBox.Location = New Point(protectedKeyTextBox.Location.X, currentY)
            currentY += 24
        Else
            protectedCheckBox.Visible = False
            protectedKeyTextBox.Visible = False
        End If

        If showExportable Then              'Exportable
            exportableCheckBox.Location = New Point(exportableCheckBox.Location.X, currentY)
            currentY += 24
        Else
            exportableCheckBox.Visible = False
        End If

        ' The group box ends 36 pixels below the button row's top and the window's client area 16
        ' below the group box. The client width is copied from the window's outer Size.Width.
        currentY += 4
        okButton.Location = New Point(okButton.Location.X, currentY)
        cancelButton.Location = New Point(cancelButton.Location.X, currentY)
        manualAddGroupBox.Location = New Point(manualAddGroupBox.Location.X, _
            manualAddGroupBox.Location.Y)
        manualAddGroupBox.Size = New Size(manualAddGroupBox.Size.Width, currentY + 36)
        Me.ClientSize = New Size(Me.Size.Width, manualAddGroupBox.Size.Height + 16)


        ' Edit mode reads the whole row by ID and fills only fields whose show flag is set, so
        ' hidden columns stay as they are in the database when Editmovie saves.
        If editing Then
            'show content for editing
            Try
                Me.AcceptButton = okButton


                Dim CmdString As String = "SELECT * FROM CV_Videos" + _
                            " WHERE ID =" & videoId & ";"
                Dim SearchCmd As New OleDbCommand(CmdString, conn)
                SearchCmd.CommandTimeout = 30
                Dim SearchDataAdapter As New OleDbDataAdapter
                SearchDataAdapter.SelectCommand = SearchCmd
                Dim set2 As New DataSet
                SearchDataAdapter.Fill(set2, "Video")
                Dim Videos As DataTable
                Videos = set2.Tables("Video")
                ' A missing row clears videoExists and closes the form while it is still loading,
                ' so the caller can tell the record is gone.
                If Videos.Rows.Count = 0 Then
                    videoExists = False
                    Me.Close()
                    Exit Sub
                End If
                Dim singlevideo As DataRow
                singlevideo = Videos.Rows(0)
                SearchCmd.Connection.Close()

                If showTitle = True Then
                    videoTitleTextBox.Text = singlevideo.Item("VideoTitle").ToString
                End If
                If showDuration = True Then
                    durationTextBox.Text = singlevideo.Item("Duration").ToString
                End If
                If showYear = True Then
                    yearTextBox.Text = singlevideo.Item("ProdYear").ToString
                End If
                If showAudience = True Then

                    ' Decodes the audience value that AddMovie and Editmovie store as From.ID +
                    ' To.ID by walking the powers of two from 8192 down to 1. The first set bit
                    ' found picks the To entry and the next one picks the From entry; any further
                    ' bits are subtracted but select nothing.
                    Dim audienceFromIndex As Integer = 0
                    Dim audienceToValue As Integer = 0

                    Try
                        Dim audienceValue As Integer = _
                            CInt(singlevideo.Item("IntendedAudienceValue").ToString())
                        ' The combo index comes from exponentShift, which starts at twice the To
                        ' count and falls by one per halving, so the index depends on both the
                        ' bit's position and the list length. With 7 items, bit 1024 gives shift
                        ' 11 and To index CInt(9/2), which rounds half to even and gives 4; bit 4
                        ' gives shift 3 and From index CInt(2/2) = 1.
                        Dim exponentShift As Integer = audienceToComboBox.Items.Count * 2
                        Dim nextExponent As Integer = 8192
                        ' Halving 1 gives 0.5, which is stored into the Integer as 0 under
                        ' round-half-to-even, so the loop runs 14 times and stops. An out-of-range
                        ' index throws, ends the decoding, and the empty catch swallows the error.
                        While nextExponent >= 1
                            Dim foundLimit As Boolean = True
                            If audienceValue <> 0 Then
                                If audienceValue - nextExponent >= 0 Then
                                    ' Setting To first while From is still unselected keeps the To
                                    ' handler from moving From. Setting From later can still raise
                                    ' To through the From handler if From ends up above it.
                                    If audienceToValue = 0 Then
                                        audienceToValue = nextExponent
                                        audienceToComboBox.SelectedIndex = CInt((exponentShift - 2) / 2)
                                    ElseIf audienceFromIndex = 0 Then
                                        audienceFromIndex = nextExponent
                                        audienceFromComboBox.SelectedIndex = CInt((exponentShift - 1) / 2)
                                    End If
                                    audienceValue = audienceValue - nextExponent
                                End If
                            End If
                            'previous exponent
                            nextExponent = nextExponent / 2
                            exponentShift = exponentShift - 1
                        End While
                    Catch ex As Exception
                    End Try

                    ' Clicks the toggle when the grade text is empty or any audience bit was
                    ' decoded, switching the row to whichever of the two controls was hidden. The
                    ' stored grade text is copied into its box either way.
                    If singlevideo.Item("GradeLevel").ToString = "" Or _
                        audienceToValue <> 0 Or audienceFromIndex <> 0 Then
                        Me.toggleAudienceModeButton.PerformClick()
                    End If
                    Me.ageGroupTextBox.Text = singlevideo.Item("GradeLevel").ToString
                End If
                If showRating = True Then
                    Try
                        ' Selects by position: stored ID 3 picks the third list entry. This
                        ' matches the record only while GetRatingsInfo lists IDs 1, 2, 3 and so on
                        ' in order; 0 or less leaves the rating unselected.
                        If CInt(singlevideo.Item("AudienceRatingID")) > 0 Then
                            ratingComboBox.SelectedIndex = CInt(singlevideo.Item("AudienceRatingID")) - 1
                        End If
                    Catch ex_ As Exception
                        Console.WriteLine(ex_.Message)
                    End Try
                End If
                If showIdentifier = True Then
                    txtItemCode.Text = singlevideo.Item("ItemCode").ToString
                End If
                If showProducer = True Then
                    Me.producerTextBox.SetInitTextBoxValue( _
                            singlevideo.Item("Producer").ToString)
                End If
                If showPublisher = True Then
                    Me.publisherTextBox.SetInitTextBoxValue( _
                        singlevideo.Item("Publisher").ToString)
                End If
                If showDistributor = True Then
                    Me.distributorTextBox.SetInitTextBoxValue( _
                        singlevideo.Item("Distributor").ToString)
                End If

                ' Image.FromFile keeps the file open until the Image is disposed. The browse and
                ' remove handlers dispose it before the file can be replaced or deleted.
                If showCoverImage = True Then
                    vidCover = singlevideo.Item("CoverImageFile").ToString
                    If singlevideo.Item("CoverImageFile").ToString <> "" Then
                        Try
                            coverImagePic.Image = _
                            System.Drawing.Image.FromFile( _
                                    LibraryMain.DataPath + "CoverImages\" + singlevideo.Item("CoverImageFile").ToString)
                            ' fileobject gets the stored cover path so a later removal can rebuild
                            ' the file name from its extension. A load failure only shows a
                            ' message and leaves the picture empty.
                            fileobject = LibraryMain.DataPath + "CoverImages\" + _
                                singlevideo.Item("CoverImageFile").ToString
                        Catch ex As Exception
                            MsgBox("The cover image for this video could not be found.", _
                                   MsgBoxStyle.Exclamation, "ElvaRia")
                        End Try
                    End If
                End If
                If showDescription = True Then
                    descTextBox.Text = singlevideo.Item("Description").ToString
                End If
                If showSource = True Then
                    Me.sourceTextBox.SetInitTextBoxValue( _
                            singlevideo.Item("Source").ToString)
                    'disable source textbox
                    If Me.ObjectTypeID = ClkPackage.ObjectType.PodcastEpisodes Then
                        ' For podcasts a read-only TextBox carrying the same text is laid over
                        ' sourceTextBox, so the URL is shown but cannot be typed over. The covered
                        ' control keeps its value, and Editmovie saves that value unchanged.
                        Dim sourceTextBox_ As New TextBox
                        Me.manualAddGroupBox.Controls.Add(sourceTextBox_)
                        sourceTextBox_.Text = sourceTextBox.GetTextBoxValue()
                        sourceTextBox_.Location = Me.sourceTextBox.Location
                        sourceTextBox_.Size = sourceTextBox.Size
                        sourceTextBox_.ReadOnly = True
                        sourceTextBox_.BringToFront()
                        sourceTextBox_.Show()
                    End If
                End If
                ' The three flags are only ever checked here, never unchecked, so any value other
                ' than "1" leaves the box as it started: unchecked, or checked for exportable only
                ' through the add constructor.
                If showScreenrightsNotice = True _
                    AndAlso singlevideo.Item("Attributes").ToString = "1" Then
                    screenrightsCheckBox.Checked = True
                End If
                If showPasswordProtect = True Then
                    If singlevideo.Item("Protected").ToString = "1" Then
                        protectedCheckBox.Checked = True
                    End If
                    protectedKeyTextBox.Text = singlevideo.Item("ProtectedKey").ToString
                End If
                If showExportable = True _
                    AndAlso singlevideo.Item("Exportable").ToString = "1" Then
                    exportableCheckBox.Checked = True
                End If

                ' In edit mode the buttons move 4 more pixels down without resizing the group box;
                ' for a full Video layout they go from 556 to 560.
                currentY += 4
                okButton.Location = New Point(okButton.Location.X, currentY)
                cancelButton.Location = New Point(cancelButton.Location.X, currentY)
                Me.Text = "ElvaRia - " & videoTitleTextBox.Text()

            Catch exp As Exception
                MsgBox(exp.ToString, MsgBoxStyle.Exclamation, "ElvaRia")

            End Try
        Else
            'show content for new Object, depending on objecttype
            Select Case ObjectTypeID
                ' Podcasts have no case here and keep the caption set in the constructor.
                Case ClkPackage.ObjectType.Video
                    Me.Text = "ElvaRia - New Video"
                Case ClkPackage.ObjectType.Audio
                    Me.Text = "ElvaRia - New Audio"
                Case ClkPackage.ObjectType.ImageCollection
                    Me.Text = "ElvaRia - New Image Collection"
                Case ClkPackage.ObjectType.LearningObject
                    Me.Text = "ElvaRia - New Learning Object"
            End Select
            ' New records start with the audience row switched to whichever of the two controls
            ' the designer left hidden.
            Me.toggleAudienceModeButton.PerformClick()

        End If

        ' The lookup fills and the edit SELECT share this one connection, and it is closed once at
        ' the end of Load.
        conn.Close()
        conn = Nothing

    End Sub

    'Imports a video

    Private Sub ImportVideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Hands over to the late-bound base form's ImportVideoModule, then closes this dialog. It
        ' has no Handles clause, unlike ImportVideoButtonImage_Click, which does the same.
        base.ImportVideoModule()

        Me.Close()

    End Sub

    Private Sub PictureBoxEnterHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles importVideoButtonImage.Enter

        ' Enter and Leave are focus events, so the hand cursor follows keyboard focus on the
        ' picture box rather than the mouse pointer.
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub PictureBoxLeaveHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles importVideoButtonImage.Leave

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub ImageBrowseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles imageBrowseButton.Click

        ' Offers only GIF, BMP and JPEG files and starts in the user's desktop folder.
        Dim myDialog As OpenFileDialog = New OpenFileDialog()
        myDialog.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        myDialog.Filter = "Image Files (*.gif; *.bmp; *.jpg)|*.gif; *.bmp; *.jpg"

        If myDialog.ShowDialog() = DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            Try
                ' The previous Image is disposed before loading the new one, which releases its
                ' file handle. If Image.FromFile then throws, the picture stays empty,
                ' imagechanged keeps its earlier value, and fileobject still holds the chosen
                ' path.
                fileobject = ""
                vidCover = ""
                If coverImagePic.Image IsNot Nothing Then
                    coverImagePic.Image.Dispose()
                    coverImagePic.Image = Nothing
                End If
                fileobject = myDialog.FileName
                vidCover = Path.GetFileName(fileobject).ToString
                coverImagePic.Image = _
                    Image.FromFile(Path.GetFullPath(fileobject))
                ' Marks the image as changed only after the file loaded, so the save paths copy it
                ' and write its name into CoverImageFile.
                imagechanged = True
            Catch exb As Exception

                MsgBox("The selected image file is not in a valid format.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")

            End Try

            ' Resets the current directory after the dialog, as the save paths also do.
            Directory.SetCurrentDirectory(Path.GetPathRoot(AppPath))
            Me.Cursor = Cursors.Default
        End If
    End Sub


    Private Sub RemoveImageButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles removeImageButton.Click

        If Not Me.coverImagePic.Image Is Nothing Then
            vidCover = ""
            ' Disposing releases the file that Image.FromFile kept open, so Editmovie can delete
            ' the stored cover. Pressing remove when no picture is shown changes nothing.
            coverImagePic.Image.Dispose()
            coverImagePic.Image = Nothing
            imagechanged = True
        End If
    End Sub

    Private Sub ImportVideoButtonImage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles importVideoButtonImage.Click

        ' Closing right after the import call means this dialog never saves anything on the import
        ' path.
        base.ImportVideoModule()
        Me.Close()
    End Sub

    Private Sub txtDesc_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles descTextBox.Enter, _
                                                                                            producerTextBox.Enter, sourceTextBox.Enter, distributorTextBox.Enter

        'prevent default accept button from triggering when enter key is pressed in the textboxes above
        Me.AcceptButton = Nothing
    End Sub

    ''' <summary>
    ''' Puts OK back as the accept button once focus leaves any of the four boxes, reversing the
    ''' handler above.
    ''' </summary>
    Private Sub txtDesc_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles descTextBox.Leave, producerTextBox.Leave, distributorTextBox.Leave, _
                                                                                        sourceTextBox.Leave
        'restore default accept button
        Me.AcceptButton = Me.okButton
    End Sub

    Private Sub screenrightsLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Clicking the label flips the check box. It has no Handles clause, so it runs only when
        ' wired to an event.
        If screenrightsCheckBox.Checked Then
            screenrightsCheckBox.Checked = False
        Else
            screenrightsCheckBox.Checked = True
        End If
    End Sub

    Private Sub protectedLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Flips the protected check box the same way the screenrights label handler does.
        If protectedCheckBox.Checked Then
            protectedCheckBox.Checked = False
        Else
            protectedCheckBox.Checked = True
        End If
    End Sub

    Private Sub toggleAudienceModeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toggleAudienceModeButton.Click

        ' Exactly one of the grade text box and the combo box panel is visible and in the tab
        ' order at a time; each click swaps them.
        If Me.ageGroupTextBox.Visible = False Then
            Me.ageGroupTextBox.Visible = True
            Me.ageGroupTextBox.TabStop = True
            Me.audienceTogglePanel.Visible = False
            Me.audienceTogglePanel.TabStop = False
        Else
            Me.audienceTogglePanel.Visible = True
            Me.audienceTogglePanel.TabStop = True
            Me.ageGroupTextBox.Visible = False
            Me.ageGroupTextBox.TabStop = False
        End If
    End Sub
    Private Sub audienceFromComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles audienceFromComboBox.SelectedIndexChanged
        ' Keeps From at or below To by pulling To up. The change fires To's handler, whose check
        ' then fails, so the two handlers do not loop: From moved to 3 while To is at 1 sets To to
        ' 3, and 3 < 3 is false.
        If Me.audienceFromComboBox.SelectedIndex > Me.audienceToComboBox.SelectedIndex Then
            audienceToComboBox.SelectedIndex = audienceFromComboBox.SelectedIndex
        End If
    End Sub
    Private Sub audienceToComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles audienceToComboBox.SelectedIndexChanged
        ' The mirror rule pushes From down to To when To drops below it, again without bouncing
        ' back.
        If Me.audienceToComboBox.SelectedIndex < Me.audienceFromComboBox.SelectedIndex Then
            audienceFromComboBox.SelectedIndex = audienceToComboBox.SelectedIndex
        End If
    End Sub
    ''' <summary>
    ''' Has no As clause, so it returns Object. It reads the PermissionValue of the category held in
    ''' the category field on its own connection, and AddMovie pastes the result into the new row's
    ''' UPDATE.
    ''' </summary>
    Private Function GetPermissionValFromCategory()
        'Determine whether the category we are adding something
        'into has permissions. The permissions in the category
        'override the permissions for the item.
        Dim getCategoryValue As String = "SELECT * FROM CV_Categories" + _
            " WHERE ID=" & category & " ORDER BY ID;"
        Dim connect As New Database
        Dim conn As OleDbConnection = connect.GetConnection
        Dim getCategoryCmd As New OleDbCommand(getCategoryValue, conn)
        getCategoryCmd.CommandTimeout = 30
        Dim categoryDA As New OleDbDataAdapter
        categoryDA.SelectCommand = getCategoryCmd
        Dim categorySet As New DataSet
        categoryDA.Fill(categorySet, "Categories")
        Dim categoryTable As DataTable
        categoryTable = categorySet.Tables("Categories")

        Dim categoryRow As DataRow
        Dim categoryPermissionValue As String
        ' Each row overwrites the variable, so the last matching row wins. With no matching
        ' category it stays Nothing, and that is what the function returns.
        For Each categoryRow In categoryTable.Rows
            categoryPermissionValue = categoryRow("PermissionValue").ToString
        Next
        categoryTable.Dispose()
        categorySet.Dispose()
        getCategoryCmd.Connection.Dispose()
        getCategoryCmd.Dispose()
        conn.Close()
        conn.Dispose()

        Return categoryPermissionValue

    End Function

End Class

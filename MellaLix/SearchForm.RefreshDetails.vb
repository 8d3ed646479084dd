' Loads one library record by ID and shows its fields in the search form's detail panels for
' videos, audio, podcast channels, images and learning objects. Each kind can be read two ways: a
' *_Direct method queries CV_Videos over OleDb and packs the row's columns into a string array by
' position, while a *_Cache method reads a ClkPackage from the given reader. Both paths end in an
' overloaded Set*Details method that enables the panel's text boxes, writes their text and resets
' their back colours. The audio, podcast, image and learning-object dispatchers choose the direct
' path when the datasource is Nothing, turn any exception into a message, and then bring that
' kind's group box to the front. When the record is not found, both paths show an information
' message asking the user to press F5.
Imports ElvaRia
Imports ElvaRia.Upload.Components.Extensions.StringExtension
Imports ElvaRia.Exchange.Components
Imports FenviNor
Imports ElvaRia.Data.Local
Imports ElvaRia.CvIO

Partial Public Class SearchForm
    Inherits System.Windows.Forms.Form

#Region "Direct Database Access"

    ''' <summary>
    ''' Reads the video row straight from the database and shows it through the string-array
    ''' overload of SetVideoDetails.
    ''' </summary>
    Private Sub RefreshVideoDetails_Direct(ByVal videoID As Integer)

        ' Every column of CV_Videos is selected for the one ID, so the loop below sees zero rows
        ' when the record is gone.
        Dim strSQL As String = "SELECT * FROM CV_Videos WHERE ID=" & videoID & ";"

        Dim dbOps As New Database

        ' GetConnection may return Nothing. That case, a False from OpenWithCheck, and any
        ' exception from either call all end in Application.Exit and Return, before any command is
        ' built, so the panel is left untouched.
        Dim conn As OleDb.OleDbConnection = dbOps.GetConnection()

        Try
            If conn Is Nothing Then
                Application.Exit()
                Return
            End If

            If dbOps.OpenWithCheck(conn) = False Then
                Application.Exit()
                Return
            End If


        Catch ex As Exception
            Application.Exit()
            Return
        End Try

        ' The command and adapter are built only after the connection has opened. From here on,
        ' the Finally block below disposes the adapter, command and connection whether the fill
        ' and display succeed or throw.
        Dim cmd As New OleDb.OleDbCommand(strSQL, conn)
        cmd.CommandTimeout = 30

        Dim da As New OleDb.OleDbDataAdapter
        Try
        da.SelectCommand = cmd

        Dim ds As New DataSet
        ' Fill copies the matching rows into a table named Videos in a new DataSet, and the values
        ' below are then read from that table.
        da.Fill(ds, "Videos")

        Dim dt As DataTable = ds.Tables("Videos")


        Dim row As DataRow
        ' SetVideoDetails is called once per row, so if several rows shared the ID the panel would
        ' end up showing the last one.
        For Each row In dt.Rows


            ' A bound of 8 gives nine slots, 0 to 8. Only 0 to 7 are filled, and their positions
            ' must match the indices the string-array overload of SetVideoDetails reads.
            Dim videoDetails(8) As String
            ' Title and duration are guarded, so a failed read leaves an empty string instead of
            ' ending the loop. An exception from the unguarded reads below leaves the method
            ' through Finally.
            Try
                videoDetails(0) = row("VideoTitle").ToString()
            Catch ex As Exception
                videoDetails(0) = ""
            End Try

            Try
                videoDetails(1) = row("Duration").ToString()
            Catch ex As Exception
                videoDetails(1) = ""
            End Try

            ' ToString on a DBNull field gives an empty string, so null columns show as blank
            ' boxes.
            videoDetails(2) = row("ProdYear").ToString()
            videoDetails(3) = row("Producer").ToString()
            videoDetails(4) = row("ItemCode").ToString()

            ' Slot 5 holds the rating text looked up from AudienceRatingID. A failure in the
            ' conversion or in the lookup leaves it empty.
            Try
                videoDetails(5) = RatingUtils.RatingStringByID(CInt(row("AudienceRatingID").ToString))
            Catch ex As Exception
                videoDetails(5) = ""
            End Try
            

            Try

                ' Only a positive IntendedAudienceValue is turned into an audience string; zero or
                ' a negative value falls back to GradeLevel. For example, 0 shows GradeLevel, and
                ' a DBNull value makes CInt throw, so the catch also shows GradeLevel.
                If CInt(row.Item("IntendedAudienceValue")) > 0 Then
                    videoDetails(6) = AudienceLevelUtils.AudienceStringByIntended(CInt(row.Item("IntendedAudienceValue")))
                Else
                    videoDetails(6) = row("GradeLevel").ToString()
                End If

            Catch ex As Exception

                videoDetails(6) = row("GradeLevel").ToString()
            End Try

            videoDetails(7) = row("Description").ToString()

            SetVideoDetails(videoDetails)

        Next

        ' The count is checked after the loop, so the not-found message appears only when the
        ' query matched nothing and SetVideoDetails was never called.
        If dt.Rows.Count = 0 Then
            MsgBox("This video could not be located on ElvaRia. It may have been recently removed by another ElvaRia Publisher user." & vbNewLine & vbNewLine & _
                   "Please refresh ElvaRia Publisher by pressing the F5 key.", MsgBoxStyle.Information, Me.Text)
        End If

        dt.Dispose()
        Finally
        ' The adapter is disposed first, then the command's connection, which is the conn object
        ' the command was built with, then the command itself.
        da.Dispose()

        cmd.Connection.Dispose()
        cmd.Dispose()

        conn.Close()
        conn.Dispose()
        End Try


    End Sub


    ''' <summary>
    ''' Reads the video from the given reader into a ClkPackage and shows it through the ClkPackage
    ''' overload of SetVideoDetails. The Using block disposes the package on either Return.
    ''' </summary>
    Private Sub RefreshVideoDetails_Cache(ByVal recordID As Integer, ByVal datasource As ICvdbReader)

        Using clkPkg As New ClkPackage

            clkPkg.ReadLibraryRecord(recordID, datasource)

            ' An ID of zero or less after the read is taken to mean the record was not found. The
            ' message is shown and the panel keeps its earlier values.
            If clkPkg.ID <= 0 Then
                MsgBox("This video could not be located on ElvaRia. It may have been recently removed by another ElvaRia Publisher user." & vbNewLine & vbNewLine & _
                       "Please refresh ElvaRia Publisher by pressing the F5 key.", MsgBoxStyle.Information, Me.Text)
                Return
            End If

            SetVideoDetails(clkPkg)
            Return
        End Using

    End Sub

    ''' <summary>
    ''' A datasource of Nothing means read straight from the database; anything else is read from
    ''' the cache. Any exception from either path is reported in a message, and the audio group box
    ''' is still brought to the front. Its fields then keep whatever they held before.
    ''' </summary>
    Private Sub RefreshAudioDetails(ByVal videoID As Integer, ByVal datasource As ICvdbReader)

        Try
            If datasource Is Nothing Then
                RefreshAudioDetails_Direct(videoID)
            Else
                RefreshAudioDetails_Cache(videoID, datasource)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

        audioDetailsGroupBox.BringToFront()

    End Sub

    ''' <summary>
    ''' Uses the same query, connection checks and cleanup as the video direct path, but the row
    ''' goes to SetAudioDetails and slot 5 carries the Source column instead of a rating. No column
    ''' read here is individually guarded, so a missing column throws out of the method and is
    ''' reported by RefreshAudioDetails.
    ''' </summary>
    Private Sub RefreshAudioDetails_Direct(ByVal videoID As Integer)

        Dim strSQL As String = "SELECT * FROM CV_Videos WHERE ID=" & videoID & ";"

        Dim dbOps As New Database

        Dim conn As OleDb.OleDbConnection = dbOps.GetConnection()

        Try
            If conn Is Nothing Then
                Application.Exit()
                Return
            End If

            If dbOps.OpenWithCheck(conn) = False Then
                Application.Exit()
                Return
            End If


        Catch ex As Exception
            Application.Exit()
            Return
        End Try

        Dim cmd As New OleDb.OleDbCommand(strSQL, conn)
        cmd.CommandTimeout = 30

        Dim da As New OleDb.OleDbDataAdapter
        Try
        da.SelectCommand = cmd

        Dim ds As New DataSet
        da.Fill(ds, "Audio")

        Dim dt As DataTable = ds.Tables("Audio")

        Dim row As DataRow
        For Each row In dt.Rows

            Dim audioDetails(8) As String
            audioDetails(0) = row("VideoTitle").ToString()
            audioDetails(1) = row("Duration").ToString()
            audioDetails(2) = row("ProdYear").ToString()
            audioDetails(3) = row("Producer").ToString()
            audioDetails(4) = row("ItemCode").ToString()
            audioDetails(5) = row("Source").ToString()

            Try
                ' Any non-zero value is looked up here, so a negative IntendedAudienceValue such
                ' as -1 is passed to AudienceStringByIntended, whereas the video path would show
                ' GradeLevel for it. Zero or an unconvertible value shows GradeLevel.
                If CInt(row.Item("IntendedAudienceValue")) <> 0 Then
                    audioDetails(6) = AudienceLevelUtils.AudienceStringByIntended(CInt(row.Item("IntendedAudienceValue")))
                Else
                    audioDetails(6) = row("GradeLevel").ToString()
                End If

            Catch ex As Exception

                audioDetails(6) = row("GradeLevel").ToString()
            End Try

            audioDetails(7) = row("Description").ToString()

            SetAudioDetails(audioDetails)

        Next

        If dt.Rows.Count = 0 Then
            MsgBox("This audio object could not be located on ElvaRia. It may have been recently removed by another ElvaRia Publisher user." & vbNewLine & vbNewLine & _
                   "Please refresh ElvaRia Publisher by pressing the F5 key.", MsgBoxStyle.Information, Me.Text)
        End If

        dt.Dispose()
        Finally
        da.Dispose()

        cmd.Connection.Dispose()
        cmd.Dispose()

        conn.Close()
        conn.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Audio cache path with the same flow as the video one: an ID of zero or less means not found,
    ''' otherwise SetAudioDetails receives the package.
    ''' </summary>
    Private Sub RefreshAudioDetails_Cache(ByVal recordID As Integer, ByVal datasource As LibraryDataSource)

        Using clkPkg As New ClkPackage
            clkPkg.ReadLibraryRecord(recordID, datasource)

            If clkPkg.ID <= 0 Then
                MsgBox("This audio object could not be located on ElvaRia. It may have been recently removed by another ElvaRia Publisher user." & vbNewLine & vbNewLine & _
                       "Please refresh ElvaRia Publisher by pressing the F5 key.", MsgBoxStyle.Information, Me.Text)
                Return
            End If

            SetAudioDetails(clkPkg)
            Return
        End Using

    End Sub

    ''' <summary>
    ''' Same dispatch as the audio method: Nothing selects the database path, and errors are
    ''' reported before the podcast group box is raised.
    ''' </summary>
    Private Sub RefreshPodcastChannelDetails(ByVal videoID As Integer, ByVal datasource As ICvdbReader)

        Try
            If datasource Is Nothing Then
                RefreshPodcastChannelDetails_Direct(videoID)
            Else
                RefreshPodcastChannelDetails_Cache(videoID, datasource)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

        podcastDetailsGroupBox.BringToFront()

    End Sub

    ''' <summary>
    ''' Podcast channels are read from the same CV_Videos table. The array differs from the other
    ''' kinds: slot 1 holds the Publisher column and slot 2 is never set, which SetPodcastDetails
    ''' accounts for by not reading it.
    ''' </summary>
    Private Sub RefreshPodcastChannelDetails_Direct(ByVal videoID As Integer)

        Dim strSQL As String = "SELECT * FROM CV_Videos WHERE ID=" & videoID & ";"

        Dim dbOps As New Database

        Dim conn As OleDb.OleDbConnection = dbOps.GetConnection()

        Try
            If conn Is Nothing Then
                Application.Exit()
                Return
            End If

            If dbOps.OpenWithCheck(conn) = False Then
                Application.Exit()
                Return
            End If


        Catch ex As Exception
            Application.Exit()
            Return
        End Try

        Dim cmd As New OleDb.OleDbCommand(strSQL, conn)
        cmd.CommandTimeout = 30

        Dim da As New OleDb.OleDbDataAdapter
        Try
        da.SelectCommand = cmd

        Dim ds As New DataSet
        ' The table is named Audio, as in the audio method. Each call makes its own DataSet, so
        ' the name only has to match the Tables lookup on the next line.
        da.Fill(ds, "Audio")

        Dim dt As DataTable = ds.Tables("Audio")

        Dim row As DataRow
        For Each row In dt.Rows

            Dim podcastDetails(8) As String
            podcastDetails(0) = row("VideoTitle").ToString()
            podcastDetails(1) = row("Publisher").ToString()
            podcastDetails(3) = row("Producer").ToString()
            podcastDetails(4) = row("ItemCode").ToString()
            ' Slot 5 (Source) ends up in the podcast distributor box.
            podcastDetails(5) = row("Source").ToString()

            Try
                If CInt(row.Item("IntendedAudienceValue")) <> 0 Then
                    podcastDetails(6) = AudienceLevelUtils.AudienceStringByIntended(CInt(row.Item("IntendedAudienceValue")))
                Else
                    podcastDetails(6) = row("GradeLevel").ToString()
                End If

            Catch ex As Exception

                podcastDetails(6) = row("GradeLevel").ToString()
            End Try

            podcastDetails(7) = row("Description").ToString()

            SetPodcastDetails(podcastDetails)

        Next

        If dt.Rows.Count = 0 Then
            MsgBox("This audio object could not be located on ElvaRia. It may have been recently removed by another ElvaRia Publisher user." & vbNewLine & vbNewLine & _
                   "Please refresh ElvaRia Publisher by pressing the F5 key.", MsgBoxStyle.Information, Me.Text)
        End If

        dt.Dispose()
        Finally
        da.Dispose()

        cmd.Connection.Dispose()
        cmd.Dispose()

        conn.Close()
        conn.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Podcast cache path with the same not-found rule as the other kinds, handing the package to
    ''' SetPodcastDetails.
    ''' </summary>
    Private Sub RefreshPodcastChannelDetails_Cache(ByVal recordID As Integer, ByVal datasource As ICvdbReader)

        Using clkPkg As New ClkPackage
            clkPkg.ReadLibraryRecord(recordID, datasource)

            If clkPkg.ID <= 0 Then
                MsgBox("This audio object could not be located on ElvaRia. It may have been recently removed by another ElvaRia Publisher user." & vbNewLine & vbNewLine & _
                       "Please refresh ElvaRia Publisher by pressing the F5 key.", MsgBoxStyle.Information, Me.Text)
                Return
            End If

            SetPodcastDetails(clkPkg)
            Return
        End Using

    End Sub
    ''' <summary>
    ''' Image dispatcher: Nothing selects the database path, and any exception becomes an
    ''' exclamation message. The image group box is raised in every case, so after a failed read it
    ''' shows whatever its fields held before.
    ''' </summary>
    Private Sub RefreshImageDetails(ByVal videoID As Integer, ByVal datasource As ICvdbReader)

        Try
            If datasource Is Nothing Then
                RefreshImageDetails_Direct(videoID)
            Else
                RefreshImageDetails_Cache(videoID, datasource)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

        imageDetailsGroupBox.BringToFront()

    End Sub

    ''' <summary>
    ''' Image direct path, with the same query, connection checks and cleanup as the others. The
    ''' row's fields are packed into the common nine-slot array and passed to SetImageDetails.
    ''' </summary>
    Private Sub RefreshImageDetails_Direct(ByVal videoID As Integer)

        Dim strSQL As String = "SELECT * FROM CV_Videos WHERE ID=" & videoID & ";"

        Dim dbOps As New Database

        Dim conn As OleDb.OleDbConnection = dbOps.GetConnection()

        Try
            If conn Is Nothing Then
                Application.Exit()
                Return
            End If

            If dbOps.OpenWithCheck(conn) = False Then
                Application.Exit()
                Return
            End If


        Catch ex As Exception
            Application.Exit()
            Return
        End Try

        Dim cmd As New OleDb.OleDbCommand(strSQL, conn)
        cmd.CommandTimeout = 30

        Dim da As New OleDb.OleDbDataAdapter
        Try
        da.SelectCommand = cmd

        Dim ds As New DataSet
        da.Fill(ds, "Images")

        Dim dt As DataTable = ds.Tables("Images")

        Dim row As DataRow
        For Each row In dt.Rows

            Dim imageDetails(8) As String
            imageDetails(0) = row("VideoTitle").ToString()
            imageDetails(1) = row("Duration").ToString()
            imageDetails(2) = row("ProdYear").ToString()
            imageDetails(3) = row("Producer").ToString()
            imageDetails(4) = row("ItemCode").ToString()
            ' Slot 5 holds Source for images, as for audio and learning objects; only the video
            ' array puts the rating there.
            imageDetails(5) = row("Source").ToString()

            Try
                If CInt(row.Item("IntendedAudienceValue")) <> 0 Then
                    imageDetails(6) = AudienceLevelUtils.AudienceStringByIntended(CInt(row.Item("IntendedAudienceValue")))
                Else
                    imageDetails(6) = row("GradeLevel").ToString()
                End If

            Catch ex As Exception

                imageDetails(6) = row("GradeLevel").ToString()
            End Try

            imageDetails(7) = row("Description").ToString()

            SetImageDetails(imageDetails)

        Next

        If dt.Rows.Count = 0 Then
            MsgBox("This image collection could not be located on ElvaRia. It may have been recently removed by another ElvaRia Publisher user." & vbNewLine & vbNewLine & _
                   "Please refresh ElvaRia Publisher by pressing the F5 key.", MsgBoxStyle.Information, Me.Text)
        End If

        dt.Dispose()
        Finally
        da.Dispose()

        cmd.Connection.Dispose()
        cmd.Dispose()

        conn.Close()
        conn.Dispose()
        End Try

    End Sub


    ''' <summary>
    ''' Image cache path. A package ID of zero or less shows the image-collection message instead of
    ''' calling SetImageDetails.
    ''' </summary>
    Private Sub RefreshImageDetails_Cache(ByVal recordID As Integer, ByVal datasource As LibraryDataSource)

        Using clkPkg As New ClkPackage

            clkPkg.ReadLibraryRecord(recordID, datasource)

            If clkPkg.ID <= 0 Then
                MsgBox("This image collection could not be located on ElvaRia. It may have been recently removed by another ElvaRia Publisher user." & vbNewLine & vbNewLine & _
                       "Please refresh ElvaRia Publisher by pressing the F5 key.", MsgBoxStyle.Information, Me.Text)
                Return
            End If

            SetImageDetails(clkPkg)
            Return
        End Using

    End Sub

    ''' <summary>
    ''' Learning-object dispatcher with the same Nothing test, message on error and BringToFront
    ''' after the Try as the image one.
    ''' </summary>
    Private Sub RefreshLearningObjectDetails(ByVal videoID As Integer, ByVal datasource As ICvdbReader)

        Try
            If datasource Is Nothing Then
                RefreshLearningObjectDetails_Direct(videoID)
            Else
                RefreshLearningObjectDetails_Cache(videoID, datasource)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

        loDetailsGroupBox.BringToFront()

    End Sub

    ''' <summary>
    ''' Learning-object direct path, parallel to the image one. It fills a LearningObjects table and
    ''' hands the array to SetLODetails.
    ''' </summary>
    Private Sub RefreshLearningObjectDetails_Direct(ByVal videoID As Integer)

        Dim strSQL As String = "SELECT * FROM CV_Videos WHERE ID=" & videoID & ";"

        Dim dbOps As New Database

        Dim conn As OleDb.OleDbConnection = dbOps.GetConnection()

        Try
            If conn Is Nothing Then
                Application.Exit()
                Return
            End If

            If dbOps.OpenWithCheck(conn) = False Then
                Application.Exit()
                Return
            End If


        Catch ex As Exception
            Application.Exit()
            Return
        End Try

        Dim cmd As New OleDb.OleDbCommand(strSQL, conn)
        cmd.CommandTimeout = 30

        Dim da As New OleDb.OleDbDataAdapter
        Try
        da.SelectCommand = cmd

        Dim ds As New DataSet
        da.Fill(ds, "LearningObjects")

        Dim dt As DataTable = ds.Tables("LearningObjects")

        Dim row As DataRow
        For Each row In dt.Rows

            Dim loDetails(8) As String
            loDetails(0) = row("VideoTitle").ToString()
            loDetails(1) = row("Duration").ToString()
            loDetails(2) = row("ProdYear").ToString()
            loDetails(3) = row("Producer").ToString()
            loDetails(4) = row("ItemCode").ToString()
            loDetails(5) = row("Source").ToString()

            Try
                If CInt(row.Item("IntendedAudienceValue")) <> 0 Then
                    loDetails(6) = AudienceLevelUtils.AudienceStringByIntended(CInt(row.Item("IntendedAudienceValue")))
                Else
                    loDetails(6) = row("GradeLevel").ToString()
                End If

            Catch ex As Exception

                loDetails(6) = row("GradeLevel").ToString()
            End Try

            loDetails(7) = row("Description").ToString()

            SetLODetails(loDetails)

        Next

        If dt.Rows.Count = 0 Then
            MsgBox("This learning object could not be located on ElvaRia. It may have been recently removed by another ElvaRia Publisher user." & vbNewLine & vbNewLine & _
                   "Please refresh ElvaRia Publisher by pressing the F5 key.", MsgBoxStyle.Information, Me.Text)
        End If

        dt.Dispose()
        Finally
        da.Dispose()

        cmd.Connection.Dispose()
        cmd.Dispose()

        conn.Close()
        conn.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Learning-object cache path. It returns early with the learning-object message when the read
    ''' leaves ID at zero or less.
    ''' </summary>
    Private Sub RefreshLearningObjectDetails_Cache(ByVal recordID As Integer, ByVal datasource As LibraryDataSource)

        Using clkPkg As New ClkPackage
            clkPkg.ReadLibraryRecord(recordID, datasource)

            If clkPkg.ID <= 0 Then
                MsgBox("This learning object could not be located on ElvaRia. It may have been recently removed by another ElvaRia Publisher user." & vbNewLine & vbNewLine & _
                       "Please refresh ElvaRia Publisher by pressing the F5 key.", MsgBoxStyle.Information, Me.Text)
                Return
            End If

            SetLODetails(clkPkg)
            Return
        End Using

    End Sub

#End Region

#Region "Video Details"

    ''' <summary>
    ''' Shows a video from the positional array built by RefreshVideoDetails_Direct: 0 title, 1
    ''' duration, 2 year, 3 producer, 4 item code, 5 rating, 6 age group, 7 description. The boxes
    ''' are enabled before their text is written, and their back colours are reset afterwards.
    ''' </summary>
    Private Sub SetVideoDetails(ByVal details() As String)

        'Library Item Details
        yearTextBox.Enabled = True
        videoTitleTextBox.Enabled = True
        producerTextBox.Enabled = True
        durationTextBox.Enabled = True
        itemCodeTextBox.Enabled = True
        ratingTextBox.Enabled = True
        ageGroupTextBox.Enabled = True
        descriptionTextBox.Enabled = True

        videoTitleTextBox.Text = details(0)
        durationTextBox.Text = details(1)
        yearTextBox.Text = details(2)
        producerTextBox.Text = details(3)
        itemCodeTextBox.Text = details(4)
        ratingTextBox.Text = details(5)
        ageGroupTextBox.Text = details(6)
        descriptionTextBox.Text = details(7)

        yearTextBox.BackColor = SystemColors.Window
        videoTitleTextBox.BackColor = SystemColors.Window
        producerTextBox.BackColor = SystemColors.Window
        durationTextBox.BackColor = SystemColors.Window
        itemCodeTextBox.BackColor = SystemColors.Window
        ratingTextBox.BackColor = SystemColors.Window
        ageGroupTextBox.BackColor = SystemColors.Window
        ' The description box is set to a fixed white, while the other boxes follow the system
        ' window colour.
        descriptionTextBox.BackColor = Color.White

    End Sub

    ''' <summary>
    ''' Shows a video from a ClkPackage read by the cache path. Text comes from the package's
    ''' properties instead of array slots, and the item code box takes the package's Identifier.
    ''' </summary>
    Private Sub SetVideoDetails(ByVal clkPkg As ClkPackage)

        'Library Item Details
        yearTextBox.Enabled = True
        videoTitleTextBox.Enabled = True
        producerTextBox.Enabled = True
        durationTextBox.Enabled = True
        itemCodeTextBox.Enabled = True
        ratingTextBox.Enabled = True
        ageGroupTextBox.Enabled = True
        descriptionTextBox.Enabled = True

        videoTitleTextBox.Text = clkPkg.Title
        durationTextBox.Text = clkPkg.Duration
        yearTextBox.Text = clkPkg.Year
        producerTextBox.Text = clkPkg.Producer
        itemCodeTextBox.Text = clkPkg.Identifier

        Dim rating As String = String.Empty

        ' A rating ID that RatingStringByID rejects leaves the rating box empty instead of
        ' stopping the method.
        Try
            rating = RatingUtils.RatingStringByID(clkPkg.AudienceRatingID)
        Catch ex As Exception
        End Try

        ratingTextBox.Text = rating

        ' The age group text comes from LibraryMain.GetAudienceGroupName rather than from the
        ' IntendedAudienceValue or GradeLevel choice the direct path makes.
        ageGroupTextBox.Text = LibraryMain.GetAudienceGroupName(clkPkg)

        Dim Description As String = Nothing

        ' A null or empty description is shown as empty; anything else goes through
        ' FormatLineBreak before display.
        If String.IsNullOrEmpty(clkPkg.Description) Then
            Description = String.Empty
        Else
            Description = FormatLineBreak(clkPkg.Description)
        End If

        descriptionTextBox.Text = Description

        yearTextBox.BackColor = SystemColors.Window
        videoTitleTextBox.BackColor = SystemColors.Window
        producerTextBox.BackColor = SystemColors.Window
        durationTextBox.BackColor = SystemColors.Window
        itemCodeTextBox.BackColor = SystemColors.Window
        ratingTextBox.BackColor = SystemColors.Window
        ageGroupTextBox.BackColor = SystemColors.Window
        descriptionTextBox.BackColor = Color.White

    End Sub

    ''' <summary>
    ''' Shows a video from a CLK work item. Unlike the other two overloads, the item code comes from
    ''' ItemCode, the description is shown unformatted, and the description box takes
    ''' SystemColors.Window like the rest.
    ''' </summary>
    Private Sub SetVideoDetails(ByVal workingItem As ElvaRia.Components.CommonFolder.CLK)

        'Library Item Details
        yearTextBox.Enabled = True
        videoTitleTextBox.Enabled = True
        producerTextBox.Enabled = True
        durationTextBox.Enabled = True
        itemCodeTextBox.Enabled = True
        ratingTextBox.Enabled = True
        ageGroupTextBox.Enabled = True
        descriptionTextBox.Enabled = True

        videoTitleTextBox.Text = workingItem.Title
        durationTextBox.Text = workingItem.Duration
        yearTextBox.Text = workingItem.Year
        producerTextBox.Text = workingItem.Producer
        itemCodeTextBox.Text = workingItem.ItemCode

        Dim rating As String = String.Empty

        Try
            ' A failed rating lookup is swallowed, so the box shows the empty default set just
            ' above.
            rating = RatingUtils.RatingStringByID(workingItem.Rating)
        Catch ex As Exception
        End Try

        ratingTextBox.Text = rating

        ' The age group is written only when Audience is positive. Otherwise the box is left
        ' empty.
        ageGroupTextBox.Text = String.Empty
        If workingItem.Audience > 0 Then
            Try
                ageGroupTextBox.Text = AudienceLevelUtils.AudienceStringByIntended(workingItem.Audience)
            Catch ex As Exception
            End Try
        End If


        descriptionTextBox.Text = workingItem.Description

        yearTextBox.BackColor = SystemColors.Window
        videoTitleTextBox.BackColor = SystemColors.Window
        producerTextBox.BackColor = SystemColors.Window
        durationTextBox.BackColor = SystemColors.Window
        itemCodeTextBox.BackColor = SystemColors.Window
        ratingTextBox.BackColor = SystemColors.Window
        ageGroupTextBox.BackColor = SystemColors.Window
        descriptionTextBox.BackColor = SystemColors.Window

    End Sub


#End Region

#Region "Podcast Details"

    ''' <summary>
    ''' Fills the podcast panel from the array built by RefreshPodcastChannelDetails_Direct. Index 2
    ''' is skipped because that method leaves it unset.
    ''' </summary>
    Private Sub SetPodcastDetails(ByVal details() As String)

        'Library Item Details
        podcastTitleTextBox.Enabled = True
        podcastProducerTextBox.Enabled = True
        podcastPublisherTextBox.Enabled = True
        podcastItemCodeTextBox.Enabled = True
        podcastDistributorTextBox.Enabled = True
        podcastAgeGroupTextBox.Enabled = True
        podcastDescriptionTextBox.Enabled = True

        podcastTitleTextBox.Text = details(0)
        ' Slot 1 is the publisher here, not the duration it holds for videos.
        podcastPublisherTextBox.Text = details(1)
        ' Slot 3 is the producer, matching its position in the other kinds' arrays.
        podcastProducerTextBox.Text = details(3)
        podcastItemCodeTextBox.Text = details(4)
        podcastDistributorTextBox.Text = details(5)
        podcastAgeGroupTextBox.Text = details(6)
        podcastDescriptionTextBox.Text = details(7)

        podcastTitleTextBox.BackColor = SystemColors.Window
        podcastProducerTextBox.BackColor = SystemColors.Window
        podcastPublisherTextBox.BackColor = SystemColors.Window
        podcastItemCodeTextBox.BackColor = SystemColors.Window
        podcastDistributorTextBox.BackColor = SystemColors.Window
        podcastAgeGroupTextBox.BackColor = SystemColors.Window
        podcastDescriptionTextBox.BackColor = Color.White

    End Sub

#End Region

End Class

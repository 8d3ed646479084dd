Imports Microsoft.Win32
Imports System.IO
Imports System.Data.OleDb
Imports CalnoRex

''' <summary>
''' Wizard form that records a digital video's details in CV_Videos, adds it to the parent category
''' node in the library tree, and then passes the chapter files to the main form for import.
''' </summary>
Public Class AddVideoFromDrDivX

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Main library form; it receives the new tree node, the chapter import and the module import.
    ''' </summary>
    Dim base As LibraryMain
    ''' <summary>
    ''' ID of the target category, taken from the tree node's Tag; it is written into the new row
    ''' and used as the source of permissions.
    ''' </summary>
    Dim categoryID As Integer
    Dim parentTreeNode As TreeNode
    ''' <summary>
    ''' Path of the .vob file chosen in the DVD dialog; it is passed quoted to Dr. DivX.
    ''' </summary>
    Dim inputSource As String
    Dim inputDigitalFileName As String
    ''' <summary>
    ''' Chapter file paths given by the caller; they are imported after a successful save, or
    ''' deleted on cancel when deleteFilesOnImportation is set.
    ''' </summary>
    Dim chapterFileNames() As String
    Public deleteFilesOnImportation As Boolean = False
    ''' <summary>
    ''' Full path of the chosen cover image, or empty when there is none; AddMovieFromDigital copies
    ''' the image only when this is not empty.
    ''' </summary>
    Dim imagefilename As String
    Dim vidCover As String
    Dim hasDrDivXInstalled As Boolean
    ''' <summary>
    ''' Set only by checkForDrDivX; every Dr. DivX launch derives its working directory from it.
    ''' </summary>
    Dim drDivXexeLocation As String
    Dim hasDigitalBeenDrDivXed As Boolean = False
    ''' <summary>
    ''' Reset at the start of AddMovieFromDigital and set only after the UPDATE and tree insert
    ''' succeed; the OK handlers stop when it is False.
    ''' </summary>
    Dim videoImported As Boolean = False

    ''' <summary>
    ''' baseForm must be a LibraryMain and category.Tag must convert to an Integer, or CType/CInt
    ''' throws before the form is usable.
    ''' </summary>
    Public Sub New(ByRef baseForm As Object, ByVal category As TreeNode, ByVal chapterFileNames() As String)
        MyBase.New()
        InitializeComponent()
        base = CType(baseForm, LibraryMain)
        categoryID = CInt(category.Tag)
        parentTreeNode = category
        Me.chapterFileNames = chapterFileNames
    End Sub

    ''' <summary>
    ''' Puts the caret in the title box so typing starts there.
    ''' </summary>
    Private Sub AddVideoWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SuspendLayout()

        videoTitleTextBoxDigital.Select()
        ResumeLayout()
    End Sub

    Private Sub addElvaRiaVideoButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        base.ImportVideoModule()
        Me.Close()
    End Sub

    Private Sub addVHSVideoStep4NextButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reads the Dr. DivX install path from HKLM; a missing key makes OpenSubKey return Nothing, so
    ''' GetValue throws and the function returns False; a present key without ExePath still returns
    ''' True with a Nothing location.
    ''' </summary>
    Private Function checkForDrDivX() As Boolean
        Try
            Dim DrDivXregKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\\DivXNetworks\\Dr.DivX\\General")
            drDivXexeLocation = CStr(DrDivXregKey.GetValue("ExePath"))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence as okButton_Click: save the record, and only if that succeeded hide the form,
    ''' pump pending messages so the hide repaints, then import chapters.
    ''' </summary>
    Private Sub addDigitalVideoStep3NextButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        AddMovieFromDigital()
        If Not videoImported Then Exit Sub
        Me.Hide()
        Application.DoEvents()
        base.AddTheseChapters(chapterFileNames, deleteFilesOnImportation)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Declared without a type, so it returns Object: True when the profile exists or was written,
    ''' and Nothing after the error message.
    ''' </summary>
    Private Function createElvaRiaDivXProfile()
        Try
            ' Profile path is relative to the Dr. DivX executable's folder, e.g.
            ' C:\Apps\DrDivX\Dr.DivX.exe gives C:\Apps\DrDivX\Profiles\Custom\ElvaRia.dip.
            Dim profileFileName As String = Path.GetDirectoryName(drDivXexeLocation) & "\Profiles\Custom\ElvaRia.dip"

            'If the profile has already been created then just mark it as such.
            Try
                ' Only warns when the HKCU default profile differs; a missing key throws inside
                ' this inner Try and is ignored, so profile creation still runs.
                Dim drDivXregKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\\DivXNetworks\\Dr.DivX\\General")
                If drDivXregKey.GetValue("DefaultProfileName") <> "ElvaRia" Then
                    MsgBox("The recommended ElvaRia encoding profile is not currently set as the default profile for Dr. DivX." & vbNewLine & vbNewLine & "Once the Dr. DivX application appears, please either set the ElvaRia profile as the default Dr. DivX profile or remember to select the ElvaRia profile prior to encoding your video.", MsgBoxStyle.OkOnly, "ElvaRia Video Wizard for Dr. DivX")
                End If
            Catch regex As Exception
                'do nothing
            End Try

            ' An existing profile is never overwritten, so user edits to it survive.
            If (File.Exists(profileFileName)) Then
                Return True
            End If

            ' INI-style profile: a [General] identity section and a [DivX Encoder Settings]
            ' section of key=value pairs.
            Dim fileContents As String = "[General]" & vbNewLine & _
            "Name=ElvaRia" & vbNewLine & _
            "Category=Custom" & vbNewLine & _
            "Certification=Home Theater" & vbNewLine & _
            "Version=1.0" & vbNewLine & vbNewLine & _
            "[DivX Encoder Settings]" & vbNewLine & _
            "MaxKeyFrameInterval=100" & vbNewLine & _
            "SceneChangeThreshold=30" & vbNewLine & _
            "LogFile=c:\cv.log" & vbNewLine & _
            "MvFile=c:\cv.mv" & vbNewLine & _
            "ResizeX=352" & vbNewLine & _
            "ResizeY=288" & vbNewLine & _
            "PixelAspectRatio=1" & vbNewLine & _
            "AudioBitrate=96" & vbNewLine & _
            "AudioSampRate=48000" & vbNewLine & _
            "VideoBitrate=900" & vbNewLine & _
            "ResizeFilter=2" & vbNewLine & _
            "VBRMode=0" & vbNewLine & _
            "AutoResize=0" & vbNewLine & _
            "FrameRate=25.0" & vbNewLine & _
            "AudioEncoding=0" & vbNewLine & vbNewLine

            ' FileMode.Create creates the file or truncates an existing one; the text is written
            ' as ASCII bytes.
            Dim fileStrm As FileStream = New FileStream(profileFileName, FileMode.Create)

            Dim byteArray() As Byte = System.Text.Encoding.ASCII.GetBytes(fileContents)
            fileStrm.Write(byteArray, 0, byteArray.Length)
            fileStrm.Close()

            Return True

        Catch ex As Exception
            MsgBox("ElvaRia could not add the custom ElvaRia Dr. DivX profile. Error: -3340" & vbNewLine & "Please contact your system administrator.", MsgBoxStyle.Exclamation, "ElvaRia")
        End Try
    End Function

    ''' <summary>
    ''' The DVD drive is assumed to be D:; the dialog starts in its VIDEO_TS folder only when
    ''' VIDEO_TS.IFO is found there.
    ''' </summary>
    Private Sub selectDVDButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim selectDVDFileDialog As OpenFileDialog = New OpenFileDialog

        If File.Exists("D:\VIDEO_TS\VIDEO_TS.IFO") Then
            selectDVDFileDialog.InitialDirectory = "D:\VIDEO_TS\"
        End If

        selectDVDFileDialog.Filter = "DVD Video files (*.vob)|*.vob"

        If selectDVDFileDialog.ShowDialog() = DialogResult.OK Then
            inputSource = selectDVDFileDialog.FileName

            Me.Cursor = Cursors.WaitCursor

            ' drDivXexeLocation must already hold a path; with Nothing, SetCurrentDirectory throws
            ' and the handler fails before launching.
            Directory.SetCurrentDirectory(Path.GetDirectoryName(drDivXexeLocation))
            createElvaRiaDivXProfile()


            Dim p As System.Diagnostics.Process

            Try
                ' The path is wrapped in quotes so a path containing spaces reaches Dr. DivX as
                ' one argument.
                p = System.Diagnostics.Process.Start("Dr.DivX.exe", """" & inputSource & """")
            Catch ex As Exception
                MsgBox("Dr. DivX could not be started. Error: " & ex.Message, MsgBoxStyle.Exclamation, "ElvaRia")
            End Try

            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Saves in two steps: insert a placeholder row to obtain an ID, then update that row with the
    ''' form's values, so the ID can name the cover file and the permissions.
    ''' </summary>
    Private Sub AddMovieFromDigital()
        Dim cnt As OleDbConnection = Nothing
        videoImported = False
        Try
            Dim sSQL As String = ""

            'create initial record
            sSQL = "INSERT INTO CV_Videos (VideoTitle, CoverImageFile, ObjectTypeID) VALUES ('-1','-1', 1);"

            Dim db As Database = New Database
            cnt = db.GetConnection

            Dim objCmd As OleDbCommand = New OleDbCommand(sSQL, cnt)
            'open the connection, run the command and close the connection
            objCmd.Connection.Open()
            objCmd.ExecuteNonQuery()
            ' @@IDENTITY is per connection, so it must run on the same open connection as the
            ' INSERT, before Close.
            objCmd.CommandText = "SELECT @@IDENTITY;"
            Dim newID As Integer = CInt(objCmd.ExecuteScalar())
            objCmd.Connection.Close()

            'get ID from that record
            sSQL = "SELECT ID FROM CV_Videos WHERE ID = ?;"

            ' Re-reads the row by ID; if no row comes back, Rows(0) throws and the outer Catch
            ' reports the error.
            Dim dCmd As OleDbCommand = New OleDbCommand(sSQL, cnt)
            dCmd.Parameters.AddWithValue("@ID", newID)
            dCmd.CommandTimeout = 30
            Dim dAdapter As OleDbDataAdapter = New OleDbDataAdapter
            dAdapter.SelectCommand = dCmd
            Dim dSet As DataSet = New DataSet
            dAdapter.Fill(dSet, "ChapterID")
            Dim dTable As DataTable = dSet.Tables("ChapterID")
            Dim videoID As Integer

            'first element is the one we want
            videoID = CInt(dTable.Rows(0)("ID"))


            dCmd.Connection.Close()

            ' Copies the category's permissions onto the new video row.
            Dim AccessManager As AccessManager = New AccessManager(cnt)
            AccessManager.PropagatePermission("CV_Categories", categoryID, "CV_Videos", videoID)
            AccessManager = Nothing

            Dim coverImageFileName As String
            ' The cover is stored as the ID plus the original extension, e.g. ID 42 and photo.jpg
            ' become CoverImages\42.jpg, replacing any existing file.
            If imagefilename <> "" Then
                coverImageFileName = videoID & Path.GetExtension(imagefilename)

                File.Copy(imagefilename, LibraryMain.DataPath & "CoverImages\" & videoID & Path.GetExtension(imagefilename), True)
            Else
                coverImageFileName = ""
            End If

            ' Check boxes map to 0/1 integers for the Attributes and Protected columns.
            Dim attributes As Integer = 0
            Dim [protected] As Integer = 0
            If screenrightsCheckBoxDigital.Checked = True Then
                attributes = 1
            End If

            If protectedCheckBoxDigital.Checked = True Then
                [protected] = 1
            End If

            ' Quotes are doubled inside literals; LocationRef is (Ceiling(Rnd*10)+1)*8379*ID, e.g.
            ' Rnd 0.42 gives 5+1=6, 6*8379=50274, times ID 12 gives 603288.
            sSQL = "UPDATE CV_Videos SET VideoTitle ='" & Replace(videoTitleTextBoxDigital.Text, "'", "''") & "', CoverImageFile = '" & Replace(coverImageFileName, "'", "''") & "', Duration ='" & Replace(durationTextBoxDigital.Text, "'", "''") & "', ProdYear ='" & Replace(yearTextBoxDigital.Text, "'", "''") & "',Producer ='" & Replace(producerTextBoxDigital.Text, "'", "''") & "',ItemCode ='" & Replace(txtItemCodeDigital.Text, "'", "''") & "', Distributor ='" & Replace(distributorTextBoxDigital.Text, "'", "''") & "',Description ='" & Replace(descTextBoxDigital.Text, "'", "''") & "', GradeLevel ='" & Replace(ageGroupTextBoxDigital.Text, "'", "''") & "', [Exists] = 0, LocationRef = '" & ((CLng(Math.Ceiling(Rnd() * 10) + 1) * 8379) * videoID) & "', CategoryID =" & categoryID & ", Attributes = " & attributes & ", Protected = " & [protected] & ", ProtectedKey = '" & Replace(protectedKeyTextBoxDigital.Text, "'", "''") & "' WHERE ID =" & videoID & ";"

            Dim insertVal As OleDbCommand = New OleDbCommand(sSQL, cnt)

            'open the connection, run the command and close the connection
            insertVal.Connection.Open()
            insertVal.ExecuteNonQuery()
            insertVal.Connection.Close()

            cnt.Close()

            'Add to the treeview
            base.AddNewVideoToTreeView(parentTreeNode, videoID, videoTitleTextBoxDigital.Text)
            videoImported = True
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
        Finally
            ' Runs on success and failure; closing an already closed OleDbConnection does nothing.
            If cnt IsNot Nothing Then cnt.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Any previous image is disposed before loading, because Image.FromFile keeps its file open
    ''' while the image is alive.
    ''' </summary>
    Private Sub imageBrowseButtonDigital_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles imageBrowseButtonDigital.Click
        Dim ResourcesFileDialog As OpenFileDialog = New OpenFileDialog

        ResourcesFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

        ResourcesFileDialog.Filter = "Image Files (*.gif; *.bmp; *.jpg)|*.gif; *.bmp; *.jpg"

        ResourcesFileDialog.RestoreDirectory = True

        If ResourcesFileDialog.ShowDialog() = DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            Try

                imagefilename = ""
                vidCover = ""

                If coverImagePicDigital.Image IsNot Nothing Then
                    coverImagePicDigital.Image.Dispose()
                    coverImagePicDigital.Image = Nothing
                End If

                imagefilename = ResourcesFileDialog.FileName

                vidCover = Path.GetFileName(imagefilename).ToString

                coverImagePicDigital.Image = Image.FromFile(Path.GetFullPath(imagefilename))

            Catch ex As Exception
                MsgBox("The selected image file is not in a valid format.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
            End Try
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Clearing imagefilename means the saved row gets an empty CoverImageFile and no file is
    ''' copied.
    ''' </summary>
    Private Sub removeImageButtonDigital_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles removeImageButtonDigital.Click
        If coverImagePicDigital.Image IsNot Nothing Then
            vidCover = ""
            imagefilename = ""
            coverImagePicDigital.Image.Dispose()
            coverImagePicDigital.Image = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Creates or checks the profile, then launches Dr. DivX on inputSource with no error handling;
    ''' a failed start throws.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Cursor = Cursors.WaitCursor
        Directory.SetCurrentDirectory(Path.GetDirectoryName(drDivXexeLocation))
        createElvaRiaDivXProfile()

        Dim p As System.Diagnostics.Process = System.Diagnostics.Process.Start("Dr.DivX.exe", """" & inputSource & """")

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Same launch as Button1_Click, but also sets hasDigitalBeenDrDivXed.
    ''' </summary>
    Private Sub convertToMPEG4Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Cursor = Cursors.WaitCursor
        Directory.SetCurrentDirectory(Path.GetDirectoryName(drDivXexeLocation))
        createElvaRiaDivXProfile()

        hasDigitalBeenDrDivXed = True

        Dim p As System.Diagnostics.Process = System.Diagnostics.Process.Start("Dr.DivX.exe", """" & inputSource & """")
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' The chapter import runs only after the video row exists, so the chapters have a video to
    ''' attach to.
    ''' </summary>
    Private Sub okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKButton.Click

        AddMovieFromDigital()
        If Not videoImported Then Exit Sub

        Me.Hide()
        Application.DoEvents()
        base.AddTheseChapters(chapterFileNames, deleteFilesOnImportation)

        Me.Close()

    End Sub

    ''' <summary>
    ''' With deleteFilesOnImportation set, chapterFileNames must not be Nothing; each existing file
    ''' is set to Normal so read-only files can be deleted, and delete errors are ignored file by
    ''' file.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        If deleteFilesOnImportation Then

            Dim i As Integer

            For i = 0 To chapterFileNames.Length - 1
                If File.Exists(chapterFileNames(i)) Then
                    File.SetAttributes(chapterFileNames(i), FileAttributes.Normal)
                    Try
                        File.Delete(chapterFileNames(i))
                    Catch ex As Exception
                        'Lets hope that there are no errors
                    End Try

                    GC.Collect()
                End If
            Next
        End If

        Me.Close()
    End Sub
End Class

' Lets the user add a video as is or split it with a separate editor form before import. On OK, a
' source file that is not on a fixed drive is first copied to a temp folder. Then either the form
' hides with that single file as the result, or the editor runs and its split list replaces it.
' Callers read the results through the getters and public flags.
Imports System.Windows.Forms
Imports System.IO
Public Class VideoSplitLoaderForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Sub New(ByVal filename As String, ByVal outputLocation As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.filename = filename
        Me.outputLocation = outputLocation
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private filename As String
    Private outputLocation As String
    Private WithEvents vsf As New VideoEditFormForDrDivX
    ''' <summary>
    ''' True only when CheckAndMoveFile made a temp copy, so the file at filename is a copy.
    ''' </summary>
    Public deleteFile As Boolean = False
    ''' <summary>
    ''' Stays True unless the user picks the do-not-split option.
    ''' </summary>
    Public deleteFilesOnImportation As Boolean = True
    Private outputFileNames() As String
    ''' <summary>
    ''' Returns Nothing if OK was never pressed; otherwise it returns the single source path or the
    ''' editor's split list.
    ''' </summary>
    Public Function getChapterFileNames() As String()
        Return Me.outputFileNames
    End Function

    Public Function getdeleteFilesOnImportation() As Boolean
        Return Me.deleteFilesOnImportation
    End Function

    ''' <summary>
    ''' Needs filename set by the two-argument constructor, because EndsWith is called on it.
    ''' </summary>
    Private Sub VideoSplitLoaderForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The check ignores case, so ".AVI" also keeps the editor enabled.
        If Not (Me.filename.EndsWith(".avi", StringComparison.OrdinalIgnoreCase)) Then
            Me.RadioButtonManualSplit.Enabled = False
            Me.RadioButtonDoNotSplit.Select()
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        ' Runs before the branch, so both choices use the possibly copied file. If LoadMovie
        ' fails, the form stays open and outputFileNames holds the one file.
        Me.CheckAndMoveFile()
        If Me.RadioButtonDoNotSplit.Checked Then
            Me.deleteFilesOnImportation = False
            Me.Hide()
        ElseIf Me.RadioButtonManualSplit.Checked Then
            If Me.vsf.LoadMovie(filename) Then
                Me.Hide()
                Me.vsf.IsAdvancedMode = True
                Me.vsf.SplitFilesLocation = Me.outputLocation
                Me.vsf.ShowDialog()
                ' Read before Close, and replaces the single-file result set by CheckAndMoveFile.
                Me.outputFileNames = Me.vsf.SplitFileList
                Me.vsf.Close()
            End If
        End If
    End Sub
    Private Sub CheckAndMoveFile()
        Try

            Me.Cursor = Cursors.WaitCursor
            Me.Refresh()
            Dim objFS As New Scripting.FileSystemObject
            ' Example: a file on a removable or network drive is copied to the temp folder, while
            ' a file on a local hard disk is used in place.
            If objFS.GetDrive(objFS.GetDriveName(filename)).DriveType <> Scripting.DriveTypeConst.Fixed Then

                Dim filepath As String = System.IO.Path.GetTempPath() & "\ElvaRia\" & System.IO.Path.GetFileName(filename)

                ' File.Copy does not create the ElvaRia folder; if it is missing, the fallback
                ' below keeps the original file.
                File.Copy(Me.filename, filepath, True)
                Me.Cursor = Cursors.Default
                Me.outputFileNames = New String() {filepath}
                ' Repointed only after the copy succeeds; if the copy throws, the catch keeps the
                ' original path.
                filename = System.IO.Path.GetTempPath() & "\ElvaRia\" & System.IO.Path.GetFileName(filename)
                Me.deleteFile = True
            Else
                Me.outputFileNames = New String() {filename}
                Me.deleteFile = False
            End If
        Catch ex As Exception
            ' Any failure, including the drive lookup, falls back to the original file.
            Me.outputFileNames = New String() {filename}
            Me.deleteFile = False
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub RadioButtonDoNotSplit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonDoNotSplit.CheckedChanged
        If Me.RadioButtonDoNotSplit.Checked Then
            Me.LabelHelp.Text = "Add the video without editing"
        End If
    End Sub

    Private Sub RadioButtonManualSplit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonManualSplit.CheckedChanged
        If Me.RadioButtonManualSplit.Checked Then
            Me.LabelHelp.Text = "Edit the video using the" & ControlChars.CrLf & "ElvaRia Video Editor"
        End If
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' Closes without setting outputFileNames.
        Me.Close()
    End Sub


End Class

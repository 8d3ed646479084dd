' Tag clean-up runs when the form opens, on a background thread, against the library database at
' LibraryMain.LibraryDatabasePath. Load resets TagList and calls StartCleanUpTags, which starts
' Run on thdProc. Run reads the record-tag data, deletes the inactive tags and tag maps, then
' deletes every tag in TagList that no record's tag list refers to, and finally asks the form to
' close. Closing the form, by Cancel or after Run finishes, raises FormClosing, which aborts the
' thread through StopCleanUpTags. TagList is shared between the form and the worker thread.
Imports FenviNor

Class CleanUpTagsForm

#Region "Properties"

#Region "Tag List"

    ''' <summary>
    ''' Keyed by tag ID. Run passes it to the reader and expects it to be filled, then treats its
    ''' keys as the candidate set for deletion. Entries for deleted tags are removed afterwards.
    ''' </summary>
    Private _TagList As Dictionary(Of Integer, CvTag)
    Public Property TagList() As Dictionary(Of Integer, CvTag)
        Get
            Return _TagList
        End Get
        Set(ByVal value As Dictionary(Of Integer, CvTag))
            _TagList = value
        End Set
    End Property

#End Region

#End Region

#Region "Form Events"

    '---------------------------------------------------------------------------------------------------
    Private Sub CleanUpTagsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' --------------------------------------------------------------------------------------------------
        '   Description:    Intialise the form and prepare the page.
        ' --------------------------------------------------------------------------------------------------
        Me.TagList = New Dictionary(Of Integer, CvTag)
        ' The dictionary must exist before the thread starts, because Run calls Clear on it and
        ' would otherwise throw.
        Me.StartCleanUpTags()
    End Sub

    '------------------------------------------------------------------------------------------------------------------
    Private Sub CleanUpTagsForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' ------------------------------------------------------------------------------------------------------------------
        '   Description:    Disable jobs before existing
        ' ------------------------------------------------------------------------------------------------------------------
        Me.StopCleanUpTags()
    End Sub

    '------------------------------------------------------------------------------------------------------------------
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' ------------------------------------------------------------------------------------------------------------------
        '   Description:    Cancel clean up job and close the form.
        ' ------------------------------------------------------------------------------------------------------------------
        Me.Close()
    End Sub

#End Region

#Region "Clean Up Tasks"

    ''' <summary>
    ''' Holds the worker running Run. It is Nothing when no clean-up is active, which
    ''' StopCleanUpTags checks and restores.
    ''' </summary>
    Private thdProc As Threading.Thread

    '------------------------------------------------------------------------------------------------------------------
    Private Sub StartCleanUpTags()
        ' ------------------------------------------------------------------------------------------------------------------
        '   Description:    Initiate a thread to clean up tags
        ' ------------------------------------------------------------------------------------------------------------------
        Call StopCleanUpTags()
        Try
            ' Run executes on this worker, so its label updates go through CvUiUtil rather than
            ' touching lblMessage directly.
            Me.thdProc = New Threading.Thread(AddressOf Run)
            ' Below-normal priority leaves the UI thread favoured while the database work runs.
            Me.thdProc.Priority = Threading.ThreadPriority.BelowNormal
            Me.thdProc.Start()
        Catch ex As Exception
            ' The GUID string identifies this log call site among the others in this class.
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{FBFD4845-5D19-45BF-B09A-3593DCD3ADBE}")
        End Try
    End Sub

    '-----------------------------------------------------------------------------------------------------------
    Private Sub StopCleanUpTags()
        ' -----------------------------------------------------------------------------------------------------------
        '   Description:    Stop the clean up tags operation if it is still running
        ' -----------------------------------------------------------------------------------------------------------
        Try
            If Me.thdProc IsNot Nothing Then
                ' Abort raises ThreadAbortException inside Run, which Run re-throws so that the
                ' thread actually ends.
                Me.thdProc.Abort()
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{AF8044FB-DABF-4807-BBB5-4505EC1D55E9}")
        Finally
            ' Clearing the field in Finally means a later StartCleanUpTags begins from a clean
            ' state, even if Abort threw.
            Me.thdProc = Nothing
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------
    Private Sub Run()
        ' ------------------------------------------------------------------------------------------------------------------
        '   Description:    Main function for running the process
        ' ------------------------------------------------------------------------------------------------------------------
        Try
            ' Reset tag list
            Me.TagList.Clear()

            ' start searching for tags
            CvUiUtil.UpdateControlText(Me.lblMessage, "Searching for tags assigned to ElvaRia records...")

            Dim inactiveTagList As List(Of Integer)
            Dim inactiveTagMapList As List(Of Integer)
            Dim recordTagList As Dictionary(Of Integer, List(Of CvTag)) = Nothing
            Using c As New CvdbCollectionReader(LibraryMain.LibraryDatabasePath)
                ' The code relies on this call to fill TagList and to assign both inactive lists,
                ' since neither list is created here and both are read below.
                recordTagList = c.GetLibraryRecordTagList(Me.TagList, inactiveTagList, inactiveTagMapList)
            End Using

            Using cn As New CvdbCollectionWriter(LibraryMain.LibraryDatabasePath)
                ' Empty lists skip the delete calls and their status messages entirely.
                If inactiveTagList.Count > 0 Then
                    CvUiUtil.UpdateControlText(Me.lblMessage, String.Format("Deleting empty tags ({0})...", inactiveTagList.Count))
                    cn.DeleteTags(inactiveTagList)
                End If
                If inactiveTagMapList.Count > 0 Then
                    CvUiUtil.UpdateControlText(Me.lblMessage, String.Format("Deleting empty tag reference ({0})...", inactiveTagMapList.Count))
                    cn.DeleteTagMaps(inactiveTagMapList)
                End If

                CvUiUtil.UpdateControlText(Me.lblMessage, "Searching for tags not used by ElvaRia records...")

                ' Copy tag list
                Dim unusedTagList As New List(Of Integer)(Me.TagList.Keys)
                ' Any tag ID found in any record's tag list is struck from the candidates. For
                ' example, TagList keys {1,2,3} with records using only tag 2 leave unusedTagList
                ' = {1,3}.
                For Each kvp As KeyValuePair(Of Integer, List(Of CvTag)) In recordTagList
                    For Each objTag As CvTag In kvp.Value
                        ' Keys are unique, so one Remove per matching ID is enough. The Contains
                        ' check skips IDs already removed or not in TagList.
                        If unusedTagList.Contains(objTag.ID) Then
                            unusedTagList.Remove(objTag.ID)
                        End If
                    Next
                Next

                If unusedTagList.Count > 0 Then
                    CvUiUtil.UpdateControlText(Me.lblMessage, "Deleting tags not used by library records...")
                    ' Continuing the example, tags 1 and 3 are deleted from the database, and the
                    ' loop below leaves TagList holding only {2}, matching the database.
                    cn.DeleteTags(unusedTagList)
                    For Each _id As Integer In unusedTagList
                        Me.TagList.Remove(_id)
                    Next
                End If
            End Using
            CvUiUtil.UpdateControlText(Me.lblMessage, "Clean up finished.")
            ' This runs only after the writer is disposed. The close raises FormClosing, so
            ' StopCleanUpTags is called again.
            CvUiUtil.PerformAction(Me, "Close")
        Catch exTerminate As Threading.ThreadAbortException
            ' Re-throw exception for standard thread-abort behaviour. This is neccessary to stop the thread
            Throw exTerminate
        Catch ex As Exception
            ' Any other failure is logged and the form stays open, so the user closes it with
            ' Cancel.
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{D4377D34-B224-4556-8DED-251C9245FF3E}")
        End Try

    End Sub

#End Region

End Class

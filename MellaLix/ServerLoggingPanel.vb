' An options panel that shows and stores whether server events are logged, and lets the user
' delete the event log file or reset the request log file in the running executable's folder.
' LoadParameters must run before either clear button is used, because it sets the folder path both
' buttons rely on. It also reads the logging flag from the CV_Options row with OptionID 3 into the
' checkbox. SaveChanges writes the checkbox back to that same row before the base save runs.
Imports FenviNor
Imports System.IO

Class ServerLoggingPanel
    Inherits ElvaRia.Options.OptionPanelTemplate

    Private appPath As String

#Region "Public Methods"
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Sub LoadParameters(ByVal parameters As System.Collections.Generic.Dictionary(Of String, String))
        MyBase.LoadParameters(parameters)
        ' Ends with a separator so file names can be appended directly; the folder comes from the
        ' entry assembly's location, not the current working directory.
        appPath = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & IO.Path.DirectorySeparatorChar
        chkLogServerEvents.Checked = GetServerLogEnableStatus()
    End Sub

    Public Overrides Sub SaveChanges()
        SetServerLogEnableStatus(chkLogServerEvents.Checked)
        MyBase.SaveChanges()
    End Sub

#End Region

#Region "Private Methods"

    Private Sub btnClearEventLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearEventLog.Click

        Try
            If IO.File.Exists(appPath & "RenvoVelLog.txt") Then
                ' Resets attributes such as read-only, which would otherwise make Delete fail.
                IO.File.SetAttributes(appPath & "RenvoVelLog.txt", FileAttributes.Normal)
                IO.File.Delete(appPath & "RenvoVelLog.txt")
            End If

        Catch ex As Exception
            MsgBox("Could not clear ElvaRia Publisher log.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
        End Try

    End Sub

    Private Sub btnClearRequestLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearRequestLog.Click

        ' Only acts when the user answers Yes; answering No leaves the file untouched.
        If MsgBox("Clearing the ElvaRia usage log will remove the data used by ElvaRia Usage Monitor to provide usage statistics." & vbNewLine & vbNewLine & "Are you sure that you wish to clear the usage log?", MsgBoxStyle.Information Or MsgBoxStyle.YesNo, "ElvaRia Publisher") = MsgBoxResult.Yes Then
            Try
                If IO.File.Exists(appPath & "RenvoVelRequests.txt") Then
                    IO.File.SetAttributes(appPath & "RenvoVelRequests.txt", FileAttributes.Normal)
                    IO.File.Delete(appPath & "RenvoVelRequests.txt")
                End If

                ' The request log is recreated empty rather than just deleted, so the file still
                ' exists afterward; Close releases the stream that Create opens.
                IO.File.Create(appPath & "RenvoVelRequests.txt").Close()
                IO.File.SetAttributes(appPath & "RenvoVelRequests.txt", FileAttributes.Normal)

            Catch ex As Exception
                MsgBox("Could not clear ElvaRia Publisher Service request log.", MsgBoxStyle.Exclamation, "ElvaRia Publisher - Could Not Clear Log")
            End Try
        End If

    End Sub

    Private Sub SetServerLogEnableStatus(ByVal enabled As Boolean)
        Dim intStatus As Integer = -1
        Dim strSQL As String = Nothing
        Dim oDB As FenviNor.Database = Nothing

        Try
            ' A checked box is stored as 1 and an unchecked box as 0, matching what
            ' GetServerLogEnableStatus treats as enabled.
            If enabled = True Then intStatus = 1 Else intStatus = 0

            oDB = New FenviNor.Database(LibraryMain.LibraryDatabasePath)

            strSQL = String.Format("UPDATE CV_Options SET OptionValue = {0} WHERE OptionID = 3", intStatus)
            oDB.ExecuteNonQuery(strSQL)

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on both success and failure, so the database object is disposed even when the
            ' update throws.
            If oDB IsNot Nothing Then oDB.Dispose()
        End Try
    End Sub

    Private Function GetServerLogEnableStatus() As Boolean
        Dim obj As Object = Nothing
        Dim intStatus As Integer = -1
        Dim strSQL As String = Nothing
        Dim oDB As FenviNor.Database = Nothing

        Try
            oDB = New FenviNor.Database(LibraryMain.LibraryDatabasePath)
            strSQL = "SELECT OptionValue FROM CV_Options WHERE OptionID = 3"
            obj = oDB.ExecuteScalar(strSQL)

            ' Only a numeric value equal to 1 counts as enabled; for example "1" gives True, while
            ' "2", text, or Nothing from a missing row all give False.
            If obj IsNot Nothing AndAlso IsNumeric(obj) AndAlso Integer.TryParse(obj, intStatus) = True Then
                If intStatus = 1 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            ' Errors reach the caller, LoadParameters, after Finally has disposed the database
            ' object.
            Throw ex
        Finally
            If oDB IsNot Nothing Then oDB.Dispose()
        End Try
    End Function

#End Region

End Class

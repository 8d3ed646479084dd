' Moves the selected entry one place up or down in the form's image-file list and its video,
' audio, image and LO resource lists, and stores the new order in the database. Each click handler
' takes the selected ListViewItem's index and uses its Tag as the row ID. It reads that row's
' order number with a parameterised OleDb SELECT, then writes new numbers to both the row and its
' neighbour in one Database.ExecuteInOneTransaction call. The record named in txtSelectedRecordId
' is then reloaded through the DirectLibraryDataSource service into a ClkPackage, the matching
' Refresh method rebuilds the list, and the moved position is selected again. When the browsed
' object is a CLK, the video and audio up buttons and the video down button pass the node's CLK to
' ShiftCLKResourceUp or ShiftCLKResourceDown instead.
Imports System.Linq
Imports ElvaRia.Components.Configuration
Imports FenviNor
Imports FenviNor.Log
Imports ZalroNex
Imports System.Data.OleDb
Imports System.Drawing
Imports ElvaRia
Imports ElvaRia.Data.Local
Imports Microsoft.Win32
Imports System.ServiceModel
Imports System.ServiceProcess

Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Components.ProfileManager
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Res.Properties
Imports System.Management
Imports System.Web

Partial Public Class LibraryMain
	Inherits Form
	Implements ILibraryTreeView
	Implements IServiceProvider


#Region "Events"

	''' <summary>
	''' Moves the selected chapter one place later in the image collection by swapping ImageNumber
	''' values with the row below it. It needs a selection and, on the first use in a session, the
	''' user's confirmation. It needs a numeric record ID in txtSelectedRecordId; otherwise CInt
	''' throws and the Catch block reports the failure.
	''' </summary>
	Private Sub ImageShiftFileDownButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imageShiftFileDownButton.Click
		Try
			' With nothing selected there is no row to move, so the handler returns before any
			' prompt or database access.
			If imageFilesListView.SelectedItems.Count = 0 Then
				Exit Sub
			End If
			' The warning appears once; after the user answers Yes, ReorderWarningShown stays True
			' and later clicks skip the prompt. Answering No cancels this move and leaves the flag
			' False, so the prompt appears again next time.
			If Not ReorderWarningShown Then
				Dim msg As String = "This feature alters the order in which chapters are displayed within an image collection." & vbNewLine & vbNewLine & "Do you still wish to alter the order of this chapter within this image collection?"
				If MsgBox(msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "ElvaRia") = MsgBoxResult.No Then
					Exit Sub
				Else
					ReorderWarningShown = True
				End If
			End If

			' The button is disabled while the swap runs. The Finally block enables it again on
			' every path out of the Try, including early exits and errors.
			imageShiftFileDownButton.Enabled = False
			Cursor = Cursors.WaitCursor

			' Only the first selected item is moved. Its Tag must hold the CV_ImageFiles ID,
			' because CInt converts it directly.
			Dim currentIndex As Integer = imageFilesListView.SelectedItems(0).Index
			Dim currentRecordId As Integer = CInt(imageFilesListView.SelectedItems(0).Tag)
			' The last item has no row below it, so it is only reselected and scrolled into view
			' and the database is not touched.
			If currentIndex >= imageFilesListView.Items.Count - 1 Then
				imageFilesListView.SelectedItems(0).Selected = True
				imageFilesListView.SelectedItems(0).EnsureVisible()
				imageFilesListView.Focus()
				Cursor = Cursors.Default
				imageShiftFileDownButton.Enabled = True
				Exit Sub
			Else
				Dim nextIndex As Integer = currentIndex + 1
				Dim nextRecordId As Integer = CInt(imageFilesListView.Items(nextIndex).Tag)
				' The filter on ImageID as well as ID means the number is read only if the file
				' belongs to the record currently shown in txtSelectedRecordId.
				Dim selectQuery As String = "SELECT ImageNumber FROM CV_ImageFiles WHERE ImageID = ? AND ID = ?;"
				' The value 1 is used when the SELECT returns no row, or when a returned value
				' cannot be converted, because that exception is swallowed.
				Dim ImageNumber As Integer = 1
				Dim db As New Database
				Dim dbConn As OleDbConnection = db.GetConnection
				Dim cmd As New OleDbCommand(selectQuery, dbConn)
				cmd.CommandTimeout = 30
				cmd.Parameters.AddWithValue("@ImageID", CInt(Me.txtSelectedRecordId.Text))
				cmd.Parameters.AddWithValue("@ID", currentRecordId)
				Dim da As New OleDbDataAdapter
				da.SelectCommand = cmd
				Dim ds As New DataSet
				da.Fill(ds, "select")
				Dim dt As DataTable = ds.Tables("select")
				Dim countOfRows As Object = 0
				' If several rows matched, the last row read supplies ImageNumber.
				For Each row As DataRow In dt.Rows
					Try
						ImageNumber = CInt(row("ImageNumber"))
					Catch ex As Exception

					End Try
					countOfRows += 1
				Next
				' The adapter and command are disposed, but the connection object stays in use:
				' both update commands below are built on the same dbConn.
				ds.Dispose()
				da.Dispose()
				cmd.Connection.Close()
				cmd.Dispose()

				Dim updateNextItem As String = _
				 "UPDATE CV_ImageFiles SET ImageNumber=? WHERE ID=?;"

				Dim updateCurrentItem As String = _
				 "UPDATE CV_ImageFiles SET ImageNumber=? WHERE ID=?;"

				' The neighbour is written first. Both updates run in one transaction, so a failing
				' second update leaves both rows as they were.
				Dim cmd1 As New OleDbCommand(updateNextItem, dbConn)
				' The row below takes the current row's number and the current row takes that
				' number plus one. For example, with ImageNumber 4 the neighbour is written as 4
				' and the moved chapter as 5.
				cmd1.Parameters.AddWithValue("@ImageNumber", ImageNumber)
				cmd1.Parameters.AddWithValue("@ID", nextRecordId)
				' Fill leaves the connection closed, as it found it, so it is opened again here.
				cmd1.Connection.Open()
				Dim cmd2 As New OleDbCommand(updateCurrentItem, dbConn)
				cmd2.Parameters.AddWithValue("@ImageNumber", ImageNumber + 1)
				cmd2.Parameters.AddWithValue("@ID", currentRecordId)
				' Both commands share the already opened dbConn and are passed together so they
				' commit or fail as a pair.
				Database.ExecuteInOneTransaction(cmd1, cmd2)
				dbConn = Nothing


				' Reloading from the database rebuilds the list, so it reflects the stored numbers
				' and not only the two items that changed.
				Dim recordId As Integer = CInt(txtSelectedRecordId.Text)
				' The data source comes from the form's own service provider, so this code uses
				' the same instance that the rest of the form shares.
				Dim libraryDataSource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
				libraryDataSource.LoadImageFile(recordId)
				' The package is only needed while the list is rebuilt; Using disposes it as soon
				' as RefreshImageFiles returns.
				Using package As New ClkPackage
					package.ReadLibraryRecord(recordId, libraryDataSource)
					Me.RefreshImageFiles(package)

				End Using

				' The new position of the moved row is selected and focused, so a further click
				' moves the same chapter again.
				imageFilesListView.Items(currentIndex + 1).Selected = True
				imageFilesListView.Items(currentIndex + 1).EnsureVisible()
				imageFilesListView.Focus()

			End If
		Catch ex As Exception
			' The GUID string is a fixed tag that identifies this handler in the log. The user
			' then sees a general message and not the exception text.
			LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{FF9ADB96-1D35-47DF-8E22-214FCECA0176}")
			MsgBox("The image order could not be changed." _
				 & ControlChars.CrLf & ControlChars.CrLf _
				 & "Please check the image list before trying again.", MsgBoxStyle.Exclamation, "ElvaRia")
		Finally
			Cursor = Cursors.Default
			imageShiftFileDownButton.Enabled = True
		End Try
	End Sub

	''' <summary>
	''' Moves the selected video resource one place earlier. For a CLK this is handed to
	''' ShiftCLKResourceUp; otherwise the CV_Resources ResourceOrder values of the row and the row
	''' above it are swapped.
	''' </summary>
	Private Sub ShiftResourceUpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShiftResourceUpButton.Click
		Try
			If videoResourcesListView.SelectedItems.Count = 0 Then
				Exit Sub
			End If

			Cursor = Cursors.WaitCursor

			' The type check uses _browsingObject, but the CLK passed on is taken from the tree's
			' selected node Tag. The two must agree, or CType throws and the Catch block reports
			' the failure.
			If TypeOf _browsingObject Is CLK Then
				ShiftCLKResourceUp(CType(libraryTreeView.SelectedNode.Tag, CLK))
			Else
				Dim currentIndex As Integer = videoResourcesListView.SelectedItems(0).Index
				Dim currentRecordId As Integer = CInt(videoResourcesListView.SelectedItems(0).Tag)
				' The first item has nothing above it, so it is only reselected and no order
				' numbers change.
				If currentIndex = 0 Then
					videoResourcesListView.SelectedItems(0).Selected = True
					videoResourcesListView.SelectedItems(0).EnsureVisible()
					videoResourcesListView.Focus()
					Cursor = Cursors.Default
					Exit Sub
				Else
					Dim NextIndex As Integer = currentIndex - 1
					Dim nextRecordId As Integer = CInt(videoResourcesListView.Items(currentIndex - 1).Tag)
					' Unlike the image-file query, this lookup filters only on the resource ID and
					' does not restrict it to the selected record.
					Dim selectQuery As String = "SELECT ResourceOrder FROM CV_Resources WHERE ID = ?;"
					Dim resourceOrder As Integer = 1
					Dim db As New Database
					Dim dbConn As OleDbConnection = db.GetConnection
					Dim cmd As New OleDbCommand(selectQuery, dbConn)
					cmd.CommandTimeout = 30
					cmd.Parameters.AddWithValue("@ID", currentRecordId)
					Dim da As New OleDbDataAdapter
					da.SelectCommand = cmd
					Dim ds As New DataSet
					da.Fill(ds, "select")
					Dim dt As DataTable = ds.Tables("select")
					Dim countOfRows As Object = 0
					For Each row As DataRow In dt.Rows
						Try
							resourceOrder = CInt(row("ResourceOrder"))
						Catch ex As Exception

						End Try
						countOfRows += 1
					Next
					ds.Dispose()
					da.Dispose()
					cmd.Connection.Close()
					cmd.Dispose()

					Dim updateNextItem As String = _
					 "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"

					Dim updateCurrentItem As String = _
					 "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"

					Dim cmd1 As New OleDbCommand(updateNextItem, dbConn)
					' The row above receives the current row's order number, and the current row
					' gets one less. For example, ResourceOrder 3 makes the neighbour 3 and the
					' moved row 2.
					cmd1.Parameters.AddWithValue("@ResourceOrder", resourceOrder)
					cmd1.Parameters.AddWithValue("@ID", nextRecordId)
					cmd1.Connection.Open()
					Dim cmd2 As New OleDbCommand(updateCurrentItem, dbConn)
					cmd2.Parameters.AddWithValue("@ResourceOrder", resourceOrder - 1)
					cmd2.Parameters.AddWithValue("@ID", currentRecordId)
					Database.ExecuteInOneTransaction(cmd1, cmd2)
					dbConn = Nothing

					' LoadResource reloads the selected record's resources before ClkPackage reads
					' it, so RefreshResources shows the order that was just committed.
					Dim recordId As Integer = CInt(txtSelectedRecordId.Text)
					Dim libraryDataSource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
					libraryDataSource.LoadResource(recordId)
					Using package As New ClkPackage
						package.ReadLibraryRecord(recordId, libraryDataSource)
						Me.RefreshResources(package)
					End Using
					' Index currentIndex - 1 is the position the row was moved to. Selecting it
					' lets repeated clicks keep moving the same resource up.
					videoResourcesListView.Items(currentIndex - 1).Selected = True
					videoResourcesListView.Items(currentIndex - 1).EnsureVisible()
					videoResourcesListView.Focus()
				End If
			End If
		Catch ex As Exception
			' Each handler logs with its own fixed tag, so log entries can be traced to the button
			' that failed.
			LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{B5654381-B139-4F5F-A985-9B4F39D0B93A}")
			MsgBox("The resource order could not be changed." _
				 & ControlChars.CrLf & ControlChars.CrLf _
				 & "Please check the resource list before trying again.", MsgBoxStyle.Exclamation, "ElvaRia")
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub
	''' <summary>
	''' Works the same way as the video up button, on the audio list: it hands off for a CLK or
	''' swaps ResourceOrder with the row above.
	''' </summary>
	Private Sub AudioShiftResourceUpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles audioShiftResourceUpButton.Click
		Try
			If audioResourcesListView.SelectedItems.Count = 0 Then
				Exit Sub
			End If

			Cursor = Cursors.WaitCursor

			' The CLK path ignores which audio item is selected here; only the tree node's CLK is
			' passed on.
			If TypeOf _browsingObject Is CLK Then
				ShiftCLKResourceUp(CType(libraryTreeView.SelectedNode.Tag, CLK))
			Else
				Dim currentIndex As Integer = audioResourcesListView.SelectedItems(0).Index
				Dim currentRecordId As Integer = CInt(audioResourcesListView.SelectedItems(0).Tag)
				If currentIndex = 0 Then
					audioResourcesListView.SelectedItems(0).Selected = True
					audioResourcesListView.SelectedItems(0).EnsureVisible()
					audioResourcesListView.Focus()
					Cursor = Cursors.Default
					Exit Sub
				Else
					Dim NextIndex As Integer = currentIndex - 1
					Dim nextRecordId As Integer = CInt(audioResourcesListView.Items(currentIndex - 1).Tag)
					Dim selectQuery As String = "SELECT ResourceOrder FROM CV_Resources WHERE ID = ?;"
					Dim resourceOrder As Integer = 1
					Dim db As New Database
					Dim dbConn As OleDbConnection = db.GetConnection
					Dim cmd As New OleDbCommand(selectQuery, dbConn)
					cmd.CommandTimeout = 30
					cmd.Parameters.AddWithValue("@ID", currentRecordId)
					Dim da As New OleDbDataAdapter
					da.SelectCommand = cmd
					Dim ds As New DataSet
					da.Fill(ds, "select")
					Dim dt As DataTable = ds.Tables("select")
					Dim countOfRows As Object = 0
					For Each row As DataRow In dt.Rows
						Try
							resourceOrder = CInt(row("ResourceOrder"))
						Catch ex As Exception

						End Try
						countOfRows += 1
					Next
					ds.Dispose()
					da.Dispose()
					cmd.Connection.Close()
					cmd.Dispose()

					Dim updateNextItem As String = _
					 "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"

					Dim updateCurrentItem As String = _
					 "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"

					Dim cmd1 As New OleDbCommand(updateNextItem, dbConn)
					cmd1.Parameters.AddWithValue("@ResourceOrder", resourceOrder)
					cmd1.Parameters.AddWithValue("@ID", nextRecordId)
					cmd1.Connection.Open()
					Dim cmd2 As New OleDbCommand(updateCurrentItem, dbConn)
					' Same arithmetic as the video case: the current row ends at its old order
					' minus one, and the row above takes the old value.
					cmd2.Parameters.AddWithValue("@ResourceOrder", resourceOrder - 1)
					cmd2.Parameters.AddWithValue("@ID", currentRecordId)
					Database.ExecuteInOneTransaction(cmd1, cmd2)
					dbConn = Nothing

					Dim recordId As Integer = CInt(txtSelectedRecordId.Text)
					Dim libraryDataSource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
					libraryDataSource.LoadResource(recordId)
					Using package As New ClkPackage
						package.ReadLibraryRecord(recordId, libraryDataSource)
						' RefreshAudioResources rebuilds only the audio list from the reloaded
						' package; the other resource lists are left as they are.
						Me.RefreshAudioResources(package)
					End Using
					audioResourcesListView.Items(currentIndex - 1).Selected = True
					audioResourcesListView.Items(currentIndex - 1).EnsureVisible()
					audioResourcesListView.Focus()
				End If
			End If
		Catch ex As Exception
			LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{348674FC-BD82-4578-BF53-5A4F46E59166}")
			MsgBox("The resource order could not be changed." _
				 & ControlChars.CrLf & ControlChars.CrLf _
				 & "Please check the resource list before trying again.", MsgBoxStyle.Exclamation, "ElvaRia")
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub
	''' <summary>
	''' Moves the selected image resource one place earlier by swapping ResourceOrder with the row
	''' above. This handler has no CLK branch, so it always goes to the database.
	''' </summary>
	Private Sub ImageShiftResourceUpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imageShiftResourceUpButton.Click
		Try
			If imageResourcesListView.SelectedItems.Count = 0 Then
				Exit Sub
			End If

			Cursor = Cursors.WaitCursor

			Dim currentIndex As Integer = imageResourcesListView.SelectedItems(0).Index
			Dim currentRecordId As Integer = CInt(imageResourcesListView.SelectedItems(0).Tag)
			' At index 0 the item is simply reselected; Finally restores the cursor again after
			' the early Exit Sub.
			If currentIndex = 0 Then
				imageResourcesListView.SelectedItems(0).Selected = True
				imageResourcesListView.SelectedItems(0).EnsureVisible()
				imageResourcesListView.Focus()
				Cursor = Cursors.Default
				Exit Sub
			Else
				Dim nextIndex As Integer = currentIndex - 1
				Dim nextRecordId As Integer = CInt(imageResourcesListView.Items(currentIndex - 1).Tag)
				Dim selectQuery As String = "SELECT ResourceOrder FROM CV_Resources WHERE ID = ?;"
				Dim resourceOrder As Integer = 1
				Dim db As New Database
				Dim dbConn As OleDbConnection = db.GetConnection
				Dim cmd As New OleDbCommand(selectQuery, dbConn)
				cmd.CommandTimeout = 30
				cmd.Parameters.AddWithValue("@ID", currentRecordId)
				Dim da As New OleDbDataAdapter
				da.SelectCommand = cmd
				Dim ds As New DataSet
				da.Fill(ds, "select")
				Dim dt As DataTable = ds.Tables("select")
				Dim countOfRows As Object = 0
				For Each row As DataRow In dt.Rows
					Try
						resourceOrder = CInt(row("ResourceOrder"))
					Catch ex As Exception

					End Try
					countOfRows += 1
				Next
				ds.Dispose()
				da.Dispose()
				cmd.Connection.Close()
				cmd.Dispose()

				Dim updateNextItem As String = _
				 "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"

				Dim updateCurrentItem As String = _
				 "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"

				Dim cmd1 As New OleDbCommand(updateNextItem, dbConn)
				cmd1.Parameters.AddWithValue("@ResourceOrder", resourceOrder)
				cmd1.Parameters.AddWithValue("@ID", nextRecordId)
				cmd1.Connection.Open()
				Dim cmd2 As New OleDbCommand(updateCurrentItem, dbConn)
				' For example, a row at ResourceOrder 2 becomes 1 and the row above becomes 2.
				cmd2.Parameters.AddWithValue("@ResourceOrder", resourceOrder - 1)
				cmd2.Parameters.AddWithValue("@ID", currentRecordId)
				Database.ExecuteInOneTransaction(cmd1, cmd2)
				dbConn = Nothing

				Dim recordId As Integer = CInt(txtSelectedRecordId.Text)
				Dim libraryDataSource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
				libraryDataSource.LoadResource(recordId)
				Using package As New ClkPackage
					package.ReadLibraryRecord(recordId, libraryDataSource)
					' RefreshImageResources repopulates imageResourcesListView before the new
					' index is selected, so that item exists when it is selected.
					Me.RefreshImageResources(package)
				End Using
				imageResourcesListView.Items(currentIndex - 1).Selected = True
				imageResourcesListView.Items(currentIndex - 1).EnsureVisible()
				imageResourcesListView.Focus()
			End If
		Catch ex As Exception
			LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{C386FD9F-54F9-4FD9-A115-E2F3C3ABB75E}")
			MsgBox("The resource order could not be changed." _
				 & ControlChars.CrLf & ControlChars.CrLf _
				 & "Please check the resource list before trying again.", MsgBoxStyle.Exclamation, "ElvaRia")
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub
	''' <summary>
	''' Moves the selected LO resource one place earlier with the same read, swap and reload
	''' sequence as the image resource handler. This handler also has no CLK branch.
	''' </summary>
	Private Sub LOShiftResourceUpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles loShiftResourceUpButton.Click
		Try
			If loResourcesListView.SelectedItems.Count = 0 Then
				Exit Sub
			End If

			Cursor = Cursors.WaitCursor

			' The Tag of each LO list item must be the CV_Resources ID, because it is used both
			' for the lookup and for the update of the moved row.
			Dim currentIndex As Integer = loResourcesListView.SelectedItems(0).Index
			Dim currentRecordId As Integer = CInt(loResourcesListView.SelectedItems(0).Tag)
			If currentIndex = 0 Then
				loResourcesListView.SelectedItems(0).Selected = True
				loResourcesListView.SelectedItems(0).EnsureVisible()
				loResourcesListView.Focus()
				Cursor = Cursors.Default
				Exit Sub
			Else
				Dim NextIndex As Integer = currentIndex - 1
				Dim nextRecordId As Integer = CInt(loResourcesListView.Items(currentIndex - 1).Tag)
				Dim selectQuery As String = "SELECT ResourceOrder FROM CV_Resources WHERE ID = ?;"
				Dim resourceOrder As Integer = 1
				Dim db As New Database
				Dim dbConn As OleDbConnection = db.GetConnection
				Dim cmd As New OleDbCommand(selectQuery, dbConn)
				cmd.CommandTimeout = 30
				cmd.Parameters.AddWithValue("@ID", currentRecordId)
				Dim da As New OleDbDataAdapter
				da.SelectCommand = cmd
				Dim ds As New DataSet
				da.Fill(ds, "select")
				Dim dt As DataTable = ds.Tables("select")
				Dim countOfRows As Object = 0
				For Each row As DataRow In dt.Rows
					Try
						resourceOrder = CInt(row("ResourceOrder"))
					Catch ex As Exception

					End Try
					countOfRows += 1
				Next
				ds.Dispose()
				da.Dispose()
				cmd.Connection.Close()
				cmd.Dispose()

				Dim updateNextItem As String = _
				 "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"

				Dim updateCurrentItem As String = _
				 "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"

				Dim cmd1 As New OleDbCommand(updateNextItem, dbConn)
				cmd1.Parameters.AddWithValue("@ResourceOrder", resourceOrder)
				cmd1.Parameters.AddWithValue("@ID", nextRecordId)
				cmd1.Connection.Open()
				Dim cmd2 As New OleDbCommand(updateCurrentItem, dbConn)
				' If the row read returned nothing, resourceOrder stays 1, so the moved row is
				' written as 0 and its neighbour as 1.
				cmd2.Parameters.AddWithValue("@ResourceOrder", resourceOrder - 1)
				cmd2.Parameters.AddWithValue("@ID", currentRecordId)
				Database.ExecuteInOneTransaction(cmd1, cmd2)
				dbConn = Nothing

				Dim recordId As Integer = CInt(txtSelectedRecordId.Text)
				Dim libraryDataSource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
				libraryDataSource.LoadResource(recordId)
				Using package As New ClkPackage
					package.ReadLibraryRecord(recordId, libraryDataSource)
					' The LO list is rebuilt from the freshly read package so its order matches
					' the committed values.
					Me.RefreshLOResources(package)
				End Using
				loResourcesListView.Items(currentIndex - 1).Selected = True
				loResourcesListView.Items(currentIndex - 1).EnsureVisible()
				loResourcesListView.Focus()
			End If
		Catch ex As Exception
			LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{4A0E5912-A108-4650-BE03-FDD444BECB7A}")
			MsgBox("The resource order could not be changed." _
				 & ControlChars.CrLf & ControlChars.CrLf _
				 & "Please check the resource list before trying again.", MsgBoxStyle.Exclamation, "ElvaRia")
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub
	''' <summary>
	''' Moves the selected video resource one place later. For a CLK it goes to
	''' ShiftCLKResourceDown; otherwise ResourceOrder is swapped with the row below.
	''' </summary>
	Private Sub ShiftResourceDownButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShiftResourceDownButton.Click
		Try
			If videoResourcesListView.SelectedItems.Count = 0 Then
				Exit Sub
			End If

			Cursor = Cursors.WaitCursor

			If TypeOf _browsingObject Is CLK Then
				ShiftCLKResourceDown(CType(libraryTreeView.SelectedNode.Tag, CLK))
			Else

				Dim currentIndex As Integer = videoResourcesListView.SelectedItems(0).Index
				Dim currentRecordId As Integer = CInt(videoResourcesListView.SelectedItems(0).Tag)
				' Using >= Count - 1 makes the last item a no-op that only reselects it. It also
				' stops the neighbour lookup from reading past the end of Items.
				If currentIndex >= videoResourcesListView.Items.Count - 1 Then
					videoResourcesListView.SelectedItems(0).Selected = True
					videoResourcesListView.SelectedItems(0).EnsureVisible()
					videoResourcesListView.Focus()
					Cursor = Cursors.Default
					Exit Sub
				Else
					Dim nextIndex As Integer = currentIndex + 1
					' The row below is the neighbour for a downward move, so its ID comes from
					' index currentIndex + 1.
					Dim nextRecordId As Integer = CInt(videoResourcesListView.Items(nextIndex).Tag)
					Dim selectQuery As String = "SELECT ResourceOrder FROM CV_Resources WHERE ID = ?;"
					Dim resourceOrder As Integer = 1
					Dim db As New Database
					Dim dbConn As OleDbConnection = db.GetConnection
					Dim cmd As New OleDbCommand(selectQuery, dbConn)
					cmd.CommandTimeout = 30
					cmd.Parameters.AddWithValue("@ID", currentRecordId)
					Dim da As New OleDbDataAdapter
					da.SelectCommand = cmd
					Dim ds As New DataSet
					da.Fill(ds, "select")
					Dim dt As DataTable = ds.Tables("select")
					Dim countOfRows As Object = 0
					For Each row As DataRow In dt.Rows
						Try
							resourceOrder = CInt(row("ResourceOrder"))
						Catch ex As Exception

						End Try
						countOfRows += 1
					Next
					ds.Dispose()
					da.Dispose()
					cmd.Connection.Close()
					cmd.Dispose()

					Dim updateNextItem As String = _
					 "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"

					Dim updateCurrentItem As String = _
					 "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"

					Dim cmd1 As New OleDbCommand(updateNextItem, dbConn)
					cmd1.Parameters.AddWithValue("@ResourceOrder", resourceOrder)
					cmd1.Parameters.AddWithValue("@ID", nextRecordId)
					cmd1.Connection.Open()
					Dim cmd2 As New OleDbCommand(updateCurrentItem, dbConn)
					' For a downward move the current row gains one: with ResourceOrder 3 the row
					' below is written as 3 and the moved row as 4.
					cmd2.Parameters.AddWithValue("@ResourceOrder", resourceOrder + 1)
					cmd2.Parameters.AddWithValue("@ID", currentRecordId)
					Database.ExecuteInOneTransaction(cmd1, cmd2)
					dbConn = Nothing

					Dim recordId As Integer = CInt(txtSelectedRecordId.Text)
					Dim libraryDataSource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
					libraryDataSource.LoadResource(recordId)
					Using package As New ClkPackage
						package.ReadLibraryRecord(recordId, libraryDataSource)
						Me.RefreshResources(package)
					End Using
					' After RefreshResources, the moved resource is expected at currentIndex + 1.
					' That item is selected so the next click continues from it.
					videoResourcesListView.Items(currentIndex + 1).Selected = True
					videoResourcesListView.Items(currentIndex + 1).EnsureVisible()
					videoResourcesListView.Focus()

				End If
			End If
		Catch ex As Exception
			' Any failure in the read, the transaction, the reload or the reselection ends here,
			' with the log entry and the same message box as the up handlers.
			LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{8679928E-57E6-4EDD-AA1E-4C167FC93C1D}")
			MsgBox("The resource order could not be changed." _
				 & ControlChars.CrLf & ControlChars.CrLf _
				 & "Please check the resource list before trying again.", MsgBoxStyle.Exclamation, "ElvaRia")
		Finally
			' This handler does not disable its button, so Finally only restores the cursor.
			Cursor = Cursors.Default
		End Try
	End Sub


#End Region

End Class

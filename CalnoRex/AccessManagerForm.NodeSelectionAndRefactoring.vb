' Walks the library tree to record which nodes are selected or expanded, and to reselect or
' re-expand the nodes that match such records. It also reloads the shared globalDataset from the
' database and removes an access group's bit from the PermissionValue column of the content
' tables. The Return methods walk depth-first below a given node and append to the list they are
' given. They return that same list, so several calls can fill one list. The chapter and resource
' lists hold node objects, which the Select and Expand walks match against tree nodes through
' comparers or Equals. The database methods report errors with a message box and a log entry and
' never pass them to the caller.
Imports TreeViewMS
Imports System.Data.OleDb
Imports ElvaRia.CvControls
Imports FenviNor

Partial Public Class AccessManagerForm
        Inherits Form

#Region "GetSelectedAndExpandedNodes"

#Region "Library Objects"

        ''' <summary>
        ''' Depth-first walk below currentNode that appends the VideoID of every selected
        ''' LibraryObjectNode to selectedNodeList. currentNode itself is never tested. Recursion
        ''' continues under every child, selected or not, so a selected node inside an unselected
        ''' one is still found.
        ''' </summary>
        Private Function ReturnSelectedLibraryObjectNodes(ByVal currentNode As LibraryObjectPermissionNode, ByRef selectedNodeList As ArrayList) As ArrayList
            For Each childNode As LibraryObjectPermissionNode In currentNode.Nodes
                ' Only LibraryObjectNode instances add an entry, but every kind of node is
                ' descended into on the recursive call below.
                If (childNode.IsSelected And TypeOf childNode Is LibraryObjectNode) Then
                    Dim objectNode As LibraryObjectNode = DirectCast(childNode, LibraryObjectNode)
                    selectedNodeList.Add(objectNode.VideoID())
                End If
                ReturnSelectedLibraryObjectNodes(childNode, selectedNodeList)
            Next
            Return selectedNodeList
        End Function

        ''' <summary>
        ''' Same walk as the selected version, keyed on IsExpanded. Each node is judged by its own
        ''' flag, so an expanded node under a collapsed ancestor is still recorded.
        ''' </summary>
        Private Function ReturnExpandedLibraryObjectNodes(ByVal currentNode As LibraryObjectPermissionNode, ByRef expandedNodeList As ArrayList) As ArrayList
            For Each childNode As LibraryObjectPermissionNode In currentNode.Nodes
                If (childNode.IsExpanded And TypeOf childNode Is LibraryObjectNode) Then
                    Dim objectNode As LibraryObjectNode = DirectCast(childNode, LibraryObjectNode)
                    expandedNodeList.Add(objectNode.VideoID())
                End If
                ReturnExpandedLibraryObjectNodes(childNode, expandedNodeList)
            Next
            Return expandedNodeList
        End Function

        ''' <summary>
        ''' Walks the tree from currentNode, currentNode included, and selects each chapter node
        ''' that chapterComparer rates equal to an entry of selectedNodeList.
        ''' ReturnSelectedLibraryObjectChapterNodes fills that list with chapter node objects. Each
        ''' match reassigns the view's SelectedNode and scrolls it into view. An empty list selects
        ''' nothing and only visits the subtree.
        ''' </summary>
        Private Sub SelectLibraryObjectChapterNodes(ByVal currentNode As LibraryObjectPermissionNode, ByVal selectedNodeList As ArrayList)
            If (TypeOf currentNode Is LibraryObjectChapterNode) Then
                Dim category As LibraryObjectChapterNode = DirectCast(currentNode, LibraryObjectChapterNode)
                ' Any entry that chapterComparer rates equal counts as a match, whatever its
                ' position in the list. Once a node matches, its children are not searched.
                If ListHasComparerMatch(selectedNodeList, category, New chapterComparer()) Then
                    elvariaCategoriesView.SelectedNode = currentNode
                    elvariaCategoriesView.SelectedNode.EnsureVisible()
                Else
                    For Each childNode As LibraryObjectPermissionNode In currentNode.Nodes
                        SelectLibraryObjectChapterNodes(childNode, selectedNodeList)
                    Next
                End If
            Else
                ' Nodes of other kinds are never selected here but are descended into, so chapters
                ' nested under them are still reached.
                For Each childNode As LibraryObjectPermissionNode In currentNode.Nodes
                    SelectLibraryObjectChapterNodes(childNode, selectedNodeList)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Expands each chapter node in the subtree, currentNode included, that is found in
        ''' expandedNodeList. The walk continues into its children whether or not it matched, so
        ''' nested chapters can be expanded too.
        ''' </summary>
        Private Sub ExpandLibraryObjectChapterNodes(ByVal currentNode As LibraryObjectPermissionNode, ByVal expandedNodeList As ArrayList)
            If (TypeOf currentNode Is LibraryObjectChapterNode) Then
                Dim category As LibraryObjectChapterNode = DirectCast(currentNode, LibraryObjectChapterNode)
                ' ArrayList.Contains tests with Equals rather than chapterComparer. A chapter
                ' therefore matches here only when Equals rates it equal to a listed entry, which
                ' need not agree with the match the select walk uses.
                If expandedNodeList.Contains(category) Then
                    currentNode.Expand()
                End If
                For Each childNode As LibraryObjectPermissionNode In currentNode.Nodes
                    ExpandLibraryObjectChapterNodes(childNode, expandedNodeList)
                Next
            Else
                For Each childNode As LibraryObjectPermissionNode In currentNode.Nodes
                    ExpandLibraryObjectChapterNodes(childNode, expandedNodeList)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Collects the selected chapter nodes below currentNode as node objects, not IDs, and
        ''' appends them to the list passed in. This is the list shape
        ''' SelectLibraryObjectChapterNodes reads.
        ''' </summary>
        Private Function ReturnSelectedLibraryObjectChapterNodes(ByVal currentNode As LibraryObjectPermissionNode, ByRef selectedNodeList As ArrayList) As ArrayList
            For Each childNode As LibraryObjectPermissionNode In currentNode.Nodes
                If (childNode.IsSelected And TypeOf childNode Is LibraryObjectChapterNode) Then
                    Dim category As LibraryObjectChapterNode = DirectCast(childNode, LibraryObjectChapterNode)
                    selectedNodeList.Add(category)
                End If
                ReturnSelectedLibraryObjectChapterNodes(childNode, selectedNodeList)
            Next
            Return selectedNodeList
        End Function

        ''' <summary>
        ''' Expanded counterpart of the method above. Its list is read by
        ''' ExpandLibraryObjectChapterNodes, which matches entries with Contains.
        ''' </summary>
        Private Function ReturnExpandedLibraryObjectChapterNodes(ByVal currentNode As LibraryObjectPermissionNode, ByRef expandedNodeList As ArrayList) As ArrayList
            For Each childNode As LibraryObjectPermissionNode In currentNode.Nodes
                If (childNode.IsExpanded And TypeOf childNode Is LibraryObjectChapterNode) Then
                    Dim category As LibraryObjectChapterNode = DirectCast(childNode, LibraryObjectChapterNode)
                    expandedNodeList.Add(category)
                End If
                ReturnExpandedLibraryObjectChapterNodes(childNode, expandedNodeList)
            Next
            Return expandedNodeList
        End Function

        ''' <summary>
        ''' Same select walk as for chapters, but for LibraryObjectResourceNode with
        ''' resourceComparer. The list is expected to hold what
        ''' ReturnSelectedLibraryObjectResourceNodes collects.
        ''' </summary>
        Private Sub SelectLibraryObjectResourceNodes(ByVal currentNode As LibraryObjectPermissionNode, ByVal selectedNodeList As ArrayList)
            If (TypeOf currentNode Is LibraryObjectResourceNode) Then
                Dim category As LibraryObjectResourceNode = DirectCast(currentNode, LibraryObjectResourceNode)
                ' Same rule as for chapters: any entry that resourceComparer rates equal selects
                ' the node.
                If ListHasComparerMatch(selectedNodeList, category, New resourceComparer()) Then
                    elvariaCategoriesView.SelectedNode = currentNode
                    elvariaCategoriesView.SelectedNode.EnsureVisible()
                Else
                    For Each childNode As LibraryObjectPermissionNode In currentNode.Nodes
                        SelectLibraryObjectResourceNodes(childNode, selectedNodeList)
                    Next
                End If
            Else
                For Each childNode As LibraryObjectPermissionNode In currentNode.Nodes
                    SelectLibraryObjectResourceNodes(childNode, selectedNodeList)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Resources are matched here with resourceComparer, while the chapter expand walk uses
        ''' Contains.
        ''' </summary>
        Private Sub ExpandLibraryObjectResourceNodes(ByVal currentNode As LibraryObjectPermissionNode, ByVal expandedNodeList As ArrayList)
            If (TypeOf currentNode Is LibraryObjectResourceNode) Then
                Dim category As LibraryObjectResourceNode = DirectCast(currentNode, LibraryObjectResourceNode)
                ' Any entry that resourceComparer rates equal expands the node. Children are still
                ' visited after a match.
                If ListHasComparerMatch(expandedNodeList, category, New resourceComparer()) Then
                    currentNode.Expand()
                End If
                For Each childNode As LibraryObjectPermissionNode In currentNode.Nodes
                    ExpandLibraryObjectResourceNodes(childNode, expandedNodeList)
                Next
            Else
                For Each childNode As LibraryObjectPermissionNode In currentNode.Nodes
                    ExpandLibraryObjectResourceNodes(childNode, expandedNodeList)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Collects the selected resource nodes below currentNode as node objects into the given
        ''' list and returns that list.
        ''' </summary>
        Private Function ReturnSelectedLibraryObjectResourceNodes(ByVal currentNode As LibraryObjectPermissionNode, ByRef selectedNodeList As ArrayList) As ArrayList
            For Each childNode As LibraryObjectPermissionNode In currentNode.Nodes
                If (childNode.IsSelected And TypeOf childNode Is LibraryObjectResourceNode) Then
                    Dim category As LibraryObjectResourceNode = DirectCast(childNode, LibraryObjectResourceNode)
                    selectedNodeList.Add(category)
                End If
                ReturnSelectedLibraryObjectResourceNodes(childNode, selectedNodeList)
            Next
            Return selectedNodeList
        End Function

        ''' <summary>
        ''' Collects the expanded resource nodes below currentNode into the given list; the node
        ''' passed in is not itself tested.
        ''' </summary>
        Private Function ReturnExpandedLibraryObjectResourceNodes(ByVal currentNode As LibraryObjectPermissionNode, ByRef expandedNodeList As ArrayList) As ArrayList
            For Each childNode As LibraryObjectPermissionNode In currentNode.Nodes
                If (childNode.IsExpanded And TypeOf childNode Is LibraryObjectResourceNode) Then
                    Dim category As LibraryObjectResourceNode = DirectCast(childNode, LibraryObjectResourceNode)
                    expandedNodeList.Add(category)
                End If
                ReturnExpandedLibraryObjectResourceNodes(childNode, expandedNodeList)
            Next
            Return expandedNodeList
        End Function

        ''' <summary>
        ''' Linear scan that returns True at the first entry for which Compare returns 0, passing
        ''' the list entry first and value second. An empty list gives False. Called once per
        ''' visited node by the walks above, the cost grows with list length times tree size.
        ''' </summary>
        Private Function ListHasComparerMatch(ByVal list As ArrayList, ByVal value As Object, ByVal comparer As System.Collections.IComparer) As Boolean
            For Each item As Object In list
                If comparer.Compare(item, value) = 0 Then
                    Return True
                End If
            Next
            Return False
        End Function

#End Region

#End Region

#Region "RefreshDataset"

        ''' <summary>
        ''' Empties globalDataset and reloads thirteen tables, each under the name that other code
        ''' looks up, such as "AccessGroup" and "Categories". Several queries sort, so row order
        ''' follows title, name or number.
        ''' </summary>
        Public Sub RefreshDataset()
            ''fills datasets and datatables
            Try
                ' DataSet.Clear removes the rows but keeps the tables, so a reload cannot
                ' duplicate rows. If a later Fill throws, the tables before it are reloaded and
                ' those after it stay empty.
                globalDataset.Clear()
                dbConn.Fill(globalDataset, "AccessGroupEntity", "SELECT * From CV_AccessGroupEntity")
                dbConn.Fill(globalDataset, "AccessGroup", "SELECT * FROM CV_AccessGroup")
                dbConn.Fill(globalDataset, "Categories", "SELECT * FROM CV_Categories ORDER BY CategoryTitle")
                dbConn.Fill(globalDataset, "Videos", "SELECT * FROM CV_Videos ORDER BY VideoTitle")
                dbConn.Fill(globalDataset, "VideoChapters", "SELECT * FROM CV_VideoChapters ORDER BY ChapterNumber")
                dbConn.Fill(globalDataset, "AudioChapters", "SELECT * FROM CV_AudioChapters ORDER BY ChapterNumber")
                dbConn.Fill(globalDataset, "LearningObjectFiles", "SELECT * FROM CV_LearningObjectFiles")
                dbConn.Fill(globalDataset, "ImageFiles", "SELECT * FROM CV_ImageFiles ORDER BY ImageNumber")
                dbConn.Fill(globalDataset, "PodcastEpisodes", "SELECT * FROM CV_PodcastEpisodes")
                dbConn.Fill(globalDataset, "Resources", "SELECT * FROM CV_Resources")
                dbConn.Fill(globalDataset, "Lessons", "SELECT * FROM CV_Lessons ORDER BY Name")
                dbConn.Fill(globalDataset, "LessonCategories", "SELECT * FROM CV_LessonCategories ORDER BY CategoryTitle")
                ' The dataset table is named Ratings even though it is filled from
                ' CV_AccessRatings.
                dbConn.Fill(globalDataset, "Ratings", "SELECT * FROM CV_AccessRatings")
            Catch ex As System.Exception
                ' Load errors are shown and logged here, like the update methods.
                MsgBox("Access Manager was unable to load the database " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
                ' The exception is not rethrown, so the caller carries on with whatever tables did
                ' load.
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{CA04B58B-F7B9-460C-86F9-7F94EE5231EE}")
            End Try
        End Sub

#End Region

#Region "GroupVersionRemove"

        ''' <summary>
        ''' Returns True only when number is a power of two whose bit is set in accessValue; it
        ''' tests bits, not divisibility. It tries 1, 2, 4 and so on up to accessValue. For
        ''' accessValue 13 (binary 1101), number 4 gives True and number 2 gives False because that
        ''' bit is clear. Number 3 or 6 gives False for any accessValue. A zero or negative
        ''' accessValue skips the loop and gives False.
        ''' </summary>
        Private Function IfNumberIsFactorOfAccessValue(ByVal number As Integer, ByVal accessValue As Integer) As Boolean
            Try
                Dim power As Integer = 0

                While Math.Pow(2, power) <= accessValue

                    ' Bitwise And of the current power with accessValue; a nonzero Long result
                    ' means that bit is set.
                    If CLng(Math.Pow(2, power)) And accessValue Then
                        If (Math.Pow(2, power) = number) Then
                            Return True
                        End If
                    End If
                    power += 1
                End While

                Return False
            Catch ex As System.Exception
                ' Any exception is reported and the method answers False.
                MsgBox("Access Manager encountered an error " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{634552EC-D045-41C6-8DDF-C667ADCB8ECF}")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Clears the bits of removedAccessValue from PermissionValue in every CV_Categories row,
        ''' since there is no WHERE clause. BAND is a bitwise AND, so subtracting (mask BAND value)
        ''' removes only bits the row already has. With mask 4, 13 becomes 9 and 9 stays 9, so no
        ''' row goes negative and a second run changes nothing. Only the database changes;
        ''' globalDataset keeps the old values until RefreshDataset runs.
        ''' </summary>
        Private Sub RefactorCategoryPermissionValues(ByVal removedAccessValue As Integer)
            Try
                Using cmd As OleDbCommand = New OleDbCommand("UPDATE CV_Categories SET PermissionValue = PermissionValue - (@PermissionValue BAND PermissionValue)", dbConn.DataConnection)
                    Try
                        ' Opened just for this command and closed in Finally, so the shared
                        ' connection is left closed whether or not the update succeeds.
                        dbConn.DataConnection.Open()
                        ' OleDb binds parameters by position, not by name; the statement's single
                        ' placeholder takes this one parameter.
                        cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                        cmd.Parameters("@PermissionValue").Value = removedAccessValue
                        cmd.ExecuteNonQuery()
                    Finally
                        dbConn.DataConnection.Close()
                    End Try
                End Using
            Catch ex As System.Exception
                ' Not rethrown, so the caller continues as if the update had run.
                MsgBox("Access Manager was unable to update the database " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{13BCC06A-22B0-4735-92E5-E8C285326391}")
            End Try
        End Sub

        ''' <summary>
        ''' Renumbers access groups in globalDataset after one group is removed. Each group whose
        ''' AccessValue is above startingValue has its value halved. Each category holding that
        ''' group's bit has half the value subtracted, which moves the bit down one place. Example
        ''' with groups 1, 2, 4, 8, group 2 removed and a category at 13 (8+4+1): group 4 takes 13
        ''' to 11, then group 8 takes 11 to 7, which is 4+2+1.
        ''' </summary>
        Private Sub RefactorAccessValues_DEPRACATED(ByVal startingValue As Integer)
            'refactors the access values in the access values and categories table
            Try
                ' Ascending order matters because subtracting b/2 moves bit b down only while bit
                ' b/2 is clear. Each step clears the slot the next larger group moves into. The
                ' removed group's bit must already be clear in every category. In descending
                ' order, 13 would first lose 4 for group 8, giving 9, and the group-4 bit would be
                ' lost.
                For Each accessGroupRow As DataRow In globalDataset.Tables("AccessGroup").Select("AccessValue>'" & startingValue & "'", "AccessValue ASC")

                    For Each categoryRow As DataRow In globalDataset.Tables("Categories").Rows
                        If IfNumberIsFactorOfAccessValue(accessGroupRow("AccessValue"), categoryRow("PermissionValue")) Then
                            categoryRow("PermissionValue") = categoryRow("PermissionValue") - (accessGroupRow("AccessValue") / 2)
                        End If
                    Next

                    ' Halved only after the category loop, so every category is tested against the
                    ' group's old bit.
                    accessGroupRow("AccessValue") = accessGroupRow("AccessValue") / 2
                Next

                ''updates database for the first time
                Dim accessGroupAdapter As New OleDbDataAdapter
                ' A command builder attached to the adapter derives the INSERT, UPDATE and DELETE
                ' commands from the SelectCommand, which needs the table's key. Update then writes
                ' only rows marked as changed.
                Dim ConBuild As OleDbCommandBuilder = New OleDbCommandBuilder(accessGroupAdapter)
                Dim accessGroupCommand As OleDbCommand = New OleDbCommand("SELECT * From CV_AccessGroup", dbConn.DataConnection)
                accessGroupAdapter.SelectCommand = accessGroupCommand
                ' Update opens and closes the connection itself when it finds it closed.
                accessGroupAdapter.Update(globalDataset.Tables("AccessGroup"))

                'updates database for the second time
                accessGroupCommand = New OleDbCommand("SELECT * From CV_Categories", dbConn.DataConnection)
                ' The same adapter is pointed at CV_Categories with a fresh builder, so the
                ' generated commands target that table. If the first Update throws, the category
                ' changes are never written and stay only in the dataset.
                accessGroupAdapter.SelectCommand = accessGroupCommand
                ConBuild = New OleDbCommandBuilder(accessGroupAdapter)
                accessGroupAdapter.Update(globalDataset.Tables("Categories"))

                ' Marks every row of every table unchanged, so later Update calls send nothing for
                ' the rows edited here.
                globalDataset.AcceptChanges()
            Catch ex As System.Exception
                MsgBox("Access Manager was unable to update the dataset " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{1A11B9B7-6BB8-4F87-9C19-4679A01BECE2}")
            End Try
        End Sub

        ''' <summary>
        ''' Same bit-clearing UPDATE as for categories, applied to every CV_Videos row, with the
        ''' same open-close pattern.
        ''' </summary>
        Private Sub RefactorVideoPermissionValues(ByVal removedAccessValue As Integer)
            Try
                Using cmd As OleDbCommand = New OleDbCommand("UPDATE CV_Videos SET PermissionValue = PermissionValue - (@PermissionValue BAND PermissionValue)", dbConn.DataConnection)
                    Try
                        dbConn.DataConnection.Open()
                        cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                        cmd.Parameters("@PermissionValue").Value = removedAccessValue
                        cmd.ExecuteNonQuery()
                    Finally
                        dbConn.DataConnection.Close()
                    End Try
                End Using
            Catch ex As System.Exception
                MsgBox("Access Manager was unable to update the database " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{F8EC3819-6BE5-4EA4-A6B9-5BCE474A00E8}")
            End Try
        End Sub

        ''' <summary>
        ''' Same bit-clearing UPDATE, applied to every CV_Resources row.
        ''' </summary>
        Private Sub RefactorResourcePermissionValues(ByVal removedAccessValue As Integer)
            Try
                Using cmd As OleDbCommand = New OleDbCommand("UPDATE CV_Resources SET PermissionValue = PermissionValue - (@PermissionValue BAND PermissionValue)", dbConn.DataConnection)
                    Try
                        dbConn.DataConnection.Open()
                        cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                        cmd.Parameters("@PermissionValue").Value = removedAccessValue
                        cmd.ExecuteNonQuery()
                    Finally
                        dbConn.DataConnection.Close()
                    End Try
                End Using
            Catch ex As System.Exception
                MsgBox("Access Manager was unable to update the database " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{6CABFAF0-327B-41D8-A188-B76A104AE6B9}")
            End Try
        End Sub

        ''' <summary>
        ''' Runs the bit-clearing UPDATE on five tables in six statements, each with its own open
        ''' and close. The one Catch wraps them all, so a failure skips the remaining statements.
        ''' Tables already done stay updated and later ones keep the removed bit.
        ''' </summary>
        Private Sub RefactorChapterPermissionValues(ByVal removedAccessValue As Integer)
            'refactors the access values in the chapter tables
            Try
                Using cmd As OleDbCommand = New OleDbCommand("UPDATE CV_AudioChapters SET PermissionValue = PermissionValue - (@PermissionValue BAND PermissionValue)", dbConn.DataConnection)
                    Try
                        dbConn.DataConnection.Open()
                        cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                        cmd.Parameters("@PermissionValue").Value = removedAccessValue
                        cmd.ExecuteNonQuery()
                    Finally
                        dbConn.DataConnection.Close()
                    End Try
                End Using

                Using cmd As OleDbCommand = New OleDbCommand("UPDATE CV_ImageFiles SET PermissionValue = PermissionValue - (@PermissionValue BAND PermissionValue)", dbConn.DataConnection)
                    Try
                        dbConn.DataConnection.Open()
                        cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                        cmd.Parameters("@PermissionValue").Value = removedAccessValue
                        cmd.ExecuteNonQuery()
                    Finally
                        dbConn.DataConnection.Close()
                    End Try
                End Using

                Using cmd As OleDbCommand = New OleDbCommand("UPDATE CV_VideoChapters SET PermissionValue = PermissionValue - (@PermissionValue BAND PermissionValue)", dbConn.DataConnection)
                    Try
                        dbConn.DataConnection.Open()
                        cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                        cmd.Parameters("@PermissionValue").Value = removedAccessValue
                        cmd.ExecuteNonQuery()
                    Finally
                        dbConn.DataConnection.Close()
                    End Try
                End Using

                ' CV_AudioChapters is cleared a second time; because clearing bits is idempotent,
                ' this pass leaves rows as the first pass left them.
                Using cmd As OleDbCommand = New OleDbCommand("UPDATE CV_AudioChapters SET PermissionValue = PermissionValue - (@PermissionValue BAND PermissionValue)", dbConn.DataConnection)
                    Try
                        dbConn.DataConnection.Open()
                        cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                        cmd.Parameters("@PermissionValue").Value = removedAccessValue
                        cmd.ExecuteNonQuery()
                    Finally
                        dbConn.DataConnection.Close()
                    End Try
                End Using

                Using cmd As OleDbCommand = New OleDbCommand("UPDATE CV_LearningObjectFiles SET PermissionValue = PermissionValue - (@PermissionValue BAND PermissionValue)", dbConn.DataConnection)
                    Try
                        dbConn.DataConnection.Open()
                        cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                        cmd.Parameters("@PermissionValue").Value = removedAccessValue
                        cmd.ExecuteNonQuery()
                    Finally
                        dbConn.DataConnection.Close()
                    End Try
                End Using

                Using cmd As OleDbCommand = New OleDbCommand("UPDATE CV_PodcastEpisodes SET PermissionValue = PermissionValue - (@PermissionValue BAND PermissionValue)", dbConn.DataConnection)
                    Try
                        dbConn.DataConnection.Open()
                        cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                        cmd.Parameters("@PermissionValue").Value = removedAccessValue
                        cmd.ExecuteNonQuery()
                    Finally
                        dbConn.DataConnection.Close()
                    End Try
                End Using

            Catch ex As System.Exception
                MsgBox("Access Manager was unable to update the database " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{B9D40461-9AB1-414B-9DD8-A093390B7D5A}")
            End Try
        End Sub

        ''' <summary>
        ''' Clears the removed bits in CV_AccessRatings, the table loaded into the dataset as
        ''' Ratings.
        ''' </summary>
        Private Sub RefactorRatingPermissionValues(ByVal removedAccessValue As Integer)
            Try
                Using cmd As OleDbCommand = New OleDbCommand("UPDATE CV_AccessRatings SET PermissionValue = PermissionValue - (@PermissionValue BAND PermissionValue)", dbConn.DataConnection)
                    Try
                        dbConn.DataConnection.Open()
                        cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                        cmd.Parameters("@PermissionValue").Value = removedAccessValue
                        cmd.ExecuteNonQuery()
                    Finally
                        dbConn.DataConnection.Close()
                    End Try
                End Using
            Catch ex As System.Exception
                MsgBox("Access Manager was unable to update the database " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{13F32B69-BCDF-4E4B-BC66-5F8DBA832638}")
            End Try
        End Sub

        ''' <summary>
        ''' Same bit-clearing UPDATE, applied to every CV_LessonCategories row.
        ''' </summary>
        Private Sub RefactorLessonCategoryPermissionValues(ByVal removedAccessValue As Integer)
            Try
                Using cmd As OleDbCommand = New OleDbCommand("UPDATE CV_LessonCategories SET PermissionValue = PermissionValue - (@PermissionValue BAND PermissionValue)", dbConn.DataConnection)
                    Try
                        dbConn.DataConnection.Open()
                        cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                        cmd.Parameters("@PermissionValue").Value = removedAccessValue
                        cmd.ExecuteNonQuery()
                    Finally
                        dbConn.DataConnection.Close()
                    End Try
                End Using
            Catch ex As System.Exception
                MsgBox("Access Manager was unable to update the database " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{58FB6705-007B-4EE5-A4EF-2B91ECB5E721}")
            End Try
        End Sub

        ''' <summary>
        ''' Same bit-clearing UPDATE, applied to every CV_Lessons row; errors are shown and logged,
        ''' not rethrown.
        ''' </summary>
        Private Sub RefactorLessonPermissionValues(ByVal removedAccessValue As Integer)
            Try
                Using cmd As OleDbCommand = New OleDbCommand("UPDATE CV_Lessons SET PermissionValue = PermissionValue - (@PermissionValue BAND PermissionValue)", dbConn.DataConnection)
                    Try
                        dbConn.DataConnection.Open()
                        cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                        cmd.Parameters("@PermissionValue").Value = removedAccessValue
                        cmd.ExecuteNonQuery()
                    Finally
                        dbConn.DataConnection.Close()
                    End Try
                End Using
            Catch ex As System.Exception
                MsgBox("Access Manager was unable to update the database " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Text)
                Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{0C5B8E27-A94F-4D16-83E0-6F2D9B1A7C54}")
            End Try
        End Sub


#End Region

    End Class

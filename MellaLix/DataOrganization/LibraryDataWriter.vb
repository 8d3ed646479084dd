' Writes category and record changes to the library database with SQL built from IDs and
' permission values. Once each statement has run, it updates the matching in-memory objects to
' agree with the database. Methods that use hdlDataConn open the connection themselves and close
' it in Finally, so each call stands alone. The permission methods report to Displayer, which must
' be set first, and LoadChapterTableInfo tells UpdateRecordPermission which dependent table
' belongs to each record type.
Imports FenviNor
Imports System.Data.OleDb

Namespace DataOrganization
    Class LibraryDataWriter
        Inherits FenviNor.Database

        Private _RecordData As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, Global.MellaLix.DataManagement.CvdvRecord))
        Public Property RecordData() As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, Global.MellaLix.DataManagement.CvdvRecord))
            Get
                Return _RecordData
            End Get
            Set(ByVal value As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, Global.MellaLix.DataManagement.CvdvRecord)))
                _RecordData = value
            End Set
        End Property

        Private _Displayer As IProgressDisplayer
        Public Property Displayer() As IProgressDisplayer
            Get
                Return _Displayer
            End Get
            Set(ByVal value As IProgressDisplayer)
                _Displayer = value
            End Set
        End Property

        ''' <summary>
        ''' Connects through the base class to the database at LibraryMain.LibraryDatabasePath.
        ''' </summary>
        Public Sub New()
            MyBase.New(LibraryMain.LibraryDatabasePath)

        End Sub

        ''' <summary>
        ''' Points the record's row at the category, then sets record.Category to match. Returns
        ''' False with no write for a Nothing argument or when the record is already in that
        ''' category. Example: record 12 into category 5 runs UPDATE CV_Videos SET CategoryID=5
        ''' WHERE ID=12.
        ''' </summary>
        Public Function UpdateRecordParent(ByVal record As Global.MellaLix.DataManagement.CvdvRecord, ByVal category As CvCategory) As Boolean
            Dim sql As String = Nothing
            Try
                If record Is Nothing OrElse category Is Nothing Then
                    Return False
                End If
                If record.Category IsNot Nothing AndAlso record.Category.ID = category.ID Then
                    Return False
                End If

                OpenConnection()
                sql = String.Format("UPDATE CV_Videos SET CategoryID={0} WHERE ID={1}", category.ID, record.ID)
                Using updateCmd As New OleDbCommand(sql, hdlDataConn)
                    updateCmd.ExecuteNonQuery()
                End Using
                record.Category = category
                Return True
            Catch ex As Exception
                Throw ex
            Finally
                CloseConnection()
            End Try
        End Function

        ''' <summary>
        ''' Copies the category's PermissionValue to the record's row, to its rows in the type's
        ''' dependent table, and to its CV_Resources rows. Unlike UpdateCategoryPermission it writes
        ''' even when the values already match, and it has no argument check, so record and category
        ''' must not be Nothing.
        ''' </summary>
        Public Sub UpdateRecordPermission(ByVal record As Global.MellaLix.DataManagement.CvdvRecord, ByVal category As CvCategory)
            Dim sql As String = Nothing
            Try
                Displayer.Message = String.Format("Updating record permission: {0}", record.Title)
                OpenConnection()
                sql = String.Format("UPDATE CV_Videos SET PermissionValue={0} WHERE ID={1}", category.PermissionValue, record.ID)

                Using cmd As New OleDbCommand(sql, hdlDataConn)
                    cmd.ExecuteNonQuery()
                End Using

                ' Update chapter permission
                Dim tableName As String = Nothing
                Dim foreignKeyName As String = Nothing
                ' Record types with no dependent table skip this step.
                If LoadChapterTableInfo(record.ObjectType, tableName, foreignKeyName) Then
                    sql = String.Format("UPDATE {0} SET PermissionValue={1} WHERE {2}={3}", tableName, category.PermissionValue, foreignKeyName, record.ID)
                    Using cmd As New OleDbCommand(sql, hdlDataConn)
                        cmd.ExecuteNonQuery()
                    End Using
                End If

                ' Update resources
                sql = String.Format("UPDATE CV_Resources SET PermissionValue={0} WHERE VideoID={1}", category.PermissionValue, record.ID)
                Using updateCmd As New OleDbCommand(sql, hdlDataConn)
                    updateCmd.ExecuteNonQuery()
                End Using
                Displayer.Message = String.Format("Record permission updated: {0}", record.Title)
            Catch ex As Exception
                Throw ex
            Finally
                CloseConnection()
            End Try
        End Sub

        ''' <summary>
        ''' Writes the new ParentID, then moves the category in memory. It is removed from the old
        ''' parent's Children, its Parent is set, and it is added once to the destination's
        ''' Children, which is created if missing. Returns False with no write for a Nothing
        ''' argument or when the parent already is the destination.
        ''' </summary>
        Public Function UpdateCategoryParent(ByVal sourceCategory As CvCategory, ByVal destinationCategory As CvCategory) As Boolean
            Dim sql As String = Nothing
            Try
                If sourceCategory Is Nothing OrElse destinationCategory Is Nothing Then
                    Return False
                End If

                If sourceCategory.Parent IsNot Nothing AndAlso sourceCategory.Parent.ID = destinationCategory.ID Then
                    Return False
                End If
                OpenConnection()

                sql = String.Format("UPDATE CV_Categories SET ParentID={0} WHERE ID={1}", destinationCategory.ID, sourceCategory.ID)
                Using updateCmd As New OleDbCommand(sql, hdlDataConn)
                    updateCmd.ExecuteNonQuery()
                End Using

                If sourceCategory.Parent IsNot Nothing AndAlso sourceCategory.Parent.Children IsNot Nothing AndAlso sourceCategory.Parent.Children.Contains(sourceCategory) Then
                    sourceCategory.Parent.Children.Remove(sourceCategory)
                End If

                sourceCategory.Parent = destinationCategory
                If destinationCategory.Children Is Nothing Then
                    destinationCategory.Children = New List(Of ICvCategory)
                End If
                If Not destinationCategory.Children.Contains(sourceCategory) Then
                    destinationCategory.Children.Add(sourceCategory)
                End If
                Return True
            Catch ex As Exception
                Throw ex
            Finally
                CloseConnection()
            End Try
        End Function

        ''' <summary>
        ''' Gives targetCategory the PermissionValue of category, and changes only this one row.
        ''' Equal values return early with no message or write. The object is updated after the
        ''' write, so later comparisons against it, such as those for subcategories during a move,
        ''' see the new value.
        ''' </summary>
        Public Sub UpdateCategoryPermission(ByVal targetCategory As CvCategory, ByVal category As CvCategory)
            Dim sql As String = Nothing
            Try
                If targetCategory Is Nothing OrElse category Is Nothing Then
                    Exit Sub
                End If
                If targetCategory.PermissionValue = category.PermissionValue Then
                    Exit Sub
                End If

                Displayer.Message = String.Format("Updating category permission: {0}", targetCategory.Title)
                OpenConnection()

                sql = String.Format("UPDATE CV_Categories SET PermissionValue={0} WHERE ID={1}", category.PermissionValue, targetCategory.ID)
                Using cmd As New OleDbCommand(sql, hdlDataConn)
                    cmd.ExecuteNonQuery()
                End Using
                targetCategory.PermissionValue = category.PermissionValue
                Displayer.Message = String.Format("Category permission updated: {0}", targetCategory.Title)
            Catch ex As Exception
                Throw ex
            Finally
                CloseConnection()
            End Try
        End Sub

        ''' <summary>
        ''' Inserts a category row titled like sourceCategory under destinationCategory, taking home
        ''' status and permission from the destination; children and records are not copied. A
        ''' positive ID on the row after Update is taken as success, and only then is a CvCategory
        ''' built and attached to the destination; otherwise Nothing is returned.
        ''' </summary>
        Public Function CopyCategory(ByVal sourceCategory As CvCategory, ByVal destinationCategory As CvCategory) As CvCategory
            Dim newCategory As CvCategory = Nothing
            Using dsVideo As New ElvaRiaVideo
                ' Constraint checks are turned off for this dataset, which holds only the one new
                ' row.
                dsVideo.EnforceConstraints = False
                Dim categoryRow As ElvaRiaVideo.CV_CategoriesRow = dsVideo.CV_Categories.NewCV_CategoriesRow
                categoryRow.CategoryTitle = sourceCategory.Title
                categoryRow.HomeStatus = destinationCategory.HomeStatus
                categoryRow.ParentID = destinationCategory.ID
                categoryRow.PermissionValue = destinationCategory.PermissionValue
                dsVideo.CV_Categories.AddCV_CategoriesRow(categoryRow)

                PrimaryKey = "ID"
                Update(dsVideo, dsVideo.CV_Categories.TableName)
                If categoryRow.ID > 0 Then
                    newCategory = New CvCategory With {.HomeStatus = categoryRow.HomeStatus, .ID = categoryRow.ID, .PermissionValue = categoryRow.PermissionValue, .Title = categoryRow.CategoryTitle}
                    newCategory.Parent = destinationCategory
                    If destinationCategory.Children Is Nothing Then
                        destinationCategory.Children = New List(Of ICvCategory)
                    End If
                    destinationCategory.Children.Add(newCategory)
                End If
            End Using
            Return newCategory
        End Function

        Public Function UpdateCategoryTitle(ByVal category As CvCategory, ByVal newTitle As String) As Boolean
            If category Is Nothing OrElse newTitle Is Nothing Then
                Return False
            End If

            ' Double quotes in the title are doubled to fit the quoted literal, so My "Best"
            ' becomes My ""Best"". The object's Title changes only when at least one row was
            ' updated.
            Dim sql As String = String.Format("UPDATE CV_Categories SET CategoryTitle=""{0}"" WHERE ID={1};", newTitle.Replace("""", """"""), category.ID)
            Dim numberUpdated As Integer = ExecuteNonQuery(sql)
            If numberUpdated > 0 Then
                category.Title = newTitle
            End If

            Return numberUpdated > 0
        End Function

        Public Function UpdateRecordTitle(ByVal record As Global.MellaLix.DataManagement.CvdvRecord, ByVal newTitle As String) As Boolean
            If record Is Nothing OrElse newTitle Is Nothing Then
                Return False
            End If

            ' Same rule as UpdateCategoryTitle, applied to the VideoTitle column of the record's
            ' row.
            Dim sql As String = String.Format("UPDATE CV_Videos SET VideoTitle=""{0}"" WHERE ID={1};", newTitle.Replace("""", """"""), record.ID)
            Dim numberUpdated As Integer = ExecuteNonQuery(sql)
            If numberUpdated > 0 Then
                record.Title = newTitle
            End If

            Return numberUpdated > 0
        End Function

        ''' <summary>
        ''' Maps a record type to the table holding its dependent rows and that table's key column;
        ''' podcasts and videos both use VideoID. Returns False, with both outputs Nothing, for any
        ''' other type.
        ''' </summary>
        Private Function LoadChapterTableInfo(ByVal recordType As ClkPackage.ObjectType, ByRef tableName As String, ByRef foreignKeyName As String) As Boolean
            tableName = Nothing
            foreignKeyName = Nothing

            If recordType = ClkPackage.ObjectType.Audio Then
                tableName = "CV_AudioChapters"
                foreignKeyName = "AudioID"
            ElseIf recordType = ClkPackage.ObjectType.Image Then
                tableName = "CV_ImageFiles"
                foreignKeyName = "ImageID"
            ElseIf recordType = ClkPackage.ObjectType.LearningObject Then
                tableName = "CV_LearningObjectFiles"
                foreignKeyName = "LearningObjectID"
            ElseIf recordType = ClkPackage.ObjectType.Podcast Then
                tableName = "CV_PodcastEpisodes"
                foreignKeyName = "VideoID"
            ElseIf recordType = ClkPackage.ObjectType.Video Then
                tableName = "CV_VideoChapters"
                foreignKeyName = "VideoID"
            Else
                Return False
            End If

            Return True
        End Function

    End Class
End Namespace

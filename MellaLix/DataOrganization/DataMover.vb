' Moves categories and records to new parent categories in the library database as one run with
' progress reporting. Run creates one LibraryDataWriter, which the helpers share through dbConn,
' and validates every entry of MovingList before any write. It then expands the list so that a
' moved category brings its records and subcategories with it, and applies each entry through
' MoveCategory or MoveRecord. MergeCategories changes that expansion: the listed categories stay
' where they are, and their records go straight to the destination. Each entry whose parent really
' changes raises DataMoved, and any exception ends the run through the aborted notification
' instead of escaping Run.
Imports ElvaRia
Imports FenviNor
Imports System.Data.OleDb

Namespace DataOrganization
    Class DataMover
        Inherits ProcedureControllerBase

        <System.Diagnostics.DebuggerNonUserCode()> _
        Sub New(ByVal container As System.ComponentModel.IContainer)
            MyClass.New()

            'Required for Windows.Forms Class Composition Designer support
            If (container IsNot Nothing) Then
                container.Add(Me)
            End If

        End Sub

        <System.Diagnostics.DebuggerNonUserCode()> _
        Sub New()
            MyBase.New()

            'This call is required by the Component Designer.
            InitializeComponent()

        End Sub

        'Component overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'Required by the Component Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Component Designer
        'It can be modified using the Component Designer.  Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container()
        End Sub

        ''' <summary>
        ''' Raised once for each category or record whose parent changed in the database; Source is
        ''' the old parent and Destination the new one.
        ''' </summary>
        Public Event DataMoved As EventHandler(Of DataStateChangedEventArgs)

        ''' <summary>
        ''' Created at the start of each Run and disposed when it ends; MoveRecord and MoveCategory
        ''' depend on it, so they only work inside Run.
        ''' </summary>
        Private dbConn As LibraryDataWriter

        ''' <summary>
        ''' When True, the listed categories are emptied rather than moved: their records, and those
        ''' of all their subcategories, are re-parented to the destination.
        ''' </summary>
        Private _MergeCategories As Boolean
        Public Property MergeCategories() As Boolean
            Get
                Return _MergeCategories
            End Get
            Set(ByVal value As Boolean)
                _MergeCategories = value
            End Set
        End Property

        ''' <summary>
        ''' Each Source must be a CvCategory or a CvdvRecord; ValidateData rejects any other type,
        ''' and it also rejects a Nothing list.
        ''' </summary>
        Private _MovingList As List(Of DataStatePair)
        Public Property MovingList() As List(Of DataStatePair)
            Get
                Return _MovingList
            End Get
            Set(ByVal value As List(Of DataStatePair))
                _MovingList = value
            End Set
        End Property

        ''' <summary>
        ''' Handed to the writer, and the only place AddCategoryToMovingList looks for a category's
        ''' records, so a record absent here is not carried along with its category.
        ''' </summary>
        Private _RecordData As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, Global.MellaLix.DataManagement.CvdvRecord))
        Public Property RecordData() As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, Global.MellaLix.DataManagement.CvdvRecord))
            Get
                Return _RecordData
            End Get
            Set(ByVal value As Dictionary(Of ClkPackage.ObjectType, Dictionary(Of Integer, Global.MellaLix.DataManagement.CvdvRecord)))
                _RecordData = value
            End Set
        End Property

        Protected Overridable Sub OnDataMoved(ByVal e As DataStateChangedEventArgs)
            RaiseEvent DataMoved(Me, e)
        End Sub

        Protected Overrides Sub Run()
            Dim displayer As IProgressDisplayer = Nothing
            Try
                OnProcedureStarted(System.EventArgs.Empty)

                displayer = GetDisplayer(Of IProgressDisplayer)()
                dbConn = New LibraryDataWriter
                dbConn.RecordData = RecordData
                dbConn.Displayer = displayer
                displayer.Progress = 0
                displayer.Message = "Validating source data..."
                ' Validation finishes before MoveData starts, so a bad entry aborts the run before
                ' any database write.
                ValidateData()
                displayer.Message = "Moving data..."
                MoveData()
                displayer.Message = "Data moved."

                OnProcedureFinished(System.EventArgs.Empty)
            Catch ex As Exception
                OnProcedureAborted(New FenviNor.CvEventArgs With {.Exception = ex})
            Finally
                If dbConn IsNot Nothing Then
                    dbConn.Dispose()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Reports whether destinationCategory lies anywhere below sourceCategory, searching
        ''' Children depth-first by ID; the same category gives False, and MoveCategory handles that
        ''' case. Example: with A &gt; B &gt; C, CategoryHasChild(A, C) finds no match at B,
        ''' recurses into B and returns True at C.
        ''' </summary>
        Private Function CategoryHasChild(ByVal sourceCategory As CvCategory, ByVal destinationCategory As CvCategory) As Boolean
            If sourceCategory.ID = destinationCategory.ID Then
                Return False
            End If

            If sourceCategory.Children IsNot Nothing Then
                For Each child As CvCategory In sourceCategory.Children
                    If child.ID = destinationCategory.ID Then
                        Return True
                    End If

                    If CategoryHasChild(child, destinationCategory) Then
                        Return True
                    End If
                Next
            End If

            Return False
        End Function

        Private Sub ValidateData()
            If MovingList Is Nothing Then
                Throw New Exception("No data available to move.")
            End If

            For Each stateItem As DataStatePair In MovingList
                If TypeOf stateItem.Source Is CvCategory Then
                    Dim category As CvCategory = stateItem.Source

                    ' ID 0 is the root, which cannot be moved.
                    If category.ID = 0 Then
                        Throw New Exception("Cannot move root folder")
                    End If
                    If category.Parent Is Nothing Then
                        Throw New Exception(String.Format("Cannot find category's parent.{0}{0}Source: {1}", vbCrLf, Upload.Components.Controller.Database.CategorySyncManager.GetCategoryPath(category)))
                    End If
                    If stateItem.Destination Is Nothing Then
                        Throw New Exception(String.Format("Cannot find destination category.{0}{0}Source: {1}", vbCrLf, Upload.Components.Controller.Database.CategorySyncManager.GetCategoryPath(category)))
                    End If
                    ' Merging puts the category's records into the destination itself, and records
                    ' may not sit in the root, so merging into ID 0 is refused; a plain category
                    ' move there is allowed.
                    If MergeCategories AndAlso stateItem.Destination.ID = 0 Then
                        Throw New Exception(String.Format("Cannot move records to root category.{0}{0}Source: {1}", vbCrLf, Upload.Components.Controller.Database.CategorySyncManager.GetCategoryPath(category)))
                    End If
                    ' A category placed under its own descendant would cut its branch off the
                    ' tree; the message shows the source's parent path.
                    If CategoryHasChild(category, stateItem.Destination) Then
                        Throw New Exception(String.Format("Cannot move category to its child.{0}{0}Source: {1}{0}Destination: {2}", vbCrLf, Upload.Components.Controller.Database.CategorySyncManager.GetCategoryPath(category.Parent), Upload.Components.Controller.Database.CategorySyncManager.GetCategoryPath(stateItem.Destination)))
                    End If
                ElseIf TypeOf stateItem.Source Is Global.MellaLix.DataManagement.CvdvRecord Then
                    Dim record As Global.MellaLix.DataManagement.CvdvRecord = stateItem.Source

                    If record.Category Is Nothing Then
                        Throw New Exception(String.Format("Cannot find record's category. Record: {0}", record.Title))
                    End If
                    If stateItem.Destination Is Nothing Then
                        Throw New Exception(String.Format("Cannot find destination category.{0}{0}Record: {1}", vbCrLf, record.Title))
                    End If
                    If stateItem.Destination.ID = 0 Then
                        Throw New Exception(String.Format("Cannot move record to root category.{0}{0}Record: {1}", vbCrLf, record.Title))
                    End If
                Else
                    Throw New Exception(String.Format("Cannot recognise source data type.{0}{0}Data: {1}", vbCrLf, stateItem.Source.ToString))
                End If
            Next
        End Sub

        Private Sub MoveData()
            Dim displayer As IProgressDisplayer = GetDisplayer(Of IProgressDisplayer)()
            ' The expanded list, not MovingList, is what gets applied, so progress counts every
            ' derived entry.
            Dim newMovingList As List(Of DataStatePair) = GetMovingList()
            Dim i As Integer
            For Each stateItem As DataStatePair In newMovingList
                If TypeOf stateItem.Source Is CvCategory Then
                    MoveCategory(stateItem.Source, stateItem.Destination)
                ElseIf TypeOf stateItem.Source Is Global.MellaLix.DataManagement.CvdvRecord Then
                    MoveRecord(stateItem.Source, stateItem.Destination)
                End If
                i += 1
                ' Progress is the share of entries done, rounded by CInt: with 3 entries it goes
                ' 33, 67, 100.
                displayer.Progress = CInt((i * 100) / newMovingList.Count)
            Next
        End Sub

        ''' <summary>
        ''' Categories are expanded first, so a record that is also reached through a moved category
        ''' keeps the entry from that expansion, and its own listed entry is dropped.
        ''' movingListWithIndex is keyed by the source object and is used only to skip duplicates.
        ''' </summary>
        Private Function GetMovingList() As List(Of DataStatePair)
            Dim newMovingList As New List(Of DataStatePair)
            Dim movingListWithIndex As New Dictionary(Of Object, CvCategory)

            For Each stateItem As DataStatePair In MovingList
                If TypeOf stateItem.Source Is CvCategory Then
                    AddCategoryToMovingList(stateItem.Source, stateItem.Destination, newMovingList, movingListWithIndex)
                End If
            Next

            For Each stateItem As DataStatePair In MovingList
                If TypeOf stateItem.Source Is Global.MellaLix.DataManagement.CvdvRecord AndAlso Not movingListWithIndex.ContainsKey(stateItem.Source) Then
                    newMovingList.Add(New DataStatePair With {.Source = stateItem.Source, .Destination = stateItem.Destination})
                    movingListWithIndex.Add(stateItem.Source, stateItem.Destination)
                End If
            Next

            Return newMovingList
        End Function

        ''' <summary>
        ''' Without merging, the category is paired with destinationCategory, and its records and
        ''' children are paired with the category itself. Those entries leave them in place while
        ''' MoveRecord and MoveCategory reapply the moved category's permission to them. With
        ''' merging, the category gets no entry, and every record in the branch is paired with
        ''' destinationCategory.
        ''' </summary>
        Private Sub AddCategoryToMovingList(ByVal category As CvCategory, ByVal destinationCategory As CvCategory, ByVal newMovingList As List(Of DataStatePair), ByVal movingListWithIndex As Dictionary(Of Object, CvCategory))
            If category Is Nothing OrElse destinationCategory Is Nothing Then
                Exit Sub
            End If

            If movingListWithIndex.ContainsKey(category) Then
                Exit Sub
            End If

            ' The category's entry precedes those of its records and children, so its new
            ' PermissionValue is already on the object when their entries copy it.
            If Not MergeCategories Then
                newMovingList.Add(New DataStatePair With {.Source = category, .Destination = destinationCategory})
                movingListWithIndex.Add(category, destinationCategory)
            End If

            For Each catRecords As KeyValuePair(Of ClkPackage.ObjectType, Dictionary(Of Integer, Global.MellaLix.DataManagement.CvdvRecord)) In RecordData
                For Each pair As KeyValuePair(Of Integer, Global.MellaLix.DataManagement.CvdvRecord) In catRecords.Value
                    ' Records are matched to the category by ID, across every type in RecordData.
                    If pair.Value.Category IsNot Nothing AndAlso pair.Value.Category.ID = category.ID Then
                        Dim recordIdentity As Global.MellaLix.DataManagement.CvdvRecord = pair.Value
                        If Not movingListWithIndex.ContainsKey(recordIdentity) Then
                            If Not MergeCategories Then
                                newMovingList.Add(New DataStatePair With {.Source = recordIdentity, .Destination = category})
                            Else
                                newMovingList.Add(New DataStatePair With {.Source = recordIdentity, .Destination = destinationCategory})
                            End If
                            movingListWithIndex.Add(recordIdentity, category)
                        End If
                    End If
                Next
            Next

            If category.Children IsNot Nothing AndAlso category.Children.Count > 0 Then
                For Each child As CvCategory In category.Children
                    If Not MergeCategories Then
                        AddCategoryToMovingList(child, category, newMovingList, movingListWithIndex)
                    Else
                        ' Example: merging A into D, where B is under A and record r is in B,
                        ' yields r -> D.
                        AddCategoryToMovingList(child, destinationCategory, newMovingList, movingListWithIndex)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' A record already in the destination only gets the permission update. The old category is
        ''' read first because UpdateRecordParent replaces record.Category, and DataMoved is raised
        ''' only when the parent really changed.
        ''' </summary>
        Private Sub MoveRecord(ByVal record As Global.MellaLix.DataManagement.CvdvRecord, ByVal destinationCategory As CvCategory)
            Dim displayer As IProgressDisplayer = GetDisplayer(Of IProgressDisplayer)()
            Dim originalCategory As CvCategory = record.Category
            If record.Category.ID = destinationCategory.ID Then
                displayer.Message = String.Format("Don't need to move. Categories are the same {0}...", record.Title)
                dbConn.UpdateRecordPermission(record, destinationCategory)
                Exit Sub
            End If

            displayer.Message = String.Format("Moving record {0}...", record.Title)
            Dim parentUpdated As Boolean = dbConn.UpdateRecordParent(record, destinationCategory)
            dbConn.UpdateRecordPermission(record, destinationCategory)

            displayer.Message = String.Format("Record {0} moved.", record.Title)
            If parentUpdated Then
                Dim stateArgs As New DataStateChangedEventArgs
                stateArgs.Data = record
                stateArgs.Source = originalCategory
                stateArgs.Destination = destinationCategory

                OnDataMoved(stateArgs)
            End If
        End Sub

        ''' <summary>
        ''' Moving a category onto itself is only reported, with no write. The old parent is read
        ''' before UpdateCategoryParent replaces it. A category already under the destination raises
        ''' no event, but its permission is still brought in line.
        ''' </summary>
        Private Sub MoveCategory(ByVal category As CvCategory, ByVal destinationCategory As CvCategory)
            Dim displayer As IProgressDisplayer = GetDisplayer(Of IProgressDisplayer)()
            Dim originalCategory As CvCategory = category.Parent
            If category.ID = destinationCategory.ID Then
                displayer.Message = String.Format("Cannot move to its own {0}...", Upload.Components.Controller.Database.CategorySyncManager.GetCategoryPath(category))
                Exit Sub
            End If

            displayer.Message = String.Format("Moving category {0}...", Upload.Components.Controller.Database.CategorySyncManager.GetCategoryPath(category))
            Dim parentUpdated As Boolean = dbConn.UpdateCategoryParent(category, destinationCategory)
            dbConn.UpdateCategoryPermission(category, destinationCategory)
            displayer.Message = String.Format("Category {0} moved.", Upload.Components.Controller.Database.CategorySyncManager.GetCategoryPath(category))
            If parentUpdated Then
                Dim stateArgs As New DataStateChangedEventArgs
                stateArgs.Data = category
                stateArgs.Source = originalCategory
                stateArgs.Destination = destinationCategory

                OnDataMoved(stateArgs)
            End If
        End Sub

    End Class
End Namespace

' Copies library categories and records into destination categories as a background procedure,
' reporting progress through a displayer and raising DataCopied for each new category and record.
' Run opens one LibraryDataWriter in the shared dbConn field. GetCopyList then copies every listed
' source category tree at once and collects the records to copy, each mapped to its new parent
' category. Records are then copied one by one: CopyRecordMetaData inserts a new database row, and
' CopyRecordPhysicalData reloads both rows and copies the cover, chapter, subtitle and resource
' files. CopyList and RecordData must be set before Run, and RecordData also receives each newly
' created record.
Imports MellaLix.DataManagement
Imports FenviNor

Namespace DataOrganization
Friend Class DataCopier
    Inherits ProcedureControllerBase

    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Database file and binary data folder used by every ClkPackage and CvdbWriter call below;
    ''' both are read once, when the instance is created.
    ''' </summary>
    Private databaseFilePath As String = LibraryMain.LibraryDatabasePath
    Private dataDirPath As String = LibraryMain.DataPath

    ''' <summary>
    ''' Shared writer used by CreateNewCategory. Run and CreateNewCategoryWithin each create a fresh
    ''' one and dispose it in their Finally blocks, so it is only usable while one of them is
    ''' running.
    ''' </summary>
    Private dbConn As LibraryDataWriter

    ''' <summary>
    ''' Raised once per created category, with Data as the new category, Source as the original and
    ''' Destination as the parent. Also raised once per copied record, where Source is the record's
    ''' old category.
    ''' </summary>
    Public Event DataCopied As EventHandler(Of DataStateChangedEventArgs)

    ''' <summary>
    ''' Input pairs: a Source that is a CvCategory or CvdvRecord, and the Destination category it
    ''' goes into. Pairs whose Source is of any other type are ignored.
    ''' </summary>
    Public Property CopyList As List(Of DataStatePair)

    ''' <summary>
    ''' Records grouped by object type, then by record ID. GetCopyList scans it to find records that
    ''' belong to copied categories, and CopyRecord adds each new record to the group of its type.
    ''' </summary>
    Public Property RecordData As Dictionary(Of FenviNor.ClkPackage.ObjectType, Dictionary(Of Integer, CvdvRecord))

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        ' A null container is allowed; the component is then simply not added to any container.
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary> 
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

    ''' <summary> 
    ''' Required method for Designer support - do not modify 
    ''' the contents of this method with the code editor.
    ''' </summary> 
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Protected Overridable Sub OnDataCopied(ByVal e As DataStateChangedEventArgs)
        RaiseEvent DataCopied(Me, e)
    End Sub

    ''' <summary>
    ''' Creates a single category titled "New Category" under destinationCategory, outside the Run
    ''' procedure. No bookkeeping dictionary is passed, so nothing is recorded for a copy list. On
    ''' any failure ProcedureAborted is raised and the function returns Nothing.
    ''' </summary>
    Public Function CreateNewCategoryWithin(ByVal destinationCategory As CvCategory) As FenviNor.CvCategory
        Try
            ' CreateNewCategory writes through dbConn, so the writer has to exist before that
            ' call.
            dbConn = New LibraryDataWriter

            Dim srcCat As New FenviNor.CvCategory
            srcCat.Title = "New Category"

            Return CreateNewCategory(srcCat, destinationCategory, Nothing)
        Catch ex As Exception
            OnProcedureAborted(New FenviNor.CvEventArgs With {.Exception = ex})
        Finally
            If Not (dbConn Is Nothing) Then dbConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sequence: raise the started event, open the writer, build the copy list (which already
    ''' creates all category copies in the database), then copy each record. Any exception stops the
    ''' remaining records, raises ProcedureAborted and skips ProcedureFinished.
    ''' </summary>
    Protected Overrides Sub Run()
        Dim displayer As IProgressDisplayer = Nothing
        Try
            OnProcedureStarted(EventArgs.Empty)

            displayer = GetDisplayer(Of IProgressDisplayer)()

            displayer.Message = "Copying ElvaRia data..."
            displayer.Progress = 0

            ' Displayer and RecordData are attached before GetCopyList because category copying
            ' during list preparation already goes through this writer.
            dbConn = New LibraryDataWriter
            dbConn.Displayer = displayer
            dbConn.RecordData = RecordData

            displayer.Message = "Preparing copy list..."
            Dim itemsToCopy As List(Of DataStatePair) = GetCopyList()

            Dim copyItemCounter As Integer = 0
            ' GetCopyList returns only CvdvRecord sources, so this type test just guards the cast
            ' below.
            For Each entry As DataStatePair In itemsToCopy
                If TypeOf entry.Source Is Global.MellaLix.DataManagement.CvdvRecord Then
                    Dim record As Global.MellaLix.DataManagement.CvdvRecord = entry.Source
                    displayer.Message = String.Format("Copying {0}... ({1}/{2})", record.Title, copyItemCounter + 1, itemsToCopy.Count)

                    CopyRecord(record, entry.Destination)

                    copyItemCounter += 1
                    displayer.Message = String.Format("{0} copied.", record.Title)
                    ' Example: after the 3rd of 8 records, 3 * 100 / 8 gives 37.5 before it is
                    ' stored in Progress, because / is floating division in VB.
                    displayer.Progress = copyItemCounter * 100 / itemsToCopy.Count
                End If
            Next

            displayer.Message = "All data are copied."
            displayer.Progress = 100

            OnProcedureFinished(EventArgs.Empty)
        Catch ex As Exception
            OnProcedureAborted(New FenviNor.CvEventArgs With {.Exception = ex})
        Finally
            If Not (dbConn Is Nothing) Then dbConn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the record work list in three passes over a dictionary keyed by source object, whose
    ''' values are target categories. Pass one copies each listed category tree immediately, pass
    ''' two adds explicitly listed records, and pass three keeps only the record keys. A record
    ''' already mapped by a copied category keeps that new category, even if CopyList also lists it
    ''' with another destination. A category listed twice, or already reached as a child of an
    ''' earlier one, is copied only once.
    ''' </summary>
    Private Function GetCopyList() As List(Of DataStatePair)
        Dim copyListWithIndex As New Dictionary(Of Object, FenviNor.CvCategory)

        For Each pair As DataStatePair In CopyList
            If TypeOf pair.Source Is FenviNor.CvCategory AndAlso _
               Not copyListWithIndex.ContainsKey(pair.Source) Then
                Dim sourceCategory As FenviNor.CvCategory = pair.Source
                CopyCategory(sourceCategory, pair.Destination, copyListWithIndex)
            End If
        Next

        For Each pair As DataStatePair In CopyList
            If TypeOf pair.Source Is CvdvRecord AndAlso _
               Not copyListWithIndex.ContainsKey(pair.Source) Then
                ' The value is the listed destination category itself, since an individually
                ' listed record is copied straight into it.
                copyListWithIndex.Add(pair.Source, pair.Destination)
            End If
        Next

        Dim result As New List(Of DataStatePair)

        ' Source categories were stored as keys too. Only CvdvRecord keys are kept, so categories
        ' never reach the record loop in Run.
        For Each pair As KeyValuePair(Of Object, FenviNor.CvCategory) In copyListWithIndex
            If TypeOf pair.Key Is CvdvRecord Then
                result.Add(New DataStatePair With {.Source = pair.Key, .Destination = pair.Value})
            End If
        Next
        Return result
    End Function


    ''' <summary>
    ''' Copies one category row through dbConn and throws if the writer returns Nothing. When a
    ''' dictionary is given, the source category is recorded, mapped to its parent destination, so
    ''' GetCopyList and CopyCategory do not copy it again. DataCopied is raised after this
    ''' bookkeeping.
    ''' </summary>
    Private Function CreateNewCategory(ByVal sourceCategory As FenviNor.CvCategory, _
                                       ByVal destinationCategory As FenviNor.CvCategory, _
                                       ByVal copyListWithIndex As Dictionary(Of Object, FenviNor.CvCategory)) As FenviNor.CvCategory
        Dim newCat As FenviNor.CvCategory = Nothing

        newCat = dbConn.CopyCategory(sourceCategory, destinationCategory)

        If newCat Is Nothing Then
            Throw New Exception(String.Format("Cannot copy category {0}.", sourceCategory.Title))
        End If

        Dim evtArgs As New DataStateChangedEventArgs With {.Data = newCat, .Source = sourceCategory, .Destination = destinationCategory}
        If Not (copyListWithIndex Is Nothing) AndAlso _
           Not copyListWithIndex.ContainsKey(sourceCategory) Then
            copyListWithIndex.Add(sourceCategory, destinationCategory)
        End If
        OnDataCopied(evtArgs)

        Return newCat
    End Function

    ''' <summary>
    ''' Depth-first copy of a category tree. Each level first creates the new category, then maps
    ''' every record whose Category.ID equals the source ID, across all object types in RecordData,
    ''' to the new category, then recurses into the children with the new category as their parent.
    ''' Example: copying A, which has child B, into D creates A' under D and maps A's records to A';
    ''' it then creates B' under A' and maps B's records to B'.
    ''' </summary>
    Private Function CopyCategory(ByVal sourceCategory As FenviNor.CvCategory, _
                                  ByVal destinationCategory As FenviNor.CvCategory, _
                                  ByVal copyListWithIndex As Dictionary(Of Object, FenviNor.CvCategory)) As FenviNor.CvCategory
        Dim displayer As IProgressDisplayer = GetDisplayer(Of IProgressDisplayer)()
        Dim newCategory As FenviNor.CvCategory = Nothing

        displayer.Message = String.Format("Preparing category {0}...", sourceCategory.Title)

        newCategory = CreateNewCategory(sourceCategory, destinationCategory, copyListWithIndex)

        ' add records associated with the copied category into the copy list to match the list
        ' used in client applications
        For Each entry As KeyValuePair(Of FenviNor.ClkPackage.ObjectType, Dictionary(Of Integer, CvdvRecord)) In RecordData
            For Each recEntry As KeyValuePair(Of Integer, CvdvRecord) In entry.Value
                Dim record As CvdvRecord = recEntry.Value
                ' Records with no category are skipped; a record that is already mapped keeps its
                ' first target.
                If Not (record.Category Is Nothing) AndAlso _
                   record.Category.ID = sourceCategory.ID AndAlso _
                   Not copyListWithIndex.ContainsKey(record) Then
                    copyListWithIndex.Add(record, newCategory)
                End If
            Next
        Next
        displayer.Message = String.Format("Category {0} prepared.", newCategory.Title)

        If Not (sourceCategory.Children Is Nothing) Then
            For Each childCat As FenviNor.CvCategory In sourceCategory.Children
                ' Children already in the dictionary were copied earlier, for example when listed
                ' in CopyList before this parent, so they are not copied twice.
                If Not copyListWithIndex.ContainsKey(childCat) Then
                    CopyCategory(childCat, newCategory, copyListWithIndex)
                End If
            Next
        End If

        Return newCategory
    End Function

    ''' <summary>
    ''' Works in two stages. CopyRecordMetaData inserts the new row and returns its ID, then
    ''' CopyRecordPhysicalData copies files from the old record's paths to the new one's. An ID of 0
    ''' or less counts as a failed insert and aborts the whole run through Run's handler.
    ''' </summary>
    Private Function CopyRecord(ByVal record As Global.MellaLix.DataManagement.CvdvRecord, _
                                ByVal category As FenviNor.CvCategory) As Global.MellaLix.DataManagement.CvdvRecord
        Dim newRecord As Global.MellaLix.DataManagement.CvdvRecord = Nothing

        newRecord = CopyRecordMetaData(record.ID, category)
        If newRecord Is Nothing OrElse newRecord.ID <= 0 Then
            Throw New Exception(String.Format("Unable to copy {0}", record.Title))
        End If

        CopyRecordPhysicalData(record.ID, newRecord.ID)

        ' Groups are never created here, so a record whose type has no existing group is not
        ' added.
        If RecordData.ContainsKey(newRecord.ObjectType) AndAlso Not RecordData(newRecord.ObjectType).ContainsKey(newRecord.ID) Then
            RecordData(newRecord.ObjectType).Add(newRecord.ID, newRecord)
        End If

        ' Source is the old record's category rather than a category taken from CopyList.
        OnDataCopied(New DataStateChangedEventArgs With {.Data = newRecord, .Source = record.Category, .Destination = category})
    End Function

    ''' <summary>
    ''' Picks the attached-file collection that matches the package type, so the source and copy
    ''' lists line up by index. Types not listed here yield an empty list, and
    ''' CopyRecordChapterFiles then copies nothing for them.
    ''' </summary>
    Private Function GetRecordChapterList(ByVal clkPkg As FenviNor.ClkPackage) As List(Of FenviNor.ClkPackage.AttachedFile)
        Dim list As List(Of FenviNor.ClkPackage.AttachedFile) = Nothing
        If clkPkg.Package_Type = FenviNor.ClkPackage.ObjectType.Audio Then
            list = New List(Of FenviNor.ClkPackage.AttachedFile)(clkPkg.Audios.Cast(Of FenviNor.ClkPackage.AttachedFile))
        ElseIf clkPkg.Package_Type = FenviNor.ClkPackage.ObjectType.Image Then
            list = New List(Of FenviNor.ClkPackage.AttachedFile)(clkPkg.Images.Cast(Of FenviNor.ClkPackage.AttachedFile))
        ElseIf clkPkg.Package_Type = FenviNor.ClkPackage.ObjectType.LearningObject Then
            list = New List(Of FenviNor.ClkPackage.AttachedFile)(clkPkg.LearningObjects.Cast(Of FenviNor.ClkPackage.AttachedFile))
        ElseIf clkPkg.Package_Type = FenviNor.ClkPackage.ObjectType.Podcast Then
            list = New List(Of FenviNor.ClkPackage.AttachedFile)(clkPkg.PodcastEpisodes.Cast(Of FenviNor.ClkPackage.AttachedFile))
        ElseIf clkPkg.Package_Type = FenviNor.ClkPackage.ObjectType.Video Then
            list = New List(Of FenviNor.ClkPackage.AttachedFile)(clkPkg.Chapters.Cast(Of FenviNor.ClkPackage.AttachedFile))
        Else
            list = New List(Of FenviNor.ClkPackage.AttachedFile)
        End If

        Return list
    End Function

    ''' <summary>
    ''' Copies the Resources collection into a list so items can be paired by index.
    ''' </summary>
    Private Function GetRecordResourceList(ByVal clkPkg As FenviNor.ClkPackage) As List(Of FenviNor.ClkPackage.Resource)
        Dim list As New List(Of FenviNor.ClkPackage.Resource)
        For Each resFile As FenviNor.ClkPackage.Resource In clkPkg.Resources
            list.Add(resFile)
        Next
        Return list
    End Function

    ''' <summary>
    ''' Reads the source record into a package, turns it into a new record and inserts it under
    ''' category. ID is set to 0 and the home links are cleared before AddRecordToLibrary.
    ''' Afterwards clkPkg.ID is read as the new record's ID, which CopyRecord then checks.
    ''' </summary>
    Private Function CopyRecordMetaData(ByVal sourceRecordId As Integer, _
                                        ByVal category As FenviNor.CvCategory) As Global.MellaLix.DataManagement.CvdvRecord
        Dim displayer As IProgressDisplayer = GetDisplayer(Of IProgressDisplayer)()
        Dim newRecord As Global.MellaLix.DataManagement.CvdvRecord = Nothing
        Using clkPkg As New FenviNor.ClkPackage
            displayer.Message = String.Format("Reading source meta data... (ID: {0})", sourceRecordId)
            clkPkg.ReadLibraryRecord(False, sourceRecordId, databaseFilePath, dataDirPath)
            ' The licence flag is read before the package is altered, so licence details can be
            ' written for the new ID after the insert.
            Dim hasLicense As Boolean = clkPkg.LicensedByElvaRia
            clkPkg.ID = 0
            clkPkg.HomeDirectLink = String.Empty
            clkPkg.HomeHtmlLink = String.Empty
            ' Synchronized records become Imported copies; all others become Private.
            If clkPkg.Synchronized Then
                clkPkg.HomeStatus = FenviNor.ClkPackage.HomeStatusValue.Imported
            Else
                clkPkg.HomeStatus = FenviNor.ClkPackage.HomeStatusValue.Private
            End If
            ' The copy takes the permissions of its destination category, not those of the source.
            clkPkg.PermissionValue = category.PermissionValue
            displayer.Message = String.Format("Copying source meta data... (ID: {0})", sourceRecordId)
            Using cvdbWriter As New FenviNor.CvdbWriter(databaseFilePath)
                cvdbWriter.BinaryDataPath = dataDirPath
                cvdbWriter.AddRecordToLibrary(category.ID, clkPkg)
                If hasLicense Then
                    cvdbWriter.UpdateElvaRiaLicenseDetails(clkPkg.ID)
                End If
            End Using
            newRecord = New Global.MellaLix.DataManagement.CvdvRecord With {.Category = category, .GlobalID = clkPkg.GlobalID, .ID = clkPkg.ID, .ItemCode = clkPkg.Identifier, .ObjectType = clkPkg.Package_Type, .Title = clkPkg.Title}
            ' Only the cover's file extension is kept on the in-memory record; the file itself is
            ' copied later by CopyRecordCoverImageFile.
            If Not (clkPkg.CoverImage Is Nothing) AndAlso Not String.IsNullOrEmpty(clkPkg.CoverImage.Path) Then
                newRecord.CoverImage = New Global.MellaLix.DataManagement.CvdvAttachedFile With {.FileExtension = IO.Path.GetExtension(clkPkg.CoverImage.Path), .Parent = newRecord}
            End If
        End Using
        Return newRecord
    End Function

    ''' <summary>
    ''' Overwrites the new record's cover file with the source file. This is skipped unless both
    ''' packages have a cover with a non-empty path.
    ''' </summary>
    Private Sub CopyRecordCoverImageFile(ByVal sourceClkPkg As FenviNor.ClkPackage, ByVal destinationClkPkg As FenviNor.ClkPackage)
        Dim displayer As IProgressDisplayer = GetDisplayer(Of IProgressDisplayer)()
        displayer.Message = String.Format("Copying cover image {0}...", sourceClkPkg.Title)
        If Not (destinationClkPkg.CoverImage Is Nothing) AndAlso _
           Not String.IsNullOrEmpty(destinationClkPkg.CoverImage.Path) AndAlso _
           Not (sourceClkPkg.CoverImage Is Nothing) AndAlso _
           Not String.IsNullOrEmpty(sourceClkPkg.CoverImage.Path) Then
            IO.File.Copy(sourceClkPkg.CoverImage.Path, destinationClkPkg.CoverImage.Path, True)
        End If
    End Sub

    ''' <summary>
    ''' Pairs source and copy chapters by list position, so it expects the metadata copy to give the
    ''' new record the same files in the same order. A missing source file is skipped without error,
    ''' and existing target files are overwritten.
    ''' </summary>
    Private Sub CopyRecordChapterFiles(ByVal sourceClkPkg As FenviNor.ClkPackage, ByVal destinationClkPkg As FenviNor.ClkPackage)
        Dim displayer As IProgressDisplayer = GetDisplayer(Of IProgressDisplayer)()
        displayer.Message = String.Format("Copying chapter {0}...", sourceClkPkg.Title)
        Dim srcChapterList As List(Of FenviNor.ClkPackage.AttachedFile) = GetRecordChapterList(sourceClkPkg)
        Dim desChapterList As List(Of FenviNor.ClkPackage.AttachedFile) = GetRecordChapterList(destinationClkPkg)

        For chapIndex As Integer = 0 To srcChapterList.Count - 1
            Dim scrChapter As FenviNor.ClkPackage.AttachedFile = srcChapterList(chapIndex)
            Dim desChapter As FenviNor.ClkPackage.AttachedFile = desChapterList(chapIndex)
            displayer.Message = String.Format("Copying chapter {0}... ({1}/{2})", scrChapter.Title, chapIndex + 1, srcChapterList.Count)
            If IO.File.Exists(scrChapter.Path) Then IO.File.Copy(scrChapter.Path, desChapter.Path, True)

            ' Video chapters also carry a subtitle file, which is copied when the source subtitle
            ' exists.
            If TypeOf scrChapter Is FenviNor.ClkPackage.Chapter Then
                Dim scrVideoChapter As FenviNor.ClkPackage.Chapter = scrChapter
                Dim desVideoChapter As FenviNor.ClkPackage.Chapter = desChapter
                If Not (scrVideoChapter.SubtitleFile Is Nothing) AndAlso _
                    Not String.IsNullOrEmpty(scrVideoChapter.SubtitleFile.Path) AndAlso _
                    IO.File.Exists(scrVideoChapter.SubtitleFile.Path) Then
                    IO.File.Copy(scrVideoChapter.SubtitleFile.Path, desVideoChapter.SubtitleFile.Path, True)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Uses the same positional pairing as the chapter files, here for the package's resources;
    ''' missing source files are skipped.
    ''' </summary>
    Private Sub CopyRecordResourceFiles(ByVal sourceClkPkg As FenviNor.ClkPackage, ByVal destinationClkPkg As FenviNor.ClkPackage)
        Dim displayer As IProgressDisplayer = GetDisplayer(Of IProgressDisplayer)()
        displayer.Message = String.Format("Copying resource {0}...", sourceClkPkg.Title)
        Dim srcResourceList As List(Of FenviNor.ClkPackage.Resource) = GetRecordResourceList(sourceClkPkg)
        Dim desResourceList As List(Of FenviNor.ClkPackage.Resource) = GetRecordResourceList(destinationClkPkg)
        For resIndex As Integer = 0 To srcResourceList.Count - 1
            Dim srcRes As FenviNor.ClkPackage.AttachedFile = srcResourceList(resIndex)
            Dim desRes As FenviNor.ClkPackage.AttachedFile = desResourceList(resIndex)
            displayer.Message = String.Format("Copying resource {0}... ({1}/{2})", srcRes.Title, resIndex + 1, srcResourceList.Count)
            If IO.File.Exists(srcRes.Path) Then
                IO.File.Copy(srcRes.Path, desRes.Path, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads both the source record and the newly inserted record from the database, so each
    ''' package has its own file paths, then copies the cover, chapters and resources in that order.
    ''' Both packages are disposed in Finally even when a copy fails, and the exception is passed up
    ''' to CopyRecord's caller.
    ''' </summary>
    Private Sub CopyRecordPhysicalData(ByVal sourceRecordId As Integer, ByVal newRecordId As Integer)
        Dim displayer As IProgressDisplayer = GetDisplayer(Of IProgressDisplayer)()
        Dim srcClkPkg As FenviNor.ClkPackage = Nothing
        Dim newClkPkg As FenviNor.ClkPackage = Nothing

        Try
            displayer.Message = String.Format("Copying record files (ID: {0})...", sourceRecordId)

            '-----------------------------------------------------------------------------------
            ' Create the source clkPkg and new clkPkg object
            srcClkPkg = New FenviNor.ClkPackage
            srcClkPkg.ReadLibraryRecord(False, sourceRecordId, databaseFilePath, dataDirPath)

            newClkPkg = New FenviNor.ClkPackage
            ' The new record must already exist in the database, which is why CopyRecordMetaData
            ' runs first.
            newClkPkg.ReadLibraryRecord(False, newRecordId, databaseFilePath, dataDirPath)

            '-------------------------------------------------------------
            ' Copy Cover Image file
            displayer.Message = String.Format("Copying record files {0}...", srcClkPkg.Title)

            CopyRecordCoverImageFile(srcClkPkg, newClkPkg)
            CopyRecordChapterFiles(srcClkPkg, newClkPkg)
            CopyRecordResourceFiles(srcClkPkg, newClkPkg)

            displayer.Message = String.Format("Record files copied {0}...", srcClkPkg.Title)
        Catch ex As Exception
            Throw ex
        Finally
            If Not (newClkPkg Is Nothing) Then newClkPkg.Dispose()
            If Not (srcClkPkg Is Nothing) Then srcClkPkg.Dispose()
        End Try
    End Sub
End Class
End Namespace

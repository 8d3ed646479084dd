' Loads the library's category list and its records grouped by object type as a procedure, showing
' progress messages and raising started, finished or aborted events. Run fills CategoryData
' itself, while RecordData is passed to the reader exactly as the caller set it.
Imports MellaLix.DataManagement
Imports FenviNor

Namespace DataOrganization
Friend Class DataLoader
    Inherits ProcedureControllerBase

    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Private databaseFilePath As String = LibraryMain.LibraryDatabasePath

    Public Property CategoryData As Dictionary(Of Integer, FenviNor.CvCategory)
    Public Property RecordData As Dictionary(Of FenviNor.ClkPackage.ObjectType, Dictionary(Of Integer, CvdvRecord))

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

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

    Protected Overrides Sub Run()
        Dim displayer As IProgressDisplayer = Nothing
        Try
            OnProcedureStarted(EventArgs.Empty)
            displayer = GetDisplayer(Of IProgressDisplayer)()

            ' The reader is disposed before the final message, even when loading fails.
            Using dbConn As New LibraryDataReader
                displayer.Message = "Loading ElvaRia category data..."
                CategoryData = dbConn.GetLibraryCategoryList(Of FenviNor.CvCategory)()

                displayer.Message = "Loading ElvaRia record data..."
                ' Categories are loaded first because the record load takes CategoryData as input.
                dbConn.LoadRecordListInTypeGroup(CategoryData, RecordData)
            End Using

            displayer.Message = "ElvaRia data retrieved."
            OnProcedureFinished(EventArgs.Empty)
        Catch ex As Exception
            ' Failures are reported through ProcedureAborted and not rethrown, so CategoryData may
            ' keep the value it had before the failure.
            OnProcedureAborted(New FenviNor.CvEventArgs With {.Exception = ex})
        End Try
    End Sub
End Class
End Namespace

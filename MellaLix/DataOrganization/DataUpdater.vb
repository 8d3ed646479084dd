' Renames categories and records in the library database and reports each successful rename
' through DataUpdated. DataStatePair, defined alongside, is the source-and-destination entry that
' DataMover consumes. Each rename opens its own LibraryDataWriter for that one call and disposes
' it before returning.
Imports FenviNor
Imports System.Data.OleDb

Namespace DataOrganization
    Class DataUpdater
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

        Private _UpdateList As List(Of DataStatePair)
        Public Property UpdateList() As List(Of DataStatePair)
            Get
                Return _UpdateList
            End Get
            Set(ByVal value As List(Of DataStatePair))
                _UpdateList = value
            End Set
        End Property

        ''' <summary>
        ''' Raised only after the writer reports at least one updated row; a rename moves nothing,
        ''' so Source and Destination are the same.
        ''' </summary>
        Public Event DataUpdated As EventHandler(Of DataStateChangedEventArgs)
        Protected Overridable Sub OnDataUpdated(ByVal e As DataStateChangedEventArgs)
            RaiseEvent DataUpdated(Me, e)
        End Sub

        ''' <summary>
        ''' Returns False without raising the event when the writer gets a Nothing argument or
        ''' updates no row; on success the writer has already set the new title on the object.
        ''' </summary>
        Public Function UpdateCategoryTitle(ByVal category As CvCategory, ByVal newTitle As String) As Boolean
            Using dbConn As New LibraryDataWriter
                If dbConn.UpdateCategoryTitle(category, newTitle) Then
                    Dim stateArgs As New DataStateChangedEventArgs
                    stateArgs.Data = category
                    stateArgs.Source = category
                    stateArgs.Destination = category
                    OnDataUpdated(stateArgs)
                    Return True
                End If
            End Using
            Return False
        End Function

        Public Function UpdateRecordTitle(ByVal record As Global.MellaLix.DataManagement.CvdvRecord, ByVal newTitle As String) As Boolean
            Using dbConn As New LibraryDataWriter
                If dbConn.UpdateRecordTitle(record, newTitle) Then
                    Dim stateArgs As New DataStateChangedEventArgs
                    stateArgs.Data = record
                    ' Both are the record's current category, since a rename leaves it in place.
                    stateArgs.Source = record.Category
                    stateArgs.Destination = record.Category

                    OnDataUpdated(stateArgs)
                    Return True
                End If
            End Using
            Return False
        End Function

    End Class

    ''' <summary>
    ''' Source holds either a CvCategory or a CvdvRecord, hence Object, and DataMover rejects any
    ''' other type. Destination is the category the source is to be placed under.
    ''' </summary>
    Class DataStatePair
        Private _Source As Object
        Public Property Source() As Object
            Get
                Return _Source
            End Get
            Set(ByVal value As Object)
                _Source = value
            End Set
        End Property

        Private _Destination As CvCategory
        Public Property Destination() As CvCategory
            Get
                Return _Destination
            End Get
            Set(ByVal value As CvCategory)
                _Destination = value
            End Set
        End Property

    End Class
End Namespace

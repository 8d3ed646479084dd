''' <summary>
''' The programme guide saved beside a recording (its "_EPG.xml"): a DataSet whose Program table
''' holds one row per show, times as text (seconds after the guide base, later ticks).
''' </summary>
<Serializable()>
Public Class EPG
    Inherits DataSet

    Public Sub New()
        MyBase.New("EPG")
        Tables.Add(New ProgramDataTable())
    End Sub

    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public ReadOnly Property Program As ProgramDataTable
        Get
            Return CType(Tables("Program"), ProgramDataTable)
        End Get
    End Property

    Public Class ProgramDataTable
        Inherits DataTable
        Implements IEnumerable

        Public Sub New()
            MyBase.New("Program")
            For Each name In {"Title", "Description", "DisplayText", "ParentalRatingDisplay", "StartTimeStamp", "StopTimeStamp"}
                Columns.Add(name, GetType(String))
            Next
        End Sub

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New ProgramRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(ProgramRow)
        End Function

        Protected Overrides Function CreateInstance() As DataTable
            Return New ProgramDataTable()
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Rows.GetEnumerator()
        End Function
    End Class

    Public Class ProgramRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Private Function GetText(name As String) As String
            Return If(IsNull(name), String.Empty, CStr(Me(name)))
        End Function

        Public Property Title As String
            Get
                Return GetText("Title")
            End Get
            Set(value As String)
                Me("Title") = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return GetText("Description")
            End Get
            Set(value As String)
                Me("Description") = value
            End Set
        End Property

        Public Property DisplayText As String
            Get
                Return GetText("DisplayText")
            End Get
            Set(value As String)
                Me("DisplayText") = value
            End Set
        End Property

        Public Property ParentalRatingDisplay As String
            Get
                Return GetText("ParentalRatingDisplay")
            End Get
            Set(value As String)
                Me("ParentalRatingDisplay") = value
            End Set
        End Property

        Public Property StartTimeStamp As String
            Get
                Return GetText("StartTimeStamp")
            End Get
            Set(value As String)
                Me("StartTimeStamp") = value
            End Set
        End Property

        Public Property StopTimeStamp As String
            Get
                Return GetText("StopTimeStamp")
            End Get
            Set(value As String)
                Me("StopTimeStamp") = value
            End Set
        End Property
    End Class
End Class

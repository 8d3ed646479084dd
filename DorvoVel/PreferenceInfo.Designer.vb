Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of the preference option tree: each option has an ID,
'''the ID of its parent option (none for a top-level option), a name and a description.
'''</summary>
<Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Xml.Serialization.XmlRootAttribute("PreferenceInfo")>  _
Partial Public Class PreferenceInfo
    Inherits Global.System.Data.DataSet

    Private tablePreferenceOption As PreferenceOptionDataTable

    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.DataSetName = "PreferenceInfo"
        Me.tablePreferenceOption = New PreferenceOptionDataTable()
        MyBase.Tables.Add(Me.tablePreferenceOption)
        Me.EndInit
    End Sub

    Public ReadOnly Property PreferenceOption() As PreferenceOptionDataTable
        Get
            Return Me.tablePreferenceOption
        End Get
    End Property

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    Partial Public Class PreferenceOptionDataTable
        Inherits Global.System.Data.TypedTableBase(Of PreferenceOptionRow)

        Public Sub New()
            MyBase.New
            Me.TableName = "PreferenceOption"
            Me.BeginInit
            Me.Columns.Add(New Global.System.Data.DataColumn("ID", GetType(String)))
            Me.Columns.Add(New Global.System.Data.DataColumn("ParentID", GetType(String)))
            Me.Columns.Add(New Global.System.Data.DataColumn("Name", GetType(String)))
            Me.Columns.Add(New Global.System.Data.DataColumn("Description", GetType(String)))
            Me.PrimaryKey = New Global.System.Data.DataColumn() {Me.Columns("ID")}
            Me.EndInit
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New PreferenceOptionRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(PreferenceOptionRow)
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New PreferenceOptionDataTable()
        End Function
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class PreferenceOptionRow
        Inherits Global.System.Data.DataRow

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property ID() As String
            Get
                Return CType(Me("ID"), String)
            End Get
            Set(ByVal value As String)
                Me("ID") = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return CType(Me("Name"), String)
            End Get
            Set(ByVal value As String)
                Me("Name") = value
            End Set
        End Property

        Public Property Description() As String
            Get
                If Me.IsNull("Description") Then Return String.Empty
                Return CType(Me("Description"), String)
            End Get
            Set(ByVal value As String)
                Me("Description") = value
            End Set
        End Property
    End Class
End Class

''' <summary>
''' Creates the CV_Versions table. The CREATE TABLE has no existence check, so this package must run
''' only on a database without that table.
''' </summary>
Class CVDBUpdatePackage2
    Implements ICVDBUpdatePackage

#Region " Private constants "

    Private Const TABLE_NAME As String = "CV_Versions"
    Private Const ID_COL_NAME As String = "ID"
    Private Const COMPONENT_COL_NAME As String = "Component"
    Private Const VERSION_COL_NAME As String = "Version"
    Private Const DATE_COL_NAME As String = "DateInstalled"
    Private Const DESCRIPTION_COL_NAME As String = "Description"

#End Region

#Region " Public functions "

    Public Sub Update(ByVal updater As CVDBUpdater) Implements ICVDBUpdatePackage.Update
        CreateVersionTable(updater)
    End Sub

#End Region

#Region " Private subroutines "

    ''' <summary>
    ''' This table can be used to store the version numbers of all 
    ''' ElvaRia Publisher components currently installed on the system
    ''' </summary>
    ''' <param name="updater"></param>
    ''' <remarks></remarks>
    Private Sub CreateVersionTable(ByVal updater As CVDBUpdater)
        Dim sql As String
        ' AUTOINCREMENT gives ID a Jet counter. The text columns are fixed-width CHAR: 128
        ' characters for Component and Version, 255 for Description.
        sql = String.Format("CREATE TABLE {0} ({1} AUTOINCREMENT PRIMARY KEY, {2} CHAR(128), {3} CHAR(128), {4} DATETIME, {5} CHAR(255));", _
        TABLE_NAME, ID_COL_NAME, COMPONENT_COL_NAME, VERSION_COL_NAME, DATE_COL_NAME, DESCRIPTION_COL_NAME)
        updater.ExecuteNoQuery(sql)
    End Sub

#End Region

End Class

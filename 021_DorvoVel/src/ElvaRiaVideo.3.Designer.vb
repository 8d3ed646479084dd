Partial Public Class ElvaRiaVideo
    Inherits Global.System.Data.DataSet
    
    Public Delegate Sub CV_TagMapsRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_TagMapsRowChangeEvent)
    
    Public Delegate Sub CV_AccessRatingsRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_AccessRatingsRowChangeEvent)
    
    Public Delegate Sub CV_AudioChaptersRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_AudioChaptersRowChangeEvent)
    
    Public Delegate Sub CV_CategoriesRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_CategoriesRowChangeEvent)
    
    Public Delegate Sub CV_ImageFilesRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_ImageFilesRowChangeEvent)
    
    Public Delegate Sub CV_ResourcesRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_ResourcesRowChangeEvent)
    
    Public Delegate Sub CV_SeriesRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_SeriesRowChangeEvent)
    
    Public Delegate Sub CV_TagsRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_TagsRowChangeEvent)
    
    Public Delegate Sub CV_VideoChaptersRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_VideoChaptersRowChangeEvent)
    
    Public Delegate Sub CV_VideosRowChangeEventHandler(ByVal sender As Object, ByVal e As CV_VideosRowChangeEvent)
    
    Public Delegate Sub DriveRowChangeEventHandler(ByVal sender As Object, ByVal e As DriveRowChangeEvent)
    
    Public Delegate Sub ResourcesRowChangeEventHandler(ByVal sender As Object, ByVal e As ResourcesRowChangeEvent)
    
    Public Delegate Sub TagsRowChangeEventHandler(ByVal sender As Object, ByVal e As TagsRowChangeEvent)
    
    Public Delegate Sub VideoChapterSubtitlesRowChangeEventHandler(ByVal sender As Object, ByVal e As VideoChapterSubtitlesRowChangeEvent)
    
    Public Delegate Sub VideoChaptersRowChangeEventHandler(ByVal sender As Object, ByVal e As VideoChaptersRowChangeEvent)
    
    Public Delegate Sub VideoDetailsRowChangeEventHandler(ByVal sender As Object, ByVal e As VideoDetailsRowChangeEvent)
    
    Partial Public Class CV_TagMapsRow
        Inherits Global.System.Data.DataRow
        
        Private tableCV_TagMaps As CV_TagMapsDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property CV_VideosRow() As CV_VideosRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("CV_VideosCV_TagMaps")),CV_VideosRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("CV_VideosCV_TagMaps"))
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property CV_TagsRow() As CV_TagsRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("CV_TagsCV_TagMaps")),CV_TagsRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("CV_TagsCV_TagMaps"))
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsTagIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_TagMaps.TagIDColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetTagIDNull()
            Me(Me.tableCV_TagMaps.TagIDColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsVideoIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_TagMaps.VideoIDColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetVideoIDNull()
            Me(Me.tableCV_TagMaps.VideoIDColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.Diagnostics.DebuggerStepThrough()>  _
    Public Class CV_TagMapsRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As CV_TagMapsRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New(ByVal row As CV_TagMapsRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Row() As CV_TagMapsRow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
End Class

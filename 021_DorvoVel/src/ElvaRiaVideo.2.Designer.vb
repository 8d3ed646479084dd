Option Strict Off
Option Explicit On

Partial Public Class ElvaRiaVideo
    Inherits Global.System.Data.DataSet
    
    Partial Public Class CV_VideosDataTable
        Inherits Global.System.Data.DataTable
        Implements Global.System.Collections.IEnumerable
        
        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnCategoryID = New Global.System.Data.DataColumn("CategoryID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCategoryID)
            Me.columnVideoTitle = New Global.System.Data.DataColumn("VideoTitle", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVideoTitle)
            Me.columnCoverImageFile = New Global.System.Data.DataColumn("CoverImageFile", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCoverImageFile)
            Me.columnDuration = New Global.System.Data.DataColumn("Duration", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDuration)
            Me.columnProdYear = New Global.System.Data.DataColumn("ProdYear", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnProdYear)
            Me.columnProducer = New Global.System.Data.DataColumn("Producer", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnProducer)
            Me.columnItemCode = New Global.System.Data.DataColumn("ItemCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnItemCode)
            Me.columnDistributor = New Global.System.Data.DataColumn("Distributor", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDistributor)
            Me.columnDescription = New Global.System.Data.DataColumn("Description", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDescription)
            Me.columnExists = New Global.System.Data.DataColumn("Exists", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnExists)
            Me.columnGradeLevel = New Global.System.Data.DataColumn("GradeLevel", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnGradeLevel)
            Me.columnLocationRef = New Global.System.Data.DataColumn("LocationRef", GetType(Long), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLocationRef)
            Me.columnLicenseKey = New Global.System.Data.DataColumn("LicenseKey", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLicenseKey)
            Me.column_Protected = New Global.System.Data.DataColumn("Protected", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.column_Protected)
            Me.columnProtectedKey = New Global.System.Data.DataColumn("ProtectedKey", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnProtectedKey)
            Me.columnAttributes = New Global.System.Data.DataColumn("Attributes", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAttributes)
            Me.columnObjectTypeID = New Global.System.Data.DataColumn("ObjectTypeID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnObjectTypeID)
            Me.columnPublisher = New Global.System.Data.DataColumn("Publisher", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPublisher)
            Me.columnSource = New Global.System.Data.DataColumn("Source", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSource)
            Me.columnIntendedAudienceValue = New Global.System.Data.DataColumn("IntendedAudienceValue", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIntendedAudienceValue)
            Me.columnAudienceRatingID = New Global.System.Data.DataColumn("AudienceRatingID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAudienceRatingID)
            Me.columnPermissionValue = New Global.System.Data.DataColumn("PermissionValue", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPermissionValue)
            Me.columnSourceURL = New Global.System.Data.DataColumn("SourceURL", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSourceURL)
            Me.columnCopyrightNotice = New Global.System.Data.DataColumn("CopyrightNotice", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCopyrightNotice)
            Me.columnGlobalID = New Global.System.Data.DataColumn("GlobalID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnGlobalID)
            Me.columnExportable = New Global.System.Data.DataColumn("Exportable", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnExportable)
            Me.columnHomeURL = New Global.System.Data.DataColumn("HomeURL", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHomeURL)
            Me.columnHomeEmbeddedLink = New Global.System.Data.DataColumn("HomeEmbeddedLink", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHomeEmbeddedLink)
            Me.columnHomeID = New Global.System.Data.DataColumn("HomeID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHomeID)
            Me.columnHomeStatus = New Global.System.Data.DataColumn("HomeStatus", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHomeStatus)
            Me.columnBroadcastDateTime = New Global.System.Data.DataColumn("BroadcastDateTime", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBroadcastDateTime)
            Me.columnSeriesID = New Global.System.Data.DataColumn("SeriesID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSeriesID)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("CV_Videos_Primary_Key", New Global.System.Data.DataColumn() {Me.columnID}, true))
            Me.columnID.AutoIncrement = true
            Me.columnID.AllowDBNull = false
            Me.columnID.Unique = true
            Me.columnExists.DefaultValue = CType(0,Integer)
            Me.columnSeriesID.DefaultValue = CType(0,Integer)
        End Sub
        
        Public Function NewCV_VideosRow() As CV_VideosRow
            Return CType(Me.NewRow,CV_VideosRow)
        End Function
        
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New CV_VideosRow(builder)
        End Function
        
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(CV_VideosRow)
        End Function
        
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent CV_VideosRowChanged(Me, New CV_VideosRowChangeEvent(CType(e.Row,CV_VideosRow), e.Action))
        End Sub
        
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent CV_VideosRowChanging(Me, New CV_VideosRowChangeEvent(CType(e.Row,CV_VideosRow), e.Action))
        End Sub
        
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent CV_VideosRowDeleted(Me, New CV_VideosRowChangeEvent(CType(e.Row,CV_VideosRow), e.Action))
        End Sub
        
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent CV_VideosRowDeleting(Me, New CV_VideosRowChangeEvent(CType(e.Row,CV_VideosRow), e.Action))
        End Sub
        
        Public Sub RemoveCV_VideosRow(ByVal row As CV_VideosRow)
            Me.Rows.Remove(row)
        End Sub
        
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <Global.System.Diagnostics.DebuggerStepThrough()>  _
    Partial Public Class CV_VideosRow
        Inherits Global.System.Data.DataRow
        
        Private tableCV_Videos As CV_VideosDataTable
        
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableCV_Videos = CType(Me.Table,CV_VideosDataTable)
        End Sub
        
        Public Property ID As Integer
            Get
                Return CType(Me(Me.tableCV_Videos.IDColumn),Integer)
            End Get
            Set
                Me(Me.tableCV_Videos.IDColumn) = value
            End Set
        End Property
        
        Public Property CategoryID As Integer
            Get
                If Me.IsCategoryIDNull Then
                    Return -1
                Else
                    Return CType(Me(Me.tableCV_Videos.CategoryIDColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.CategoryIDColumn) = value
            End Set
        End Property
        
        Public Property VideoTitle As String
            Get
                If Me.IsVideoTitleNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.VideoTitleColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.VideoTitleColumn) = value
            End Set
        End Property
        
        Public Property CoverImageFile As String
            Get
                If Me.IsCoverImageFileNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.CoverImageFileColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.CoverImageFileColumn) = value
            End Set
        End Property
        
        Public Property Duration As String
            Get
                Try 
                    Return CType(Me(Me.tableCV_Videos.DurationColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Videos.DurationColumn) = value
            End Set
        End Property
        
        Public Property ProdYear As String
            Get
                If Me.IsProdYearNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.ProdYearColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.ProdYearColumn) = value
            End Set
        End Property
        
        Public Property Producer As String
            Get
                If Me.IsProducerNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.ProducerColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.ProducerColumn) = value
            End Set
        End Property
        
        Public Property ItemCode As String
            Get
                If Me.IsItemCodeNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.ItemCodeColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.ItemCodeColumn) = value
            End Set
        End Property
        
        Public Property Distributor As String
            Get
                If Me.IsDistributorNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.DistributorColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.DistributorColumn) = value
            End Set
        End Property
        
        Public Property Description As String
            Get
                If Me.IsDescriptionNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.DescriptionColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.DescriptionColumn) = value
            End Set
        End Property
        
        Public Property Exists As Integer
            Get
                If Me.IsExistsNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.ExistsColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.ExistsColumn) = value
            End Set
        End Property
        
        Public Property GradeLevel As String
            Get
                If Me.IsGradeLevelNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.GradeLevelColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.GradeLevelColumn) = value
            End Set
        End Property
        
        Public Property LocationRef As Long
            Get
                If Me.IsLocationRefNull Then
                    Return -1
                Else
                    Return CType(Me(Me.tableCV_Videos.LocationRefColumn),Long)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.LocationRefColumn) = value
            End Set
        End Property
        
        Public Property LicenseKey As String
            Get
                If Me.IsLicenseKeyNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.LicenseKeyColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.LicenseKeyColumn) = value
            End Set
        End Property
        
        Public Property _Protected As Integer
            Get
                If Me.Is_ProtectedNull Then
                    Return -1
                Else
                    Return CType(Me(Me.tableCV_Videos._ProtectedColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos._ProtectedColumn) = value
            End Set
        End Property
        
        Public Property ProtectedKey As String
            Get
                If Me.IsProtectedKeyNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.ProtectedKeyColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.ProtectedKeyColumn) = value
            End Set
        End Property
        
        Public Property Attributes As Integer
            Get
                If Me.IsAttributesNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.AttributesColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.AttributesColumn) = value
            End Set
        End Property
        
        Public Property ObjectTypeID As Integer
            Get
                If Me.IsObjectTypeIDNull Then
                    Return -1
                Else
                    Return CType(Me(Me.tableCV_Videos.ObjectTypeIDColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.ObjectTypeIDColumn) = value
            End Set
        End Property
        
        Public Property Publisher As String
            Get
                If Me.IsPublisherNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.PublisherColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.PublisherColumn) = value
            End Set
        End Property
        
        Public Property Source As String
            Get
                If Me.IsSourceNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.SourceColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.SourceColumn) = value
            End Set
        End Property
        
        Public Property IntendedAudienceValue As Integer
            Get
                If Me.IsIntendedAudienceValueNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.IntendedAudienceValueColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.IntendedAudienceValueColumn) = value
            End Set
        End Property
        
        Public Property AudienceRatingID As Integer
            Get
                If Me.IsAudienceRatingIDNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.AudienceRatingIDColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.AudienceRatingIDColumn) = value
            End Set
        End Property
        
        Public Property PermissionValue As Integer
            Get
                If Me.IsPermissionValueNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.PermissionValueColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.PermissionValueColumn) = value
            End Set
        End Property
        
        Public Property SourceURL As String
            Get
                If Me.IsSourceURLNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.SourceURLColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.SourceURLColumn) = value
            End Set
        End Property
        
        Public Property CopyrightNotice As String
            Get
                If Me.IsCopyrightNoticeNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.CopyrightNoticeColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.CopyrightNoticeColumn) = value
            End Set
        End Property
        
        Public Property GlobalID As Integer
            Get
                If Me.IsGlobalIDNull Then
                    Return -1
                Else
                    Return CType(Me(Me.tableCV_Videos.GlobalIDColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.GlobalIDColumn) = value
            End Set
        End Property
        
        Public Property Exportable As Integer
            Get
                If Me.IsExportableNull Then
                    Return 1
                Else
                    Return CType(Me(Me.tableCV_Videos.ExportableColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.ExportableColumn) = value
            End Set
        End Property
        
        Public Property HomeURL As String
            Get
                If Me.IsHomeURLNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.HomeURLColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.HomeURLColumn) = value
            End Set
        End Property
        
        Public Property HomeEmbeddedLink As String
            Get
                If Me.IsHomeEmbeddedLinkNull Then
                    Return ""
                Else
                    Return CType(Me(Me.tableCV_Videos.HomeEmbeddedLinkColumn),String)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.HomeEmbeddedLinkColumn) = value
            End Set
        End Property
        
        Public Property HomeID As Integer
            Get
                If Me.IsHomeIDNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.HomeIDColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.HomeIDColumn) = value
            End Set
        End Property
        
        Public Property HomeStatus As Integer
            Get
                If Me.IsHomeStatusNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.HomeStatusColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.HomeStatusColumn) = value
            End Set
        End Property
        
        Public Property BroadcastDateTime As Date
            Get
                Try 
                    Return CType(Me(Me.tableCV_Videos.BroadcastDateTimeColumn),Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableCV_Videos.BroadcastDateTimeColumn) = value
            End Set
        End Property
        
        Public Property SeriesID As Integer
            Get
                If Me.IsSeriesIDNull Then
                    Return 0
                Else
                    Return CType(Me(Me.tableCV_Videos.SeriesIDColumn),Integer)
                End If
            End Get
            Set
                Me(Me.tableCV_Videos.SeriesIDColumn) = value
            End Set
        End Property
        
        Public Property CV_CategoriesRow As CV_CategoriesRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("CV_CategoriesCV_Videos")),CV_CategoriesRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("CV_CategoriesCV_Videos"))
            End Set
        End Property
        
        Public Property CV_SeriesRow As CV_SeriesRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("CV_SeriesCV_Videos")),CV_SeriesRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("CV_SeriesCV_Videos"))
            End Set
        End Property
        
        Public Function IsCategoryIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.CategoryIDColumn)
        End Function
        
        Public Sub SetCategoryIDNull()
            Me(Me.tableCV_Videos.CategoryIDColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsVideoTitleNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.VideoTitleColumn)
        End Function
        
        Public Sub SetVideoTitleNull()
            Me(Me.tableCV_Videos.VideoTitleColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCoverImageFileNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.CoverImageFileColumn)
        End Function
        
        Public Sub SetCoverImageFileNull()
            Me(Me.tableCV_Videos.CoverImageFileColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsDurationNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.DurationColumn)
        End Function
        
        Public Sub SetDurationNull()
            Me(Me.tableCV_Videos.DurationColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsProdYearNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.ProdYearColumn)
        End Function
        
        Public Sub SetProdYearNull()
            Me(Me.tableCV_Videos.ProdYearColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsProducerNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.ProducerColumn)
        End Function
        
        Public Sub SetProducerNull()
            Me(Me.tableCV_Videos.ProducerColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsItemCodeNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.ItemCodeColumn)
        End Function
        
        Public Sub SetItemCodeNull()
            Me(Me.tableCV_Videos.ItemCodeColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsDistributorNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.DistributorColumn)
        End Function
        
        Public Sub SetDistributorNull()
            Me(Me.tableCV_Videos.DistributorColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsDescriptionNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.DescriptionColumn)
        End Function
        
        Public Sub SetDescriptionNull()
            Me(Me.tableCV_Videos.DescriptionColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsExistsNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.ExistsColumn)
        End Function
        
        Public Sub SetExistsNull()
            Me(Me.tableCV_Videos.ExistsColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsGradeLevelNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.GradeLevelColumn)
        End Function
        
        Public Sub SetGradeLevelNull()
            Me(Me.tableCV_Videos.GradeLevelColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsLocationRefNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.LocationRefColumn)
        End Function
        
        Public Sub SetLocationRefNull()
            Me(Me.tableCV_Videos.LocationRefColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsLicenseKeyNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.LicenseKeyColumn)
        End Function
        
        Public Sub SetLicenseKeyNull()
            Me(Me.tableCV_Videos.LicenseKeyColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function Is_ProtectedNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos._ProtectedColumn)
        End Function
        
        Public Sub Set_ProtectedNull()
            Me(Me.tableCV_Videos._ProtectedColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsProtectedKeyNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.ProtectedKeyColumn)
        End Function
        
        Public Sub SetProtectedKeyNull()
            Me(Me.tableCV_Videos.ProtectedKeyColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsAttributesNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.AttributesColumn)
        End Function
        
        Public Sub SetAttributesNull()
            Me(Me.tableCV_Videos.AttributesColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsObjectTypeIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.ObjectTypeIDColumn)
        End Function
        
        Public Sub SetObjectTypeIDNull()
            Me(Me.tableCV_Videos.ObjectTypeIDColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsPublisherNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.PublisherColumn)
        End Function
        
        Public Sub SetPublisherNull()
            Me(Me.tableCV_Videos.PublisherColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsSourceNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.SourceColumn)
        End Function
        
        Public Sub SetSourceNull()
            Me(Me.tableCV_Videos.SourceColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsIntendedAudienceValueNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.IntendedAudienceValueColumn)
        End Function
        
        Public Sub SetIntendedAudienceValueNull()
            Me(Me.tableCV_Videos.IntendedAudienceValueColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsAudienceRatingIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.AudienceRatingIDColumn)
        End Function
        
        Public Sub SetAudienceRatingIDNull()
            Me(Me.tableCV_Videos.AudienceRatingIDColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsPermissionValueNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.PermissionValueColumn)
        End Function
        
        Public Sub SetPermissionValueNull()
            Me(Me.tableCV_Videos.PermissionValueColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsSourceURLNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.SourceURLColumn)
        End Function
        
        Public Sub SetSourceURLNull()
            Me(Me.tableCV_Videos.SourceURLColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsCopyrightNoticeNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.CopyrightNoticeColumn)
        End Function
        
        Public Sub SetCopyrightNoticeNull()
            Me(Me.tableCV_Videos.CopyrightNoticeColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsGlobalIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.GlobalIDColumn)
        End Function
        
        Public Sub SetGlobalIDNull()
            Me(Me.tableCV_Videos.GlobalIDColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsExportableNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.ExportableColumn)
        End Function
        
        Public Sub SetExportableNull()
            Me(Me.tableCV_Videos.ExportableColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsHomeURLNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.HomeURLColumn)
        End Function
        
        Public Sub SetHomeURLNull()
            Me(Me.tableCV_Videos.HomeURLColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsHomeEmbeddedLinkNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.HomeEmbeddedLinkColumn)
        End Function
        
        Public Sub SetHomeEmbeddedLinkNull()
            Me(Me.tableCV_Videos.HomeEmbeddedLinkColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsHomeIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.HomeIDColumn)
        End Function
        
        Public Sub SetHomeIDNull()
            Me(Me.tableCV_Videos.HomeIDColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsHomeStatusNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.HomeStatusColumn)
        End Function
        
        Public Sub SetHomeStatusNull()
            Me(Me.tableCV_Videos.HomeStatusColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsBroadcastDateTimeNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.BroadcastDateTimeColumn)
        End Function
        
        Public Sub SetBroadcastDateTimeNull()
            Me(Me.tableCV_Videos.BroadcastDateTimeColumn) = Global.System.Convert.DBNull
        End Sub
        
        Public Function IsSeriesIDNull() As Boolean
            Return Me.IsNull(Me.tableCV_Videos.SeriesIDColumn)
        End Function
        
    End Class
    
End Class

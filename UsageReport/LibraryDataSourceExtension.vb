' Extension methods on LibraryDataSource that narrow its raw tables step by step. GetRecordList
' keeps the video rows whose category is in a given dictionary and builds records from them.
' GetResourceList then keeps the resource rows that belong to those records. The record dictionary
' returned by the first is the expected input of the second, and both return dictionaries keyed by
' ID.
Imports ElvaRia.Data
Imports ElvaRia.Upload
Imports ElvaRia.Data.Local

Friend Module LibraryDataSourceExtension

    <Runtime.CompilerServices.Extension()> _
    Public Function GetRecordList(Of TCvdbCategory As {FenviNor.ICvCategory}, TCvdbRecord As {FenviNor.ICvdbRecord, New})( _
                ByVal datasource As LibraryDataSource, ByVal categoryList As Dictionary(Of Integer, TCvdbCategory)) As Dictionary(Of Integer, TCvdbRecord)

        Dim recordList As List(Of TCvdbRecord)
        Dim tempVideoRowList As IEnumerable(Of FenviNor.ElvaRiaVideo.CV_VideosRow) = Nothing
        ' The join keeps only videos whose CategoryID is a key of categoryList; the category
        ' values are never read.
        tempVideoRowList = From videoRow In datasource.RawData.CV_Videos Join categoryId In categoryList.Keys On videoRow.CategoryID Equals categoryId Select videoRow

        recordList = datasource.GetRecordMainInfo(Of TCvdbRecord)(tempVideoRowList)

        ' ToDictionary throws if two records share an ID.
        Return recordList.ToDictionary(Of Integer)(Function(r) r.ID)
    End Function

    <Runtime.CompilerServices.Extension()> _
    Public Function GetResourceList(Of TCvdbRecord As {FenviNor.ICvdbRecord}, TCvdbResource As {FenviNor.ClkPackage.Resource, New})( _
                    ByVal datasource As LibraryDataSource, _
                    ByVal recordList As Dictionary(Of Integer, TCvdbRecord)) As Dictionary(Of Integer, TCvdbResource)

        Dim resourceList As New Dictionary(Of Integer, TCvdbResource)
        Dim tempResourceRowList As IEnumerable(Of FenviNor.ElvaRiaVideo.CV_ResourcesRow) = Nothing
        tempResourceRowList = From resourceRow In datasource.RawData.CV_Resources Join recordId In recordList.Keys On resourceRow.VideoID Equals (recordId) Select resourceRow
        Dim resourceInfo As FenviNor.ClkPackage.Resource
        For Each row In tempResourceRowList
            resourceInfo = FenviNor.CvdbReader.TransformResourceInfo(Of TCvdbResource)(row)
            If resourceInfo Is Nothing Then
                Continue For
            End If
            ' A resource ID seen before is skipped, so the first row with that ID wins.
            If resourceList.ContainsKey(resourceInfo.ID) Then
                Continue For
            End If
            ' BinaryDirPath is concatenated directly and needs its own trailing separator; e.g. ID
            ' 42 with Extension ".pdf" gives BinaryDirPath followed by "Resources\42.pdf".
            resourceInfo.Path = String.Format("{0}{1}{2}{3}", datasource.BinaryDirPath, "Resources\", resourceInfo.ID, resourceInfo.Extension)
            resourceList.Add(resourceInfo.ID, CType(resourceInfo, TCvdbResource))
        Next
        Return resourceList
    End Function

End Module

' Loads lesson categories, lessons, lesson content and remote resources from the database into the
' tables of a LibraryDataSource's dataset.
Imports ElvaRia.Data.Local
Imports FenviNor

Namespace Data
    Friend Module LibraryDataSourceQuery
        Public Sub LoadAdditionalTables(ByVal datasource As LibraryDataSource, ByVal dbConn As FenviNor.Database)
            Dim strSQL As String = Nothing

            Dim rawData As ElvaRiaVideo = datasource.RawData

            With rawData

                ' Fill takes the typed dataset as a plain DataSet; each table name comes from its
                ' typed member, so every result lands in the matching table.
                Dim datasetCopy As DataSet = rawData

                strSQL = "SELECT i.* FROM CV_LessonCategories i ORDER BY i.CategoryTitle"
                dbConn.Fill(datasetCopy, .CV_LessonCategories.TableName, strSQL)

                strSQL = "SELECT e.* FROM CV_Lessons e ORDER BY e.Name"
                dbConn.Fill(datasetCopy, .CV_Lessons.TableName, strSQL)

                'the queries below are horrible horrible
                strSQL = "SELECT f.* FROM CV_Lessons e, CV_LessonContent f WHERE e.LessonID=f.LessonID;"
                ' The join keeps only content rows whose LessonID matches a row in CV_Lessons.
                dbConn.Fill(datasetCopy, .CV_LessonContent.TableName, strSQL)

                strSQL = "SELECT h.* FROM CV_Lessons e, CV_RemoteResources h WHERE e.LessonID=h.LessonID;"
                ' Remote resources are limited the same way, by LessonID.
                dbConn.Fill(datasetCopy, .CV_RemoteResources.TableName, strSQL)

            End With
        End Sub

    End Module
End Namespace

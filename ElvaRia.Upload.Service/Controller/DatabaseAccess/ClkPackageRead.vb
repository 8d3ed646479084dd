' Builds one-line descriptions of a package's chapters, audio chapters and resources for log
' messages, and fills a ClkPackage from the library database. Each GetInfo overload returns an
' empty string for a null argument and Nothing if formatting fails, so callers can embed the
' result in a message without their own checks. Initialize opens a data source, loads the record's
' content, then has the package read from that same source before it is disposed.
Imports FenviNor
Imports ElvaRia.Upload.Service.Log.ServiceLog
Imports ElvaRia.Upload.Service.Constants
Imports ElvaRia.Upload.Components.IPC.ServiceIPC
Imports ElvaRia.Upload.Service.ServiceIPC

Namespace Controller.DatabaseAccess

    Friend Module ClkPackageRead

        ''' <summary>
        ''' With a parent record the text includes the record's ID and title. For example, Record.ID
        ''' 12, Title "Intro", Number 3, ID 45, Extension ".mp4" and Checksum "abc" give "Record 12:
        ''' Intro; Chapter 3(45); File Type: .mp4; Checksum: abc". Without a parent record, only the
        ''' ID, extension and checksum are shown.
        ''' </summary>
        Public Function GetInfo(ByVal chapter As ClkPackage.Chapter) As String
            If chapter Is Nothing Then Return String.Empty
            Dim info As String = String.Empty
            Try
                If chapter.Record IsNot Nothing Then
                    info = String.Format("Record {0}: {1}; Chapter {2}({3}); File Type: {4}; Checksum: {5}", chapter.Record.ID, chapter.Record.Title, chapter.Number, chapter.ID, chapter.Extension, chapter.Checksum)
                Else
                    info = String.Format("Chapter ID: {0}; File Type: {1}; Checksum: {2}", chapter.ID, chapter.Extension, chapter.Checksum)
                End If
                Return info
            Catch ex As System.Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Same output as the Chapter overload, including the "Chapter" wording, but for an audio
        ''' chapter.
        ''' </summary>
        Public Function GetInfo(ByVal chapter As ClkPackage.Audio) As String
            If chapter Is Nothing Then Return String.Empty
            Dim info As String = String.Empty
            Try
                If chapter.Record IsNot Nothing Then
                    info = String.Format("Record {0}: {1}; Chapter {2}({3}); File Type: {4}; Checksum: {5}", chapter.Record.ID, chapter.Record.Title, chapter.Number, chapter.ID, chapter.Extension, chapter.Checksum)
                Else
                    info = String.Format("Chapter ID: {0}; File Type: {1}; Checksum: {2}", chapter.ID, chapter.Extension, chapter.Checksum)
                End If
                Return info
            Catch ex As System.Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Unlike the chapter overloads, the text has no checksum field.
        ''' </summary>
        Public Function GetInfo(ByVal resource As ClkPackage.Resource) As String
            If resource Is Nothing Then Return String.Empty
            Dim info As String = String.Empty
            Try
                If resource.Record IsNot Nothing Then
                    info = String.Format("Record {0}: {1}; Resource {2}({3}); File Type: {4}", resource.Record.ID, resource.Record.Title, resource.Number, resource.ID, resource.Extension)
                Else
                    info = String.Format("Resource ID: {0}; File Type: {1}", resource.ID, resource.Extension)
                End If
                Return info
            Catch ex As System.Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The data source lives only inside the Using block, so ReadLibraryRecord must finish
        ''' reading from it before it is disposed. LoadRecordContent for the same recordId runs
        ''' before that read.
        ''' </summary>
        Sub Initialize(ByVal clkPkg As ClkPackage, ByVal recordId As Integer)
            Using dataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Nothing)
                dataSource.LoadRecordContent(recordId)
                clkPkg.ReadLibraryRecord(recordId, dataSource)
            End Using
        End Sub

    End Module

End Namespace

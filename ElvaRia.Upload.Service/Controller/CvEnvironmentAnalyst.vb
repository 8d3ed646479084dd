Imports System.IO
Imports ElvaRia.Upload.Service.Log

Namespace Controller
    ''' <summary>
    ''' Logs what in the machine's set-up can keep the sync from running.
    ''' </summary>
    Friend Class CvEnvironmentAnalyst

        ''' <summary>
        ''' Logs each workflow XML file of the library data folder that another program holds
        ''' open, as the library then cannot read it.
        ''' </summary>
        Public Shared Sub AnalyzeUserEnvironment()
            Dim workflowDir As String = Nothing
            Try
                Dim dataPath = CvSyncState.LibraryInfo.BinaryDataPath
                If String.IsNullOrEmpty(dataPath) Then
                    ServiceLog.RecordMessage(Nothing, "The library data folder is not set.", "{5A1E3D7C-2B9F-4C60-8E4D-1F7A3B6C9D02}")
                    Return
                End If
                workflowDir = Path.Combine(dataPath, "Workflows")
                If Not Directory.Exists(workflowDir) Then Return
                For Each xmlFile In Directory.GetFiles(workflowDir, "*.xml")
                    Try
                        Using File.Open(xmlFile, FileMode.Open, System.IO.FileAccess.Read, FileShare.Read)
                        End Using
                    Catch ex As IOException
                        ServiceLog.RecordMessage(ex, String.Format("Workflow file {0} is held open by another program.", xmlFile), "{9C2F6A1B-7E3D-4B58-A0C4-2D8E5F1B7A36}")
                    End Try
                Next
            Catch ex As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Cannot check the workflow folder " & workflowDir, "{3F8B2D6E-1A4C-4E97-B5D0-8C7A2E6F1B49}")
            End Try
        End Sub

        ''' <summary>
        ''' Logs the account the service runs under.
        ''' </summary>
        Public Shared Sub AnalyzeUserAccount()
            ServiceLog.RecordMessage(Nothing, String.Format("Service runs as {0}\{1}.", Environment.UserDomainName, Environment.UserName), "{7D4E1B9A-3C6F-4A25-8E0B-6F2D9C1A5E73}")
        End Sub

    End Class
End Namespace

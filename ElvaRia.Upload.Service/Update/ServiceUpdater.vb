Imports System.IO
Imports ElvaRia.Upload.Components.Data.Schedule

Namespace Update.Controller
    ''' <summary>
    ''' Brings settings of an earlier version of the service up to date. Earlier versions kept
    ''' the schedule file beside the executable without registering its path.
    ''' </summary>
    Friend Class ServiceUpdater
        Implements IDisposable

        Private Const LEGACY_SCHEDULE_FILE_NAME As String = "Schedule.xml"

        Public Sub Update()
            Dim legacyFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, LEGACY_SCHEDULE_FILE_NAME)
            If String.IsNullOrEmpty(ScheduleManager.GetScheduleFilePath()) AndAlso File.Exists(legacyFile) Then
                ScheduleManager.SetScheduleFilePath(legacyFile)
                Log.ServiceLog.RecordMessage(Nothing, "Registered the schedule file of the earlier version: " & legacyFile, "{C1A7E3F9-2B5D-4F86-9E0A-4D6B8C2F1E57}")
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

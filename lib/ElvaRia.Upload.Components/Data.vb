Imports System.IO
Imports System.Xml.Linq
Imports FenviNor
Imports ElvaRia.Upload.Components.Controller.Database

Namespace ElvaRia.Upload.Components.Data

    ''' <summary>
    ''' Where converted and cached copies of library files are kept, under the cache root:
    ''' Cache\Home\Media\CV_&lt;checksum&gt;[_MP4_&lt;resolution&gt;].cache for cached copies and
    ''' Cache\Home\Converted\CV_&lt;checksum&gt;_&lt;location&gt;.mp4|.mp3 for converted ones.
    ''' </summary>
    Public Class FilePathFinder
        Public Shared Function GetCachedFileDirPath(ByVal rootDirPath As String) As String
            Return Path.Combine(rootDirPath, "Cache", "Home", "Media")
        End Function

        Public Shared Function GetConvertedFilePath(ByVal rootDirPath As String, ByVal checksum As String, ByVal location As DataLocations, ByVal mediaType As ClkPackage.ObjectType) As String
            Dim extension = If(mediaType = ClkPackage.ObjectType.Audio, ".mp3", ".mp4")
            Return Path.Combine(rootDirPath, "Cache", "Home", "Converted", String.Format("CV_{0}_{1}{2}", checksum, location, extension))
        End Function

        Public Shared Function GetCachedFilePath(ByVal rootDirPath As String, ByVal checksum As String, ByVal location As DataLocations) As String
            Return Path.Combine(GetCachedFileDirPath(rootDirPath), String.Format("CV_{0}{1}.cache", checksum, GetResolutionSuffix(location)))
        End Function

        ''' <summary>
        ''' "_MP4_&lt;lines&gt;" for a location of a fixed resolution, empty for the original copy.
        ''' </summary>
        Private Shared Function GetResolutionSuffix(ByVal location As DataLocations) As String
            Select Case location
                Case DataLocations.Cv_240p, DataLocations.Q240 : Return "_MP4_240"
                Case DataLocations.Cv_360p, DataLocations.Q360 : Return "_MP4_360"
                Case DataLocations.Cv_480p, DataLocations.Q480 : Return "_MP4_480"
                Case DataLocations.Q576 : Return "_MP4_576"
                Case DataLocations.Cv_720p, DataLocations.Q720 : Return "_MP4_720"
                Case DataLocations.Cv_1080p, DataLocations.Q1080 : Return "_MP4_1080"
                Case Else : Return String.Empty
            End Select
        End Function
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Data.Sync
    ''' <summary>
    ''' When the last successful sync ended (UTC), kept in SyncData.xml.
    ''' </summary>
    Public Class SyncData
        Private Shared ReadOnly store As New PersistedStore("SyncData.xml")

        Public Sub WriteLastSyncDateTimeUTC(ByVal value As Date)
            store.SetValue("LastSyncDateTimeUTC", value.ToUniversalTime().ToString("o"))
        End Sub

        Public Function ReadLastSyncDateTimeUTC() As Date?
            Dim text = store.GetValue("LastSyncDateTimeUTC")
            If text Is Nothing Then Return Nothing
            Return Date.Parse(text, Nothing, Globalization.DateTimeStyles.RoundtripKind)
        End Function
    End Class
End Namespace

Namespace ElvaRia.Upload.Components.Data.Schedule

    Public Enum ScheduleFrequency As Integer
        Never = 0
        EveryDay = 1
        WeekDay = 2
        DayOff = 3
        Custom = 4
    End Enum

    ''' <summary>
    ''' One day's window: it opens at StartTime (time of day) and lasts Duration hours.
    ''' </summary>
    Public Class ScheduleItem
        Public Property StartTime As Date
        Public Property Duration As Double
    End Class

    Public Class ScheduleSettings
        Public Property Frequency As ScheduleFrequency
        Public Property ScheduleItems As New Dictionary(Of DayOfWeek, ScheduleItem)
    End Class

    ''' <summary>
    ''' Settings offered to the user; the default runs every night from 22:00 for 8 hours.
    ''' </summary>
    Public Class PredefinedScheduleSettings
        Public Const DefaultOption As Integer = 0

        Public Shared Function GetScheduleSetting(ByVal optionIndex As Integer) As ScheduleSettings
            Dim settings As New ScheduleSettings With {.Frequency = ScheduleFrequency.EveryDay}
            Select Case optionIndex
                Case 1
                    settings.Frequency = ScheduleFrequency.Custom
                    For Each day As DayOfWeek In [Enum].GetValues(GetType(DayOfWeek))
                        settings.ScheduleItems(day) = New ScheduleItem With {.StartTime = Date.Today, .Duration = 24}
                    Next
                Case Else
                    For Each day As DayOfWeek In [Enum].GetValues(GetType(DayOfWeek))
                        settings.ScheduleItems(day) = New ScheduleItem With {.StartTime = Date.Today.AddHours(22), .Duration = 8}
                    Next
            End Select
            Return settings
        End Function
    End Class

    ''' <summary>
    ''' Reads and writes the schedule file the service and the library application share; its
    ''' path is kept under the registry Home key (ScheduleFilePath).
    ''' </summary>
    Public Class ScheduleManager
        Implements IDisposable

        Private Const SCHEDULE_PATH_VALUE As String = "ScheduleFilePath"

        Public Shared Function GetScheduleFilePath() As String
            Return CvHomeUser.ReadValue(CvRegConstants.HOME_KEY_NAME, SCHEDULE_PATH_VALUE, String.Empty)
        End Function

        Public Shared Sub SetScheduleFilePath(ByVal filePath As String)
            Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(CvRegConstants.HOME_KEY_NAME)
                key.SetValue(SCHEDULE_PATH_VALUE, filePath)
            End Using
        End Sub

        Public Shared Function GetDefaultScheduleFilePath() As String
            Return Path.Combine(PersistedStore.StorageDirPath, "Schedule.xml")
        End Function

        Public Function GetScheduleSettings(ByVal filePath As String) As ScheduleSettings
            Dim root = XElement.Load(filePath)
            Dim settings As New ScheduleSettings With {.Frequency = CType([Enum].Parse(GetType(ScheduleFrequency), CStr(root.@Frequency)), ScheduleFrequency)}
            For Each item In root.Elements("Item")
                settings.ScheduleItems(CType([Enum].Parse(GetType(DayOfWeek), CStr(item.@Day)), DayOfWeek)) = New ScheduleItem With {
                    .StartTime = Date.Today.Add(TimeSpan.Parse(CStr(item.@StartTime))),
                    .Duration = Double.Parse(CStr(item.@Duration), Globalization.CultureInfo.InvariantCulture)}
            Next
            Return settings
        End Function

        Public Sub SetScheduleSettings(ByVal settings As ScheduleSettings, ByVal filePath As String)
            Dim root As New XElement("Schedule", New XAttribute("Frequency", settings.Frequency.ToString()),
                settings.ScheduleItems.Select(Function(p) New XElement("Item",
                    New XAttribute("Day", p.Key.ToString()),
                    New XAttribute("StartTime", p.Value.StartTime.TimeOfDay.ToString("hh\:mm")),
                    New XAttribute("Duration", p.Value.Duration.ToString(Globalization.CultureInfo.InvariantCulture)))))
            Directory.CreateDirectory(Path.GetDirectoryName(filePath))
            root.Save(filePath)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

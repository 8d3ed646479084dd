Imports System.Configuration

Namespace ElvaRia

    Partial Public Class Resources

        ''' <summary>The support page named in the program's messages; appSettings "HelpSupport", else the product site's support page.</summary>
        Public Shared ReadOnly Property HelpSupport As String
            Get
                Return If(ConfigurationManager.AppSettings("HelpSupport"), String.Format("http://{0}/support/", LocalWebSite))
            End Get
        End Property

        ''' <summary>The audience levels as a range's minimum or maximum choices (the same levels either way).</summary>
        Public Shared Function GetAudienceLevelInfo(ByVal position As Level.RangePosition) As List(Of Level)
            Return New List(Of Level)(Level.AllLevels)
        End Function

        ''' <summary>
        ''' The minimum and maximum level a stored audience value (the sum of the two levels'
        ''' AudienceIndex) stands for; empty when the value holds no level.
        ''' </summary>
        Public Shared Function GetAudienceRange(ByVal audienceValue As Integer) As List(Of Level)
            Dim levels = Level.AllLevels.Where(Function(l) (audienceValue And l.AudienceIndex) <> 0).ToList()
            Dim result As New List(Of Level)
            If levels.Count = 0 Then Return result
            result.Add(levels.First())
            result.Add(levels.Last())
            Return result
        End Function

        Public Shared Function GetRatingsInfo() As List(Of Rating)
            Return New List(Of Rating)(Rating.AllRatings)
        End Function

    End Class

    ''' <summary>An audience (age/school) level; AudienceIndex is its bit in a stored audience value.</summary>
    Public Class Level

        Public Enum RangePosition
            First = 0
            Second = 1
            Minimum = First
            Maximum = Second
            Lower = First
            Upper = Second
        End Enum

        Friend Shared ReadOnly AllLevels As Level() = {
            New Level(1, "Pre-school"), New Level(2, "Lower Primary"), New Level(4, "Middle Primary"),
            New Level(8, "Upper Primary"), New Level(16, "Lower Secondary"), New Level(32, "Middle Secondary"),
            New Level(64, "Upper Secondary"), New Level(128, "Tertiary"), New Level(256, "Adult")}

        Public Sub New(ByVal audienceIndex As Integer, ByVal title As String)
            Me.AudienceIndex = audienceIndex
            Me.Title = title
        End Sub

        Public ReadOnly Property AudienceIndex As Integer
        Public ReadOnly Property Title As String

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other = TryCast(obj, Level)
            Return other IsNot Nothing AndAlso other.AudienceIndex = AudienceIndex
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return AudienceIndex
        End Function

        Public Overrides Function ToString() As String
            Return Title
        End Function
    End Class

    ''' <summary>A classification (CV_Videos.AudienceRatingID).</summary>
    Public Class Rating

        Friend Shared ReadOnly AllRatings As Rating() = {
            New Rating(1, "E", "Exempt from classification"), New Rating(2, "G", "General"),
            New Rating(3, "PG", "Parental guidance recommended"), New Rating(4, "M", "Recommended for mature audiences"),
            New Rating(5, "MA", "Mature accompanied"), New Rating(6, "R", "Restricted"), New Rating(7, "Unrated", "Not classified")}

        Public Sub New(ByVal id As Integer, ByVal title As String, ByVal description As String)
            Me.ID = id
            Me.Title = title
            Me.Description = description
        End Sub

        Public ReadOnly Property ID As Integer
        Public ReadOnly Property Title As String
        Public ReadOnly Property Description As String

        Public Overrides Function ToString() As String
            Return Title
        End Function
    End Class

    Public NotInheritable Class AudienceLevelUtils
        ''' <summary>"Minimum - Maximum" (or one title) for a stored audience value; empty when it holds no level.</summary>
        Public Shared Function AudienceStringByIntended(ByVal audienceValue As Integer) As String
            Dim range = Resources.GetAudienceRange(audienceValue)
            If range.Count = 0 Then Return String.Empty
            If range(0).Equals(range(1)) Then Return range(0).Title
            Return String.Format("{0} - {1}", range(0).Title, range(1).Title)
        End Function
    End Class

    Public NotInheritable Class RatingUtils
        ''' <summary>The rating's title; empty for an unknown ID.</summary>
        Public Shared Function RatingStringByID(ByVal ratingId As Integer) As String
            Dim found = Rating.AllRatings.FirstOrDefault(Function(r) r.ID = ratingId)
            Return If(found Is Nothing, String.Empty, found.Title)
        End Function
    End Class

    ''' <summary>The program's feature switches (user-scoped settings, all on unless turned off).</summary>
    Public NotInheritable Class Settings
        Inherits ApplicationSettingsBase

        Private Shared ReadOnly defaultInstance As Settings = CType(Synchronized(New Settings()), Settings)

        Public Shared ReadOnly Property [Default] As Settings
            Get
                Return defaultInstance
            End Get
        End Property

        <ApplicationScopedSetting(), DefaultSettingValue("True")>
        Public ReadOnly Property Enable247Manager As Boolean
            Get
                Return CBool(Me("Enable247Manager"))
            End Get
        End Property

        <ApplicationScopedSetting(), DefaultSettingValue("True")>
        Public ReadOnly Property EnableAccessManager As Boolean
            Get
                Return CBool(Me("EnableAccessManager"))
            End Get
        End Property

        <ApplicationScopedSetting(), DefaultSettingValue("True")>
        Public ReadOnly Property EnableHomeGenerator As Boolean
            Get
                Return CBool(Me("EnableHomeGenerator"))
            End Get
        End Property

        <ApplicationScopedSetting(), DefaultSettingValue("True")>
        Public ReadOnly Property EnableHomeManager As Boolean
            Get
                Return CBool(Me("EnableHomeManager"))
            End Get
        End Property

        <ApplicationScopedSetting(), DefaultSettingValue("True")>
        Public ReadOnly Property EnableLearningObject As Boolean
            Get
                Return CBool(Me("EnableLearningObject"))
            End Get
        End Property

        <ApplicationScopedSetting(), DefaultSettingValue("True")>
        Public ReadOnly Property EnableRecorder As Boolean
            Get
                Return CBool(Me("EnableRecorder"))
            End Get
        End Property

        <ApplicationScopedSetting(), DefaultSettingValue("True")>
        Public ReadOnly Property EnableWirelessGenerator As Boolean
            Get
                Return CBool(Me("EnableWirelessGenerator"))
            End Get
        End Property
    End Class

    ''' <summary>The library tree's image list order.</summary>
    Public NotInheritable Class CvImageList
        Public Enum ImageIndexes
            Video = 0
            GreenClose = 1
            GreenOpen = 2
            Audio = 3
            Podcast = 4
            Image = 5
            LearningObject = 6
            Share = 7
        End Enum
    End Class

    ''' <summary>Resource list icons by file type.</summary>
    Public Enum ResourceImageIndex
        Pdf = 3
        Doc = 4
        Xls = 5
        Ppt = 6
        Exe = 7
        Swf = 8
        Txt = 9
        Other = 10
    End Enum

    Public Enum ChapterImageIndex
        Video = 1
        Txt = 9
    End Enum

End Namespace

' Declares power-of-two flag enums for record components and process stages, and an interface
' exposing one directory path property.
Namespace DataManagement
#Region "Enums used in DataDestroyerBase/Helper"

    Friend Enum RecordComponent
        CoverImage = 1
        Chapter = 2
        Subtitle = 4
        Resource = 8
        ''' <summary>
        ''' Combines every component bit: 1 Or 2 Or 4 Or 8 gives 15.
        ''' </summary>
        All = CoverImage Or Chapter Or Subtitle Or Resource
    End Enum

    Friend Enum ProcessStages
        Idel = 1
        Running = 2
        CanStop = 4
        Stopping = 8
        Stopped = 16
    End Enum

#End Region
End Namespace

Namespace Options.Exchange
    Interface IExchangeSettingView
        Property ClkFileDirPath() As String
    End Interface
End Namespace

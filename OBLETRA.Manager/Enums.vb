''' <summary>
''' Enumerations for sort order, transcoding options, import actions, panel animation state and
''' video editing status.
''' </summary>
Public Enum Order
	ASC = 0
	DESC = 1
End Enum

''' <summary>
''' Each value is a distinct bit, so modes combine with Or; for example MPEG4 Or MP3 is 20, and None
''' (0) means no bit is set.
''' </summary>
<Flags()> _
Public Enum TCQTransCodeMode
	None = 0
	[Default] = 1
	SafeMode = 2
	MPEG4 = 4
	SaveFiles = 8
	MP3 = 16
	M4A = 32
End Enum

Public Enum Actions
	AddToLibrary = 0
	Cancel = 1
	Reimport = 2
End Enum

Public Enum AnimatingConversionQueuePanelOpts
	Stopped = 1
	Opening = 2
	Closing = 3
End Enum

Public Enum VideoEditingStatus
    NotImported = 0
    Queued = 1
    Transcoding = 2
    Completed = 3
    AudioImported = 4
    AudioExported = 5
    Importing = 6
    TranscodingError = 7
    ImportingError = 8

    RippingSubtitle = 9
    RippingSubtitleCompleted = 10
    ImportingSubtitle = 11
    Chapterising = 12
    RippingSubtitleError = 13
    ImportingSubtitleError = 14
    Removed = 15
End Enum

''' <summary>
''' Plain holder for one video file's full path, extension, duration and size, with each property
''' passing straight through to its backing field and no validation.
''' </summary>
Public Class ExternalVideoFile
	''' <summary>
	''' Full path to the file
	''' </summary>
	''' <remarks></remarks>
	Private _fullFilePath As String
	Public Property FullFilePath() As String
		Get
			Return _fullFilePath
		End Get
		Set(ByVal Value As String)
			_fullFilePath = value
		End Set
	End Property


	''' <summary>
	''' The file extension eg. ".wmv"
	''' </summary>
	''' <remarks></remarks>
	Private _fileExtension As String
	Public Property FileExtension() As String
		Get
			Return _fileExtension
		End Get
		Set(ByVal Value As String)
			_fileExtension = value
		End Set
	End Property



	Private _videoDuration As Integer
	Public Property VideoDuration() As Integer
		Get
			Return _videoDuration
		End Get
		Set(ByVal Value As Integer)
			_videoDuration = value
		End Set
	End Property

	Private _fileSize As Long
	Public Property FileSize() As Long
		Get
			Return _fileSize
		End Get
		Set(ByVal Value As Long)
			_fileSize = value
		End Set
	End Property
End Class

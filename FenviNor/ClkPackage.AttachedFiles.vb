Imports System.IO
Imports ElvaRia.IO
Imports ElvaRia.Base.VB.VBUtility
Imports FenviNor.Log

Partial Public Class ClkPackage
	''' <summary>
	''' Class used to store clk attachment information
	''' </summary>
	''' <remarks></remarks>
	Public Class AttachedFile
		Implements IDisposable
		Implements ICvdbChapter

		''' <summary>
		''' Flags of FileStatus (the file availability): the source file is present, the file
		''' was removed from the library, there is no file, the file is to be synchronised.
		''' </summary>
		<Flags()>
		Public Enum FileStatusCodes As Integer
			Source = 1
			Removed = 2
			NoFile = 4
			Synchronize = 8
		End Enum

		<Flags()>
		Public Enum eFileStatus As Integer
			Deleted = FileStatusCodes.Removed
		End Enum

		''' <summary>
		''' Location -1 means a stand-alone file at Path. A Location of 0 or more is a byte
		''' offset of Size bytes inside the record's package file.
		''' </summary>
		Private disposed As Boolean = False

		''' <summary>
		''' Shared by all instances; turning it off stops every Path setter from probing file
		''' sizes.
		''' </summary>
		Public Shared Property GetMissingFileInfo As Boolean = True

		Protected strTitle As String               ' File title
		Protected strExtension As String           ' File extension
		Protected strChecksum As String            ' CheckSum value
		Protected m_FilePath As String = String.Empty

		Protected hdlCachedData As ClkPackage.AttachedFile
		Protected hdlCtrlTmpFiles As CvTempFileController

		Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
			Dispose(True)


			System.GC.SuppressFinalize(Me)
		End Sub

		Protected Overloads Overridable Sub Dispose(ByVal disposing As Boolean)
			' The body runs once per instance. Record is cleared only on an explicit Dispose;
			' cached data and the temp controller are released in both cases.
			If Not Me.disposed Then
				If disposing Then
					Me.Record = Nothing
				End If

				If Not hdlCachedData Is Nothing Then
					Me.hdlCachedData.Dispose()
				End If

				If Not Me.hdlCtrlTmpFiles Is Nothing Then
					Me.hdlCtrlTmpFiles.Dispose()
				End If
				Me.disposed = True

			End If
		End Sub

#Region "Class property definitions"
		Public Property Record As ClkPackage

		Public Property RecordID As Integer Implements ICvdbChapter.RecordID
		Public Property ID As Integer Implements ICvdbChapter.ID                              ' File id
		Public Property Number As Integer                          ' File order number
		Public Property Title As String Implements ICvdbChapter.Title
			Set(value As String)

				If value Is Nothing Then
					strTitle = String.Empty
					Return
				End If

				strTitle = value
				strTitle = strTitle.Trim()

			End Set
			Get

				If strTitle Is Nothing Then strTitle = String.Empty
				Return strTitle

			End Get
		End Property

		Public Property Extension As String
			Get
				If strExtension Is Nothing Then
					strExtension = String.Empty
				End If

				Return strExtension

			End Get
			Set(value As String)

				If value Is Nothing Then
					strExtension = String.Empty
					Return
				End If

				strExtension = value
				strExtension = strExtension.Trim()

				' Stored with exactly one leading dot, so " ..mp4 " and "mp4" both give
				' ".mp4"; an empty value stays empty.
				If strExtension.Length > 0 Then
					strExtension = strExtension.Trim(New Char() {"."c})
					strExtension = "."c & strExtension
				End If

			End Set
		End Property

		Public Property Size As Int64

		Public Property Path As String
			Set(value As String)

				Dim oFileInfo As FileInfo
				If String.IsNullOrEmpty(value) Then
					'Reset the string value
					m_FilePath = String.Empty

				Else
					' Setting a path replaces Extension with the path's extension. When Size
					' is still unknown, the size is read with sharing allowed so files open
					' elsewhere can be measured. An empty value clears the path but keeps
					' Extension and Size.
					m_FilePath = value
					strExtension = LongPath.GetExtension(m_FilePath)
					If GetMissingFileInfo AndAlso Size <= 0 Then
						Try
							If LongPathFile.Exists(m_FilePath) Then
								Using stream As FileStream = LongPathFile.Open(m_FilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
									Size = stream.Length
								End Using
							End If
						Catch ex As Exception
							' Fall back to use the standard FileInfo to get the file size. 
							oFileInfo = New FileInfo(m_FilePath)

							If oFileInfo.Exists Then
								Size = oFileInfo.Length
							End If
						End Try
					End If
				End If


			End Set
			Get
				Return m_FilePath

			End Get
		End Property

		Public Property Location As Int64 'Start position

		Public Property Permission As Integer Implements ICvdbChapter.Permission

		Public Property Checksum As String
			Set(value As String)
				' Assigning Nothing keeps the previous checksum.
				If value Is Nothing Then
					value = String.Empty
					Return
				End If
				strChecksum = value
				strChecksum = strChecksum.Trim()
			End Set
			Get
				If strChecksum Is Nothing Then strChecksum = String.Empty
				Return strChecksum
			End Get
		End Property

		Public Overridable Property CachedData As ClkPackage.AttachedFile
			Get
				Return hdlCachedData
			End Get
			Set(value As ClkPackage.AttachedFile)
				hdlCachedData = value
			End Set
		End Property
#End Region

#Region "Class initialization/termination"

		''' <summary>
		''' Initialize an instance of this class
		''' </summary>
		Public Sub New()

			' -1 marks an unknown ID, number, size and location. Size -1 lets the Path setter
			' fill in the size.
			ID = -1 ' Initialize the empty value for number
			Number = -1
			Permission = 0
			Size = -1
			Location = -1
			strTitle = String.Empty
			strExtension = String.Empty

			Record = Nothing
			hdlCachedData = Nothing


			hdlCtrlTmpFiles = Nothing

		End Sub

#End Region

#Region "Class method definitions"

		Public Overridable Sub CopyTo(ByVal exportFilePath As String)

			Dim clkFileInfo As New FileInfo(exportFilePath)

			' A Location of -1 or less copies the stand-alone file, overwriting the target.
			' Otherwise Size bytes are read from offset Location in the package.
			If Me.Location <= -1 Then
				'The record is stand-alone record
				If String.IsNullOrEmpty(Me.m_FilePath) Then
					Throw New FileNotFoundException("Target file path not set")
				End If

				If LongPathFile.Exists(Me.m_FilePath) Then
					Using cpyKM As CvFileCopier = New CvFileCopier
						cpyKM.CopyFile(m_FilePath, clkFileInfo.FullName, True)
					End Using
				Else
					Throw New FileNotFoundException(String.Format("Cannot find the source file to extract. Original Path: {0}, Export Path: {1}", Me.m_FilePath, clkFileInfo.FullName))
				End If

			ElseIf Me.Location > -1 Then
				'The record is a clk record
				If Me.Record Is Nothing Then
					Throw New FileLoadException("No clk file assigned to this file. ")
				End If

				If Me.Record.ClkFileInfo Is Nothing Then
					Throw New FileLoadException("Cannot find the target clk file.")
				End If

				If Not Me.Record.ClkFileInfo.Exists Then
					Throw New FileLoadException("Cannot find the target clk file. Clk Path" & Me.Record.ClkFileInfo.FullName)
				End If

				Dim reader As CvReader.ICvReader = Nothing
				Try
					'open the clk file for creating
					If TypeOf Me.Record Is ClkPackage AndAlso Me.Record.PackageDataEncrypted Then
						reader = New CvReader.CvEncryptedPackageReader(Me.Record.ClkFileInfo.FullName)
					Else
						reader = New CvReader.CvNormalFileReader(Me.Record.ClkFileInfo.FullName)
					End If

					reader.Seek(Me.Location, SeekOrigin.Begin)

					'Export the content from Clk file to local path
					Using writer As New FileStream(clkFileInfo.FullName, FileMode.Create, FileAccess.Write)
						Using copier As New CvFileCopier
							copier.CopyFile(reader, writer, Me.Size)
						End Using
					End Using

				Catch ex As Threading.ThreadAbortException
					Throw
				Catch ex As Exception

					LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while extracting file from clk package. Package Path: " & Me.Record.ClkFileInfo.FullName & ", Export Path: " & clkFileInfo.FullName, "{CCEBC31B-0179-48ef-B28F-E0E4F4ACBF18}")
					Throw

				Finally
					If reader IsNot Nothing Then
						reader.Dispose()
					End If
				End Try
			End If

		End Sub

		Public Overridable Function Extract() As String

			Dim strFilePath As String = String.Empty

			'Initialize the temp file controller if there is none
			If Me.hdlCtrlTmpFiles Is Nothing Then Me.hdlCtrlTmpFiles = New CvTempFileController

			'Copy the clk file to the directory of temp data
			strFilePath = hdlCtrlTmpFiles.GetTempFile(Me.strExtension, True)
			Me.CopyTo(strFilePath)

			' Only package records switch Path to the extracted copy. The field is set
			' directly, so Extension and Size are not recomputed.
			If Not Me.Record Is Nothing AndAlso Not Me.Record.ClkFileInfo Is Nothing Then
				m_FilePath = strFilePath
			End If

			Return strFilePath

		End Function

		Public Overridable Function GetMetaSeed() As String
			Dim metaSeed As String = String.Empty

			' For example, ID 5, Number 2, Size 1024, title "Intro" and extension ".mp4" give
			' "521024Intro.mp4".
			metaSeed &= Me.ID
			metaSeed &= Me.Number

			metaSeed &= Me.Size

			metaSeed = metaSeed & strTitle
			metaSeed = metaSeed & strExtension

			Return metaSeed
		End Function
#End Region

	End Class

	''' <summary>
	''' Class used to represent an Audio file
	''' </summary>
	''' <remarks></remarks>
	Public Class Audio : Inherits ClkPackage.AttachedFile

		' Release
		Property Time As Integer  ' The time should play the audio file per second
		Property FileStatus As Integer ' The file avalibility

		Public Sub New()
			' Set the default file status
			Time = 0

			FileStatus = 0

		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			MyBase.Dispose(disposing)
		End Sub

		Public Overrides Sub CopyTo(ByVal lpDesPath As String)

			MyBase.CopyTo(lpDesPath)

			' Library copies are decrypted in place after copying; package content is written
			' as read.
			If Not Me.Record Is Nothing AndAlso Me.Record.ClkFileInfo Is Nothing AndAlso System.IO.File.Exists(lpDesPath) Then
				'Decrypt the file
				Using cyKM As CvCrypto = New CvCrypto
					cyKM.DecryptFile(lpDesPath)
				End Using
			End If
		End Sub

	End Class

	''' <summary>
	''' Class used to store clk chapter information
	''' </summary>
	''' <remarks></remarks>
	Public Class Chapter : Inherits ClkPackage.AttachedFile

		''' <summary>
		''' -1 means unknown; GetMissingChapterInfo fills it in for any value of 0 or less.
		''' </summary>
		Dim intDuration As Integer = -1	' Video total duration(in seconds)
		Dim hdlSubtitle As ClkPackage.ChapterSubtitle
		Dim hdlThumbnail As ClkPackage.AttachedFile

		''' <summary>
		''' The chapter's place in its record's order.
		''' </summary>
		Public ReadOnly Property ToI As Integer
			Get
				Return Number
			End Get
		End Property

		Property Time() As Integer
			Set(value As Integer)
				intDuration = value
			End Set
			Get
				Return intDuration
			End Get
		End Property

		Public Property SubtitleAvailable As Boolean


		Public Property SubtitleFile As ClkPackage.ChapterSubtitle
			Set(value As ClkPackage.ChapterSubtitle)
				Me.hdlSubtitle = value
			End Set
			Get
				Return Me.hdlSubtitle
			End Get
		End Property


		Public Property FileStatus As Integer

		Public Property Thumbnail As ClkPackage.AttachedFile
			Set(value As ClkPackage.AttachedFile)
				Me.hdlThumbnail = value
			End Set
			Get
				Return Me.hdlThumbnail
			End Get
		End Property


		Public Sub New()
			' Set the default file status
			strChecksum = String.Empty
			FileStatus = 0
			hdlSubtitle = Nothing
			hdlThumbnail = Nothing
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If Me.hdlSubtitle IsNot Nothing Then
				Me.hdlSubtitle.Dispose()
			End If

			If Me.hdlThumbnail IsNot Nothing Then
				Me.hdlThumbnail.Dispose()
			End If

			Me.hdlSubtitle = Nothing
			Me.hdlThumbnail = Nothing

			MyBase.Dispose(disposing)
		End Sub

		Public Overrides Sub CopyTo(ByVal filePath As String)

			MyBase.CopyTo(filePath)

			' Library chapters are stored encrypted by MoveChapterFilesToLibrary, so copying
			' one out of the library decrypts it.
			If Me.Record IsNot Nothing AndAlso Me.Record.ClkFileInfo Is Nothing AndAlso System.IO.File.Exists(filePath) Then
				'Decrypt the file
				Using cry As CvCrypto = New CvCrypto()
					cry.DecryptFile(filePath)
				End Using
			End If
		End Sub


		Public Overrides Function GetMetaSeed() As String
			Dim metaSeed As String = String.Empty

			' The checksum is appended so a change of content alters the seed even when size
			' and title stay the same.
			metaSeed = MyBase.GetMetaSeed & strChecksum

			Return metaSeed
		End Function
	End Class

	Public Class ChapterSubtitle : Inherits ClkPackage.AttachedFile

		''' <summary>
		''' This is a back-reference only; Dispose clears it without disposing the chapter.
		''' </summary>
		Private hdlParentChapter As ClkPackage.Chapter

		Public Property Chapter As ClkPackage.Chapter
			Get
				Return hdlParentChapter
			End Get
			Set(value As ClkPackage.Chapter)
				hdlParentChapter = value
			End Set
		End Property

		Public Sub New()
			MyBase.New()
			hdlParentChapter = Nothing
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				hdlParentChapter = Nothing
			End If
			MyBase.Dispose(disposing)
		End Sub

	End Class

	''' <summary>
	''' Class used to store clk content cache
	''' </summary>
	''' <remarks></remarks>
	Public Class ContentCache : Inherits ClkPackage.AttachedFile

	End Class

	''' <summary>
	''' Class used to represent an image collection
	''' </summary>
	''' <remarks></remarks>
	Public Class Image : Inherits ClkPackage.AttachedFile

		Public Property FileStatus As Integer ' The file avalibility
		Public Property Rotate As Integer ' The rotate degree for image display in Image Reader

		Public Sub New()
			' Set the default file status
			FileStatus = 0
			' Image Rotate degree
			Rotate = 0
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			MyBase.Dispose(disposing)
		End Sub

		Public Overrides Sub CopyTo(ByVal lpDesPath As String)
			MyBase.CopyTo(lpDesPath)

			' Library copies are decrypted after copying, matching the encryption applied by
			' MoveImageFilesToLibrary.
			If Not Me.Record Is Nothing AndAlso Me.Record.ClkFileInfo Is Nothing AndAlso System.IO.File.Exists(lpDesPath) Then
				'Decrypt the file
				Using cyKM As CvCrypto = New CvCrypto
					cyKM.DecryptFile(lpDesPath)
				End Using
			End If
		End Sub

	End Class

	Public Class LearningObject : Inherits ClkPackage.AttachedFile

		''' <summary>
		''' The EntryPoint and LoraxID properties never return Nothing.
		''' </summary>
		Dim cntEntryPoint As String
		Dim cntLoraxID As String
		Property FileStatus As Integer ' The file avalibility
		Property VersionID As Integer

		Public Sub New()
			Initialize()
		End Sub

		Public Property EntryPoint() As String
			Set(value As String)

				If value Is Nothing Then
					cntEntryPoint = String.Empty
				Else
					cntEntryPoint = value.Trim()
				End If

			End Set
			Get
				If cntEntryPoint Is Nothing Then cntEntryPoint = String.Empty
				Return cntEntryPoint

			End Get
		End Property

		Public Property LoraxID() As String
			Set(value As String)

				If value Is Nothing Then
					cntLoraxID = String.Empty
				Else
					cntLoraxID = value.Trim()
				End If

			End Set
			Get
				If cntLoraxID Is Nothing Then cntLoraxID = String.Empty
				Return cntLoraxID

			End Get
		End Property

		''' <summary>
		''' Release all the resource of attachment
		''' </summary>
		''' <remarks></remarks>
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			MyBase.Dispose(disposing)
		End Sub

		Public Overrides Sub CopyTo(ByVal lpDesPath As String)

			MyBase.CopyTo(lpDesPath)

			' Library copies are decrypted in place; package content is written as read.
			If Not Me.Record Is Nothing AndAlso Me.Record.ClkFileInfo Is Nothing AndAlso System.IO.File.Exists(lpDesPath) Then
				'Decrypt the file
				Using cyKM As CvCrypto = New CvCrypto()
					cyKM.DecryptFile(lpDesPath)
				End Using
			End If
		End Sub

		''' <summary>
		''' Initiate the instance of LearningObject class
		''' </summary>
		''' <remarks></remarks>
		Protected Sub Initialize()
			FileStatus = 0
			VersionID = 0
			cntEntryPoint = String.Empty
			cntLoraxID = String.Empty
		End Sub
	End Class

	''' <summary>
	''' Represents a podcast episode.
	''' </summary>
	Public Class PodcastEpisode : Inherits ClkPackage.AttachedFile

		Public Property SourceURL As String

		Public Property PublishDate As String

		Public Property Description As String

		Public Property Enabled As Boolean

		Public Property Status As Integer

		Public Sub New()
			' Strings start empty rather than Nothing.
			Me.SourceURL = String.Empty
			Me.PublishDate = String.Empty
			Me.Description = String.Empty
			Me.Enabled = False
			Me.Status = 0
		End Sub

	End Class

	''' <summary>
	''' Class used to store clk resource information
	''' </summary>
	''' <remarks></remarks>
	Public Class Resource : Inherits ClkPackage.AttachedFile

		Public Sub New()
			strChecksum = String.Empty
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			MyBase.Dispose(disposing)
		End Sub

		Public Overrides Function GetMetaSeed() As String
			Dim metaSeed As String = String.Empty

			' Like Chapter, the checksum is included so content changes alter the seed.
			metaSeed += MyBase.GetMetaSeed() + strChecksum
			Return metaSeed
		End Function

	End Class

	''' <summary>
	''' Class used to store clk XML meta data
	''' </summary>
	''' <remarks></remarks>
	Public Class Xml : Inherits ClkPackage.AttachedFile

		Public Sub New()
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			MyBase.Dispose(disposing)
		End Sub

	End Class

End Class

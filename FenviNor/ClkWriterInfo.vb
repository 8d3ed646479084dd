''' <summary>
''' Holds the state shared while one package file is written: the output stream and its writer, the
''' footer text, and the metadata dataset. Nothing here closes the stream or the writer.
''' </summary>
Friend Class ClkWriterInfo

#Region " Fields "

	'The strat postion of DB stream in zip file.
	Private lngStreamSectionStartPosition As Long = 0
	'The footer infor that need be inserted into zip file.
	Private strFooter As String = String.Empty
	'The stream handle of target Elvaria zip file.
	Private hdlClkFileStream As IO.FileStream
	'Helper tool to write file
	Private hdlClkFileWriter As IO.BinaryWriter
	'Datatable info
	Private hdlDsInfo As New ElvaRiaVideo

#End Region

#Region " Properties "

	Friend Property StreamStartPosition() As Long
		Get
			Return lngStreamSectionStartPosition
		End Get
		Set(ByVal value As Long)
			lngStreamSectionStartPosition = value
		End Set
	End Property

	Friend Property Footer() As String
		Get
			Return strFooter
		End Get
		Set(ByVal value As String)
			strFooter = value
		End Set
	End Property

	Friend Property ClkFileStream() As IO.FileStream
		Get
			Return hdlClkFileStream
		End Get
		Set(ByVal value As IO.FileStream)
			hdlClkFileStream = value
		End Set
	End Property

	Friend Property ClkFileWriter() As IO.BinaryWriter
		Get
			Return hdlClkFileWriter
		End Get
		Set(ByVal value As IO.BinaryWriter)
			hdlClkFileWriter = value
		End Set
	End Property

	Friend ReadOnly Property MetaData() As ElvaRiaVideo
		Get
			Return hdlDsInfo
		End Get
	End Property

#End Region

#Region " Contructor "

	Friend Sub New()
		' With constraints off, rows can be added in any order without key or relation checks
		' failing before the data is complete.
		hdlDsInfo.EnforceConstraints = False
		hdlClkFileStream = Nothing
		hdlClkFileWriter = Nothing
	End Sub
#End Region

End Class

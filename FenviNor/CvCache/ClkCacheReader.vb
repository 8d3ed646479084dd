' Copies cached-file entries from a package footer onto an already loaded ClkPackage. The footer
' arrives as a flat string array in groups of four: a flag, a location, a file name and a size.
' Three passes over the array, in order, attach the cover image, the chapter video caches and the
' chapter thumbnails, and each pass picks out only its own flags. Failures are logged per group
' and skipped, so one bad group does not stop the others, while thread aborts are always rethrown.
' The disposal methods only mark the instance as disposed.
Imports FenviNor.ElvaRiaPackage
Imports FenviNor.ElvaRiaPackage.ClkPackage
Imports FenviNor.ElvaRiaPackage.ClkPackage.Chapter
Imports FenviNor.Extensions
Imports FenviNor.Log

Namespace CvCache
Friend Class ClkCacheReader
	Implements IDisposable

#Region " Fields "
	Private blDisposed As Boolean = False
#End Region

#Region " Constructors "
	Friend Sub New()
	End Sub
#End Region

#Region " Functions "
	''' <summary>
	''' The class holds no resources, so disposal only sets the flag.
	''' </summary>
	Protected Overridable Sub Dispose(ByVal blDisposed As Boolean)
		If Not Me.blDisposed Then
		End If
		Me.blDisposed = True
	End Sub

	Public Sub Dispose() Implements System.IDisposable.Dispose
		Me.Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	Friend Sub FillCachedData(ByVal lpDesClkPkg As ClkPackage, _
		ByVal lpArrFooterInfo() As String)
		Try
			' These throws are caught by the handler below and only logged, so a null argument
			' leaves the package unchanged and the caller sees no exception.
			If lpDesClkPkg Is Nothing Then
				Throw New NullReferenceException("{A15319AA-F347-4626-A3D8-26A5D22D3A4C}")
			End If

			If lpArrFooterInfo Is Nothing Then
				Throw New NullReferenceException("{9445CBF2-C5D3-4100-BEDB-DEAE3E1B8209}")
			End If

			'Cover image.
			FillCachedCoverImage(lpDesClkPkg, lpArrFooterInfo)

			'Videos.
			FillCachedVideos(lpDesClkPkg, lpArrFooterInfo)

			'Thumbnail
			FillCachedThumbnails(lpDesClkPkg, lpArrFooterInfo)

		Catch threadEx As Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, Nothing,
				"{38FE6F87-FFF9-4f03-8F15-13567379C098}")
		End Try
	End Sub

	Private Sub FillCachedCoverImage(ByVal lpDesClkPkg As ClkPackage,
		ByVal lpArrFooterInfo() As String)
		Try
			Dim attCvr As ClkPackage.AttachedFile = Nothing

			' Cached cover data is attached only when the package already has a cover with a
			' non-negative location.
			If lpDesClkPkg.CoverImage Is Nothing OrElse
				 lpDesClkPkg.CoverImage.Location < 0 Then
				Return
			End If

			' Step 4 walks one group per iteration; if the array length is not a multiple of four,
			' the last partial group raises an index error that is logged and skipped.
			For intFooterIndex As Integer = 0 To lpArrFooterInfo.Length - 1 Step 4
				Try
					If String.Compare(lpArrFooterInfo(intFooterIndex).Trim, _
						"cic") = 0 Then
						attCvr = New ClkPackage.AttachedFile
						attCvr.Record = lpDesClkPkg
						attCvr.Location = lpArrFooterInfo(intFooterIndex + 1)
						' For a file name "front.jpg" the title is "front" and the extension
						' ".jpg"; location and size are converted from the footer strings
						' implicitly.
						attCvr.Title = IO.Path.GetFileNameWithoutExtension(lpArrFooterInfo(intFooterIndex + 2))
						attCvr.Extension = IO.Path.GetExtension(lpArrFooterInfo(intFooterIndex + 2))
						attCvr.Size = lpArrFooterInfo(intFooterIndex + 3)
						lpDesClkPkg.CoverImage.CachedData = attCvr

						' Only the first matching group is used.
						Exit For
					End If
				Catch threadEx As Threading.ThreadAbortException
					Throw
				Catch ex As Exception
					LoggerManager(Of CvLogger).RecordMessage(ex,
						String.Format("Error occurred while reading footer array for subtitle. Item Index: {0}",
							intFooterIndex),
						"{70511113-161B-43cc-A141-549231EEB105}")
				End Try
			Next
		Catch threadEx As Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, Nothing,
				"{0C4025F0-5982-495f-86C1-94ED5BD4E1B8}")
		End Try
	End Sub

	Private Sub FillCachedVideos(ByVal clkPkg As ClkPackage,
		ByVal footers() As String)
		Try
			Dim strFlagFromFooter As String
			Dim lngSectionLocation As Long
			Dim lngSectionSize As Long
			Dim strPartExtension As String
			Dim strPartTitle As String
			Dim strPartName As String
			Dim strFile As String

			For i As Integer = 0 To footers.Length - 1 Step 4
				Try
					Dim intPartID As Integer
					strFlagFromFooter = footers(i).Trim
					' All four fields are parsed before the flag is checked, so a group of any
					' flag with a non-numeric location or size is logged and skipped here.
					lngSectionLocation = CLng(footers(i + 1))
					strFile = footers(i + 2)
					lngSectionSize = CLng(footers(i + 3))

					strPartName = IO.Path.GetFileNameWithoutExtension(strFile)
					intPartID = 0
					' The chapter ID comes from the file name, e.g. "3.mp4" gives 3; a non-numeric
					' name leaves the ID at 0 instead of failing.
					Integer.TryParse(strPartName, intPartID)

					strPartTitle = strPartName
					strPartExtension = IO.Path.GetExtension(strFile)

					If String.Compare(strFlagFromFooter, _
							  "vc") = 0 Then 'video chapter
						Dim video As ClkPackage.Chapter = Nothing

						video = New ClkPackage.Chapter With {
							.Record = clkPkg,
							.ID = intPartID,
							.Location = lngSectionLocation,
							.Title = strPartTitle,
							.Extension = strPartExtension,
							.Size = lngSectionSize
						}

						' Every chapter with this ID receives the entry, not just the first one.
						For Each cptVid As ClkPackage.Chapter In clkPkg.Chapters
							If (cptVid.ID = video.ID) Then
								cptVid.CachedData = video
							End If
						Next

					ElseIf String.Compare(strFlagFromFooter,
							   "vco") = 0 Then 'cache version of video chapter
						Dim oCache As New ClkPackage.ContentCache With {
							.Record = clkPkg,
							.ID = intPartID,
							.Location = lngSectionLocation,
							.Title = strPartTitle,
							.Extension = strPartExtension,
							.Size = lngSectionSize
						}

						' Only the first chapter with this ID is updated; "vc" and "vco" groups
						' for the same ID both write CachedData, so the later group in the array
						' wins.
						Dim cptVid As ClkPackage.Chapter = clkPkg.Chapters.FirstOrDefault(Function(c) c.ID = intPartID)
						If cptVid IsNot Nothing Then
							cptVid.CachedData = oCache
						End If
					End If
				Catch threadEx As Threading.ThreadAbortException
					Throw
				Catch ex As Exception
					LoggerManager(Of CvLogger).RecordMessage(ex,
						String.Format("Error occurred while reading footer array for cached vidoe. Item Index: {0}",
							i),
						"{74F0C25B-6244-4c6d-91C9-4A221DDAB9CD}")
				End Try
			Next
		Catch threadEx As Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, Nothing,
				"{B45ADC45-22F3-46e5-A92C-930D4B209948}")
		End Try
	End Sub

	Private Sub FillCachedThumbnails(ByVal lpDesClkPkg As ClkPackage,
		ByVal lpArrFooterInfo() As String)
		Try
			Dim intFooterIndex As Integer
			Dim attCache As ClkPackage.AttachedFile = Nothing

			For intFooterIndex = 0 To lpArrFooterInfo.Length - 1 Step 4
				Try
					If String.Compare(lpArrFooterInfo(intFooterIndex).Trim, _
						"vct") = 0 Then
						attCache = New ClkPackage.AttachedFile
						attCache.Record = lpDesClkPkg
						' Unlike the video pass, a non-numeric file name throws here, so the
						' thumbnail group is logged and skipped rather than matched to ID 0.
						attCache.ID = CInt(IO.Path.GetFileNameWithoutExtension(lpArrFooterInfo(intFooterIndex + 2)))
						attCache.Location = lpArrFooterInfo(intFooterIndex + 1)
						attCache.Title = IO.Path.GetFileNameWithoutExtension(lpArrFooterInfo(intFooterIndex + 2))
						attCache.Extension = IO.Path.GetExtension(lpArrFooterInfo(intFooterIndex + 2))
						attCache.Size = CLng(lpArrFooterInfo(intFooterIndex + 3))

						'Match it to each video part.
						For Each cptVid As ClkPackage.Chapter In lpDesClkPkg.Chapters
							Try
								' Only the first chapter whose ID matches gets the thumbnail.
								If cptVid.ID = attCache.ID Then
									cptVid.Thumbnail = attCache
									Exit For
								End If
							Catch threadEx As Threading.ThreadAbortException
								Throw
							Catch ex As Exception
								LoggerManager(Of CvLogger).RecordMessage(ex,
									String.Format("Error occurred while getting thumbnail for cached file. Record: {0}; Chapter: {1}",
										lpDesClkPkg.Title,
										cptVid.Title),
									"{1DA83EC3-99EC-43c4-A3A6-690B7A4B9482}")
							End Try
						Next
					End If
				Catch threadEx As Threading.ThreadAbortException
					Throw
				Catch ex As Exception
					LoggerManager(Of CvLogger).RecordMessage(ex,
						String.Format("Error occurred while reading footer array for subtitle. Item Index: {0}",
							intFooterIndex),
						"{70511113-161B-43cc-A141-549231EEB105}")
				End Try
			Next
		Catch threadEx As Threading.ThreadAbortException
			Throw
		Catch ex As Exception
			LoggerManager(Of CvLogger).RecordMessage(ex, Nothing,
				"{4A8DBB9E-9A0D-441e-8B3A-CF99E3B88CEE}")
		End Try
	End Sub

#End Region

End Class
End Namespace

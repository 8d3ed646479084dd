' Decides whether a library database record can be marked as served from the local cache. If it
' can, the record's video row gets cache playback and embed links, and its Cached status bit is
' set. UpdateRecordCacheInfo drives the flow: it validates the package, asks IsCacheEnabled (a
' service check plus registry settings), then calls CreateCacheLink and UpdateRecordHomeStatus in
' that order against the database at DatabasePath. IsCompatible separately probes the schema for
' the columns these updates need. It consults a compatibility status shared by all instances,
' which ResetDatabaseCompatibilityStatus returns to Unknown. Each Database object a method opens
' is disposed in its Finally block.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Data
Imports FenviNor.Log
Imports FenviNor.CvDbConstants

Namespace CvCache

	Friend Class CvdbCacheWriterInfoController
		Implements IDisposable

		''' <summary>
		''' Three-state result of the schema check; Unknown means there is no stored answer, so
		''' IsCompatible probes the database.
		''' </summary>
		Private Enum DatabaseCompatibility
			Unknown
			Compatible
			Incompatible
		End Enum

		Private blDisposed As Boolean = False 'state flag, True means object has been disposed 

		''' <summary>
		''' Stays Nothing until DatabasePath is assigned. The database methods read this field
		''' directly, so the path must be set before UpdateRecordCacheInfo or IsCompatible is
		''' called.
		''' </summary>
		Private strDbPath As String = Nothing

		''' <summary>
		''' Shared by every instance in the process, so one reset or assignment affects all
		''' controllers.
		''' </summary>
		Private Shared intDbCompatibility As DatabaseCompatibility = DatabaseCompatibility.Unknown

		'Accessors
		'----------------------------------------------------

		Friend Property DatabasePath() As String
			Get
				' Callers never see Nothing; an unassigned path reads as an empty string.
				If Me.strDbPath Is Nothing Then Return String.Empty
				Return Me.strDbPath
			End Get
			Set(ByVal lpDatabasePath As String)
				Dim lpDbFile As FileInfo = Nothing

				' Nothing and empty input both store an empty string rather than Nothing.
				If lpDatabasePath Is Nothing Then
					Me.strDbPath = String.Empty
				ElseIf lpDatabasePath.Length = 0 Then
					Me.strDbPath = String.Empty
				Else
					' FileInfo turns a relative path into an absolute one based on the current
					' directory; the file need not exist.
					lpDbFile = New FileInfo(lpDatabasePath)

					Me.strDbPath = lpDbFile.FullName
				End If
			End Set
		End Property

		'Constructor
		'------------------------------------------------------------

		Friend Sub New()
			'property and variable initialization
			Me.blDisposed = False
			Me.strDbPath = Nothing
		End Sub

		'Destructor
		'------------------------------------------------------------
		Protected Overridable Overloads Sub Dispose( _
			ByVal blDisposed As Boolean)

			' The parameter shares the field's name, so Me. is what selects the field here; the
			' argument itself is never consulted.
			If Me.blDisposed = False Then
				'dispose resources here
			End If

			Me.blDisposed = True
		End Sub

		Public Overloads Sub Dispose() Implements IDisposable.Dispose
			Me.Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

		'Friend Regions
		'------------------------------------------------------------

		Friend Shared Sub ResetDatabaseCompatibilityStatus()
			Try
				' Once the status is Unknown, the next IsCompatible call probes the database
				' schema again instead of using the shared answer.
				intDbCompatibility = DatabaseCompatibility.Unknown

			Catch ex As System.Threading.ThreadAbortException
				Throw
			Catch ex As Exception
				LoggerManager(Of CvLogger).RecordMessage(ex, , "{749A7124-AF80-4e2a-B91D-AC0E67C2BB24}")
			End Try
		End Sub

		''' <summary>
		''' Exceptions are logged, not thrown, so callers get no signal of failure.
		''' </summary>
		Friend Sub UpdateRecordCacheInfo(ByVal lpSrcClkPkg As ClkPackage)
			Try
				' A missing package or one with a zero or negative ID is ignored before the
				' costlier service and registry checks run.
				If lpSrcClkPkg Is Nothing Then Exit Sub

				'ClkPackage ID
				'-------------------------------------------------------------
				If lpSrcClkPkg.ID <= 0 Then Exit Sub

				'Database compatibility
				'-------------------------------------------------------------
				If Me.IsCacheEnabled = False Then
					' Leaves the record untouched. Past this point the Cached bit is set whether
					' or not CreateCacheLink found a row to update, since its result is ignored.
					Exit Sub
				End If

				'Create cache link
				'------------------------------------------------------------
				Me.CreateCacheLink(lpSrcClkPkg.ID)

				'Update record's home status
				'-------------------------------------------------------------
				Me.UpdateRecordHomeStatus(lpSrcClkPkg.ID, HomeStatus.Cached, True)
			Catch ex As System.Threading.ThreadAbortException
				Throw
			Catch ex As Exception
				LoggerManager(Of CvLogger).RecordMessage(ex, , "{1FB0D088-C4B6-42e3-AF56-4FEDE9023756}")
			End Try
		End Sub

		''' <summary>
		''' While the shared status is Unknown, the answer comes from probing the schema on every
		''' call. Compatible gives True without touching the database, and Incompatible gives False.
		''' </summary>
		Friend Function IsCompatible() As Boolean
			Dim lpDbTransferCopy As ElvaRiaVideo = Nothing
			Dim lpCacheLuDb As Database = Nothing

			Try
				If intDbCompatibility = DatabaseCompatibility.Unknown Then
					' The typed dataset only supplies table and column names here, so the probe
					' follows the dataset's schema definition.
					lpDbTransferCopy = New ElvaRiaVideo
					lpDbTransferCopy.EnforceConstraints = False

					lpCacheLuDb = New Database
					' Read-only access suffices because the probe only inspects the schema.
					lpCacheLuDb.IsReadOnly = True
					lpCacheLuDb.DataSource = Me.strDbPath

					' Both the video URL column and the chapter checksum column must exist. The
					' first missing one returns False, and the Finally block still disposes both
					' objects.
					If lpCacheLuDb.HasColumn( _
						lpDbTransferCopy.CV_Videos.TableName, _
						lpDbTransferCopy.CV_Videos.HomeURLColumn.ColumnName) = False Then Return False

					If lpCacheLuDb.HasColumn( _
						lpDbTransferCopy.CV_VideoChapters.TableName, _
						lpDbTransferCopy.CV_VideoChapters.ChecksumColumn.ColumnName) = False Then Return False

					Return True
				Else
					If intDbCompatibility = DatabaseCompatibility.Compatible Then Return True
				End If

				' Reached only when the shared status is Incompatible.
				Return False
			Catch ex As System.Threading.ThreadAbortException
				Throw
			Catch ex As Exception
				LoggerManager(Of CvLogger).RecordMessage(ex, , "{2920823B-02EB-4425-8CB1-2D552C69CADE}")
				' Any probing error is reported as incompatible rather than thrown.
				Return False
			Finally
				If lpCacheLuDb Is Nothing = False Then lpCacheLuDb.Dispose()
				If lpDbTransferCopy Is Nothing = False Then lpDbTransferCopy.Dispose()
			End Try
		End Function

		'Private Regions
		'------------------------------------------------------------

		Private Function IsCacheEnabled() As Boolean
			' Needs the upload service installed. With local caching on, it then needs a non-empty
			' cache server address, otherwise a non-empty wireless licence value. Example: service
			' present, LocalCacheEnabled absent (read as 1) and a blank CacheServerAddress gives
			' False.
			Try
				If Me.IsHomeServiceInstalled = False Then Return False
				If Me.IsLocalCacheEnabled = True Then
					Return (Me.GetCacheHostServerAddress.Length > 0)
				Else
					' Also taken when the home registry key is missing, because
					' IsLocalCacheEnabled returns False then.
					Return (Me.GetWirelessKey.Length > 0)
				End If
			Catch ex As System.Threading.ThreadAbortException
				Throw
			Catch ex As Exception
				LoggerManager(Of CvLogger).RecordMessage(ex, , "{2B0ACBEA-2B4A-4205-810B-1559DC15F5A1}")
				Return False
			End Try
		End Function

		''' <summary>
		''' Any failure of the service lookup is logged and counted as not installed.
		''' </summary>
		Private Function IsHomeServiceInstalled() As Boolean
			Try

				Using lpNetApi As New CvNetEx
					Return lpNetApi.IsServiceInstalled( _
						"ElvaRia Online Upload Service")
				End Using

			Catch ex As Exception
				LoggerManager(Of CvLogger).RecordMessage(ex, , "{3C526465-4F10-43E4-8B3C-AE2FFF1AFF27}")
				Return False
			End Try
		End Function

		''' <summary>
		''' True only when the key exists and its value parses to a positive integer; a missing key
		''' falls through to False.
		''' </summary>
		Private Function IsLocalCacheEnabled() As Boolean
			Try
				Using lpRegKey As Microsoft.Win32.RegistryKey = _
					  Microsoft.Win32.Registry.LocalMachine.OpenSubKey( _
					  "SOFTWARE\ElvaRia\ElvaRia Home", False)

					If lpRegKey Is Nothing = False Then
						' A missing value defaults to 1, so an existing key without it means
						' enabled. TryParse sets the result to 0 when the text is not a number, so
						' a value such as "yes" disables caching.
						Dim intCacheEnabled As Integer = 1

						Integer.TryParse( _
							CStr(lpRegKey.GetValue("LocalCacheEnabled", 1)), _
							intCacheEnabled)

						If intCacheEnabled > 0 Then Return True
					End If
				End Using

				Return False
			Catch ex As Exception
				LoggerManager(Of CvLogger).RecordMessage(ex, , "{00DEEC04-2512-4E10-9D04-B02C0F4D404B}")
				Return False
			End Try
		End Function

		''' <summary>
		''' A missing key or value yields an empty string. Spaces are trimmed, so a blank entry
		''' counts as absent.
		''' </summary>
		Private Function GetWirelessKey() As String
			Try
				Using lpRegKey As Microsoft.Win32.RegistryKey = _
					Microsoft.Win32.Registry.LocalMachine.OpenSubKey( _
					"SOFTWARE\ElvaRia\ElvaRia Library", False)

					If lpRegKey Is Nothing = False Then
						Return CStr(lpRegKey.GetValue("WirelessLicence", String.Empty)).Trim
					End If
				End Using

				Return String.Empty
			Catch ex As Exception
				LoggerManager(Of CvLogger).RecordMessage(ex, , "{21C829DC-72C6-4F83-9467-9D5CAAEDF3BA}")
				Return String.Empty
			End Try
		End Function

		''' <summary>
		''' Reads the same key as IsLocalCacheEnabled; both IsCacheEnabled and CreateCacheLink
		''' require this address to be non-empty.
		''' </summary>
		Private Function GetCacheHostServerAddress() As String
			Try
				Using lpRegKey As Microsoft.Win32.RegistryKey = _
					Microsoft.Win32.Registry.LocalMachine.OpenSubKey( _
					"SOFTWARE\ElvaRia\ElvaRia Home", False)

					If lpRegKey Is Nothing = False Then
						Return CStr(lpRegKey.GetValue("CacheServerAddress", String.Empty)).Trim
					End If
				End Using

				Return String.Empty
			Catch ex As Exception
				LoggerManager(Of CvLogger).RecordMessage(ex, , "{A2541645-C731-4FBD-8AA7-12AF311B738F}")
				Return String.Empty
			End Try
		End Function

		''' <summary>
		''' Sets or clears one flag in the bit-field HomeStatus column. It reports whether the
		''' statement ran without error, not whether a row changed.
		''' </summary>
		Private Function UpdateRecordHomeStatus( _
			ByVal recordId As Integer, ByVal recordHomeStatus As HomeStatus, ByVal isSet As Boolean) As Boolean
			Dim rowsCount As Integer = 0, strSQL As String = String.Empty, lpDataProc As Database = Nothing
			Try
				lpDataProc = New Database(strDbPath)

				'SET
				If isSet = True Then
					' (HomeStatus \ flag) MOD 2 reads the flag's bit, so setting only touches rows
					' where it is clear. With a power-of-two flag of 4 and HomeStatus 9: 9 \ 4 =
					' 2, and 2 MOD 2 = 0, so the row matches and becomes 13. A repeat call sees 13
					' \ 4 = 3, which is odd, and skips.
					strSQL = "UPDATE CV_Videos SET HomeStatus = HomeStatus + {0} WHERE ID = {1} AND (HomeStatus \ {2}) MOD 2 = 0 "
					strSQL = String.Format(strSQL, CInt(recordHomeStatus), recordId, CInt(recordHomeStatus))
				Else
					' Only rows whose bit is set match, so the subtraction never removes a bit
					' that was not there.
					strSQL = "UPDATE CV_Videos SET HomeStatus = HomeStatus - {0} WHERE ID = {1} AND (HomeStatus \ {2}) MOD 2 = 1 "
					strSQL = String.Format(strSQL, CInt(recordHomeStatus), recordId, CInt(recordHomeStatus))
				End If

				rowsCount = lpDataProc.ExecuteNonQuery(strSQL)

				' Zero rows (unknown ID, or bit already in the requested state) is silent; exactly
				' one changed row is logged.
				If rowsCount = 0 Then
				ElseIf rowsCount = 1 Then
					LoggerManager(Of CvLogger).RecordMessage(Nothing, String.Format( _
						"Record status updated. ID: {0}; Status: {1}; Set: {2}", recordId, recordHomeStatus, isSet), _
						"{31374A74-54BE-435c-B3D3-50C9514D24B4}")
				End If

				Return True
			Catch ex As System.Threading.ThreadAbortException
				Throw
			Catch ex As Exception
				LoggerManager(Of CvLogger).RecordMessage(ex, String.Format( _
					"Error occurred while updating a record's status.  ID: {0}; Status: {1}; Set: {2}", _
					recordId, recordHomeStatus, isSet), "{97320529-C94E-4108-B49C-F4B707596B25}")
				Return False
			Finally
				If lpDataProc Is Nothing = False Then
					lpDataProc.Dispose()
				End If
			End Try
		End Function

		''' <summary>
		''' Returns True only after a matching row was loaded, both links rewritten and the change
		''' saved. No host address or no matching row returns False without writing.
		''' </summary>
		Private Function CreateCacheLink(ByVal intRecordId As Integer) As Boolean
			Dim blNoException As Boolean = True
			Dim strSQL As String = String.Empty
			Dim lpLibraryAddress As String = String.Empty
			Dim lpUrl As String = String.Empty
			Dim lpEmbeddedLink As String = String.Empty
			Dim lpDbTransferCopy As ElvaRiaVideo = Nothing
			Dim lpDataProc As Database = Nothing

			Try
				lpLibraryAddress = Me.GetCacheHostServerAddress
				If lpLibraryAddress.Length = 0 Then Return False

				lpDbTransferCopy = New ElvaRiaVideo
				' With constraints off, loading one table of the typed dataset does not fail on
				' relations to tables that stay empty.
				lpDbTransferCopy.EnforceConstraints = False

				With lpDbTransferCopy
					lpDataProc = New Database(Me.strDbPath)

					Try
						' Picks a video row whose Cached bit is clear, whose ElvaRiaOnline bit is
						' set, and which lacks its URL or embed link. Both links are rewritten
						' even when only one was empty.
						strSQL = "SELECT * FROM CV_Videos " & _
							"WHERE ID = {0} AND ObjectTypeID = {1} AND (HomeStatus \ {2}) MOD 2 = 0 AND (HomeStatus \ {3}) MOD 2 = 1 " & _
							"AND (HomeUrl = '' OR HomeUrl IS NULL OR HomeEmbeddedLink = '' OR HomeEmbeddedLink IS NULL) "
						strSQL = String.Format(strSQL, intRecordId, _
							CInt(ClkPackage.ObjectType.Video), CInt(HomeStatus.Cached), CInt(HomeStatus.ElvaRiaOnline))

						' The inner handler logs a query failure and rethrows, so the outer
						' handler logs it again and returns False.
						lpDataProc.Fill(CType(lpDbTransferCopy, DataSet), .CV_Videos.TableName, strSQL)
					Catch ex As System.Threading.ThreadAbortException
						Throw
					Catch ex As Exception
						LoggerManager(Of CvLogger).RecordMessage(ex, String.Format( _
						   "Error occurred while getting the library record to update its cache link. ID: {0}", _
						   intRecordId), "{209B9550-3265-4f1a-BCB8-2FF29C88AC82}")
						Throw
					End Try

					' No row means the ID is absent, the record is not a video, the Cached bit is
					' already set, the online bit is missing, or both links are already present.
					If .CV_Videos.Rows.Count = 0 Then Return False

					With DirectCast(.CV_Videos.Rows(0), ElvaRiaVideo.CV_VideosRow)
						'Create cache link
						'---------------------------------------------------------------
						lpUrl = "http://{93618D1C-71E3-4119-8AF7-4F62B78DF099}:{92C528F7-4190-4d7c-B76D-5564655F02B4}/Player.htm?{A1778BA9-72A9-4a71-85BC-7F16F52BD470}"
						lpUrl = lpUrl.Replace("{93618D1C-71E3-4119-8AF7-4F62B78DF099}", lpLibraryAddress)
						lpUrl = lpUrl.Replace("{92C528F7-4190-4d7c-B76D-5564655F02B4}", CStr(CvWebConstants.LIBRARY_SERVER_SERVICE_PORT))
						lpUrl = lpUrl.Replace("{A1778BA9-72A9-4a71-85BC-7F16F52BD470}", intRecordId.ToString)

						.HomeURL = lpUrl

						'Create embedded link
						'---------------------------------------------------------------
						lpEmbeddedLink = "<script src=""http://{93618D1C-71E3-4119-8AF7-4F62B78DF099}:{92C528F7-4190-4d7c-B76D-5564655F02B4}/e.js?{A1778BA9-72A9-4a71-85BC-7F16F52BD470}""></script>"
						' Uses the same three tokens, giving a script tag that loads e.js?42 from
						' the same host and port.
						lpEmbeddedLink = lpEmbeddedLink.Replace("{93618D1C-71E3-4119-8AF7-4F62B78DF099}", lpLibraryAddress)
						lpEmbeddedLink = lpEmbeddedLink.Replace("{92C528F7-4190-4d7c-B76D-5564655F02B4}", CStr(CvWebConstants.LIBRARY_SERVER_SERVICE_PORT))
						lpEmbeddedLink = lpEmbeddedLink.Replace("{A1778BA9-72A9-4a71-85BC-7F16F52BD470}", intRecordId.ToString)

						.HomeEmbeddedLink = lpEmbeddedLink
					End With

					Try
						' Writes the modified row back to CV_Videos; a failure is logged here and
						' again by the outer handler, which returns False.
						lpDataProc.Update(lpDbTransferCopy, .CV_Videos.TableName)
					Catch ex As System.Threading.ThreadAbortException
						Throw
					Catch ex As Exception
						LoggerManager(Of CvLogger).RecordMessage(ex, String.Format( _
							"Error occurred while updating record's cache links. ID: {0}", _
							intRecordId), "{2BD5BCC1-A31D-4a68-9B30-17A8DB4F2418}")
						Throw
					End Try

					' blNoException is never changed, so reaching this line returns True.
					Return blNoException
				End With

			Catch ex As System.Threading.ThreadAbortException
				Throw
			Catch ex As Exception
				LoggerManager(Of CvLogger).RecordMessage(ex, String.Format( _
					"Error occurred while creating cache link. ID: {0}", intRecordId), _
					"{BF1059F2-F4FE-40cf-A5C5-22C22B7D6491}")
				' Any error, including the rethrown inner ones, ends as False, and the Finally
				' block disposes both the database object and the dataset.
				Return False
			Finally
				If lpDataProc Is Nothing = False Then
					lpDataProc.Dispose()
				End If

				If lpDbTransferCopy Is Nothing = False Then
					lpDbTransferCopy.Dispose()
				End If
			End Try
		End Function
	End Class
End Namespace

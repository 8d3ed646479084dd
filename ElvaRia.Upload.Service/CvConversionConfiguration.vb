Imports CaptureAndConvert.Utilities
Imports ElvaRia.Upload.Service.Log

' This class is to save and compare current installed conversion configuration to determine whether
' the version in the installation files is newer.
' ONLY Windows service can use this class since it needs elevated access to save data to registry
' and Windows folder.
Friend Class CvConversionConfiguration
    Implements IDisposable

    ''' <summary>
    ''' Registry value name under HKLM SOFTWARE\ElvaRia\ElvaRia Home. The save and read methods
    ''' below both use this name, so changing it makes the next comparison see no saved value.
    ''' </summary>
    Private Const REG_CONVERSION_CONFIGURATION As String = "ConversionConfiguration"
    Private Const DIVX_DLL_NAME As String = "DivX.dll"
    ''' <summary>
    ''' This only records that Dispose ran. The class holds no resources, and no method checks this
    ''' flag before working.
    ''' </summary>
    Private blDisposed As Boolean

    Public ReadOnly Property Disposed() As Boolean
        Get
            Return Me.blDisposed
        End Get
    End Property

    Public Sub New()
        Me.blDisposed = False
    End Sub

    ' Protected Implementation of Dispose pattern. 
    Protected Overridable Sub Dispose(ByVal blDisposing As Boolean)
        ' Nothing is owned, so disposal only sets the flag, and calling Dispose more than once
        ' does no harm.
        If Not Me.blDisposed Then
            'Nothing to do
        End If
        Me.blDisposed = True
    End Sub

    ' Implement IDisposable.
    ' Do not make this method virtual.
    ' A derived class should not be able to override this method.
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)

        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Indicate whether conversion configuration previously saved into registry 
    ''' is the same as present one.
    ''' Note: If the current conversion configuration is lost somehow (i.e. accidentally 
    '''     deleted in one of necessary component configuration files), this method will treat all
    '''     requists as changed, no matter what prevous configuration in registry says.
    ''' Note: If there is error during checking process, this method treats the request
    '''     as a changed configuration to ensure access is granted.
    ''' </summary>
    ''' <returns>
    '''  false: configuration is the same
    '''  true:  configuration is changed or there is error/uncertainty.
    ''' </returns>
    Public Function IsConversionConfigurationChanged() As Boolean
        ' Starts as True so that any path that skips the comparison reports a change.
        Dim blChanged As Boolean = True
        Dim strPrevConfig As String = String.Empty
        Dim strCurConfig As String = String.Empty

        ' The ThreadAbortException handlers in this class rethrow so that an abort from
        ' ServiceMain.OnStop is not logged as an error by the general handler. The runtime
        ' re-raises the abort at the end of any catch block anyway.
        Try
            strPrevConfig = Me.GetPreviousConversionConfiguration()
            strCurConfig = Me.GetCurrentConversionConfiguration()


            ' This is a case-sensitive comparison of two hash strings. Any change in a hashed file
            ' gives a different current string.
            If strCurConfig.Length > 0 AndAlso String.Compare(strPrevConfig, strCurConfig, False) = 0 Then
                blChanged = False
            End If

            Return blChanged
        Catch exTA As Threading.ThreadAbortException
            'Do nothing to let thread be aborted
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{0AB2515C-605A-4621-8EAE-6E6273BB7040}")
            ' An error counts as a change, following the fail-open rule in the summary.
            Return True
        End Try

    End Function

    ''' <summary>
    ''' Writes the current hash under HKLM. This needs write access to LocalMachine, which the
    ''' service has when it runs under the LocalSystem account set in ProjectInstaller.
    ''' </summary>
    Public Function SaveCurrentConversionConfiguration() As Boolean
        Dim blSucceed As Boolean = False
        Dim strCurConfig As String = String.Empty
        Dim rkpCfg As Microsoft.Win32.RegistryKey = Nothing

        Try
            strCurConfig = Me.GetCurrentConversionConfiguration()

            ' An empty hash means the calculation failed. Nothing is written, so any earlier saved
            ' value stays in place.
            If strCurConfig.Length > 0 Then
                ' CreateSubKey opens the key if it exists and creates it otherwise. The path must
                ' match the one read in GetPreviousConversionConfiguration.
                rkpCfg = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Home")
                If Not rkpCfg Is Nothing Then
                    rkpCfg.SetValue(Me.REG_CONVERSION_CONFIGURATION, strCurConfig)
                    blSucceed = True
                End If
            End If

            Return blSucceed
        Catch exTA As Threading.ThreadAbortException
            'Do nothing to let thread be aborted
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{69088F17-4263-4901-A24E-00431ABDB2F0}")
            Return False
        Finally
            ' Closing in Finally releases the key handle on both success and failure.
            If Not rkpCfg Is Nothing Then
                rkpCfg.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the saved hash. It returns an empty string when the key is missing, the value is
    ''' missing, or the read throws.
    ''' </summary>
    Private Function GetPreviousConversionConfiguration() As String
        Dim strPrevConvCfg As String = String.Empty
        Dim rkpCfg As Microsoft.Win32.RegistryKey = Nothing

        Try
            ' Opened read-only, because reading does not need write access.
            rkpCfg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Home", False)

            If Not rkpCfg Is Nothing Then
                ' The String.Empty default covers a key that exists without this value.
                strPrevConvCfg = CType(rkpCfg.GetValue(Me.REG_CONVERSION_CONFIGURATION, String.Empty), String)
            End If

            Return strPrevConvCfg
        Catch exTA As Threading.ThreadAbortException
            'Do nothing to let thread be aborted
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{014E928E-F0EB-42db-A13C-C955CB58B451}")
            Return String.Empty
        Finally
            If Not rkpCfg Is Nothing Then
                rkpCfg.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds one hash from the Home service part followed by the System32 part.
    ''' </summary>
    Private Function GetCurrentConversionConfiguration() As String
        Dim strCurConfig As String = String.Empty
        Dim clsCalculator As FenviNor.CvCalculator = Nothing

        Try
            clsCalculator = New FenviNor.CvCalculator()

            ' Order matters here. Swapping the two parts changes the hash, so every previously
            ' saved value would then differ once.
            strCurConfig += Me.GetHomeServiceConfiguration()
            strCurConfig += Me.GetSystem32Configuration()
            ' The concatenated part hashes are hashed again, so only this single string is stored
            ' and compared.
            If strCurConfig.Length > 0 Then
                strCurConfig = clsCalculator.Md5CalcStr(strCurConfig)
            End If

            Return strCurConfig
        Catch exTA As Threading.ThreadAbortException
            'Do nothing to let thread be aborted
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{E65E01FE-4B97-46d5-A4D0-51E15A57F2B4}")
            ' On error this returns an empty string. The comparison always treats that string as
            ' a change.
            Return String.Empty
        Finally
            If Not clsCalculator Is Nothing Then
                clsCalculator.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Checksum of the listed files in the directory from GetHomeServiceExecutableDirPath. An empty
    ''' result, whether from no list, no files found or an error, is logged.
    ''' </summary>
    Private Function GetHomeServiceConfiguration() As String
        Dim strCurConvCfg As String = String.Empty
        Dim strConfigDir As String = String.Empty
        Dim lstConfigFiles As ArrayList = Nothing
        Dim exUtil As FenviNor.CvNetEx = Nothing

        Try
            lstConfigFiles = Me.GetHomeServiceConfigurationFileList()

            ' CvNetEx is only created when there is something to hash.
            If Not lstConfigFiles Is Nothing AndAlso lstConfigFiles.Count > 0 Then
                exUtil = New FenviNor.CvNetEx()
                strConfigDir = exUtil.GetHomeServiceExecutableDirPath()

                strCurConvCfg = Me.GetFileListChecksum(strConfigDir, lstConfigFiles)
            End If

            If strCurConvCfg.Length = 0 Then
                ServiceLog.RecordMessage(Nothing, "Cannot get Home service configuration.", "{C3259C8B-FFBC-4657-B294-F2CFEFC0A950}")
            End If

            Return strCurConvCfg
        Catch exTA As Threading.ThreadAbortException
            'Do nothing to let thread be aborted
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{BCB23C13-C608-470d-BA85-05BD3A1FA4AB}")
            Return String.Empty
        Finally
            If Not exUtil Is Nothing Then
                exUtil.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' File names here are relative to the Home service executable directory. Adding or removing a
    ''' name changes the hash, so the first check after such a change reports a change.
    ''' </summary>
    Private Function GetHomeServiceConfigurationFileList() As ArrayList
        Try
            Dim lstConfigFiles As New ArrayList
            lstConfigFiles.Add("CaptureAndConvert.dll")

            Return lstConfigFiles
        Catch exTA As Threading.ThreadAbortException
            'Do nothing to let thread be aborted
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{7F12086E-2A80-4308-84E8-30E8384A9A9C}")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as the Home part, but names resolve against Environment.SystemDirectory.
    ''' </summary>
    Private Function GetSystem32Configuration() As String
        Dim strCurConvCfg As String = String.Empty
        Dim lstConfigFiles As ArrayList = Nothing

        Try
            lstConfigFiles = Me.GetSystem32ConfigurationFileList()

            If Not lstConfigFiles Is Nothing AndAlso lstConfigFiles.Count > 0 Then
                strCurConvCfg = Me.GetFileListChecksum(Environment.SystemDirectory, lstConfigFiles)
            End If

            If strCurConvCfg.Length = 0 Then
                ServiceLog.RecordMessage(Nothing, "Cannot get System32 configuration.", "{6B3D7085-CEB6-4bfc-B551-8801671C357E}")
            End If

            Return strCurConvCfg
        Catch exTA As Threading.ThreadAbortException
            'Do nothing to let thread be aborted
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{F9148E53-A33B-4460-9F9C-F9E4D5891330}")
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' An empty list adds nothing to the combined string and makes GetSystem32Configuration log its
    ''' message.
    ''' </summary>
    Private Function GetSystem32ConfigurationFileList() As ArrayList
        Dim lstConfigFiles As New ArrayList

        Return lstConfigFiles
    End Function

    ''' <param name="lpStrDirPath">The directory containing listed files.</param>
    ''' <param name="lpHdlLstFiles">The list containing file names.</param>
    ''' <returns>
    ''' Empty string means fail.
    ''' Note, if some files are not available, the checksum will be only for available files. 
    ''' </returns>
    Private Function GetFileListChecksum(ByVal lpStrDirPath As String, ByVal lpHdlLstFiles As ArrayList) As String
        Dim strCurFilePath As String = String.Empty
        Dim strMd5Str As String = String.Empty
        Dim clsMd5Calc As FenviNor.CvCalculator = Nothing

        Try
            If Not lpHdlLstFiles Is Nothing AndAlso lpHdlLstFiles.Count > 0 Then

                clsMd5Calc = New FenviNor.CvCalculator

                ' Files are hashed in list order and their hashes concatenated, so reordering the
                ' list changes the result. For example, files A and B give Md5CalcStr(hash(A) &
                ' hash(B)).
                For Each lpStrFileName As String In lpHdlLstFiles
                    Dim strFilePath As String = Nothing
                    ' Each file has its own handler, so one unreadable file is logged and skipped
                    ' without stopping the rest.
                    Try
                        strFilePath = IO.Path.Combine(lpStrDirPath, lpStrFileName)
                        ' A missing file is skipped without logging. The checksum then covers only
                        ' the files present, so a file appearing or disappearing changes it.
                        If IO.File.Exists(strFilePath) Then
                            strMd5Str += clsMd5Calc.MD5CalcFile(strFilePath)
                        End If
                    Catch exTA As Threading.ThreadAbortException
                        'Do nothing to let thread be aborted
                        Throw
                    Catch ex As Exception
                        ServiceLog.RecordMessage(ex, String.Format("Error occurred while checking configuration file. File: {0}", lpStrFileName), "{02C3ED6F-ED18-4b2e-893E-3FC72EEBF5C2}")
                    End Try
                Next

                ' If no file was hashed, the result stays empty, which callers treat as failure.
                If strMd5Str.Length > 0 Then
                    strMd5Str = clsMd5Calc.Md5CalcStr(strMd5Str)
                End If
            End If

            Return strMd5Str
        Catch exTA As Threading.ThreadAbortException
            'Do nothing to let thread be aborted
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{EA50E74E-CED7-4c97-887E-8C95AA1F02FD}")
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Indicate whether DivX native version exists in current OS system. Since Windows 7 may not have DivX native, the function will return true for it.
    ''' </summary>
    ''' <returns>
    ''' True indicates DivX native is in the system.
    ''' </returns>
    <Obsolete("DivX is not required.", True)> _
    Public Function DivXNativeInSystem() As Boolean
        ' Marked Obsolete with the error flag, like the other DivX members here, so any reference
        ' to it fails to compile.
        Dim blInSys As Boolean = False
        Dim hdlOsDetector As OperatingSystemDetector = Nothing

        Try
            ServiceLog.RecordMessage(Nothing, _
                                     String.Format("Windows System: {0}", _
                                                   Environment.OSVersion.VersionString), _
                                     "{4495410E-1FA9-458d-972F-9EE7887FCEEA}")
            hdlOsDetector = New OperatingSystemDetector
            hdlOsDetector.ShowLogMsg = False
            hdlOsDetector.QueryForProperties()

            ' The Windows 7 check runs first. The version rule in
            ' DoesCurrentWindowsVersionIncludeDivX is consulted only when it is false.
            If hdlOsDetector.IsWindows7 Then
                'DivX Native may not exist in Windows 7 but will including DivX support.
                blInSys = True
            ElseIf Me.DoesCurrentWindowsVersionIncludeDivX Then
                blInSys = True
            Else
                'A line for logging specific version
                ServiceLog.RecordMessage(Nothing, _
                                                      String.Format("System info is queried. Major version: {0}; Minor version: {1}; SP major: {2}; SP minor: {3}", _
                                                                    hdlOsDetector.MajorVersion, _
                                                                    hdlOsDetector.MinorVersion, _
                                                                    hdlOsDetector.ServicePackMajorNumber, _
                                                                    hdlOsDetector.ServicePackMinorNumber), _
                                                      "{27A04335-E10F-4591-AFE3-77C6422075CF}")
            End If

            Return blInSys
        Catch exTA As Threading.ThreadAbortException
            'Do nothing to let thread be aborted
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{0E0E27CB-63B5-4552-B64B-EF322A56BDAD}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Provides version information of DivX dll. 
    ''' </summary>
    ''' <returns>Nothing represents error/dll may not exist in the system.</returns>
    <Obsolete("DivX is not required.", True)> _
    Public Function GetDivXVersion() As FileVersionInfo
        Dim strDivXPath As String = Nothing
        Dim hdlDivXVerInfo As FileVersionInfo = Nothing

        Try
            strDivXPath = IO.Path.Combine(Environment.SystemDirectory, Me.DIVX_DLL_NAME)
            If IO.File.Exists(strDivXPath) Then
                hdlDivXVerInfo = FileVersionInfo.GetVersionInfo(strDivXPath)
            End If

            Return hdlDivXVerInfo
        Catch exTA As Threading.ThreadAbortException
            'Do nothing to let thread be aborted
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{BE898E29-9DBC-486d-AEBA-E1059540028F}")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Provides suitability of DivX version in current system. 
    ''' Note: Pls active log to check version comparison result if any error.
    ''' </summary>
    ''' <returns>False indicates error or unsuitable DivX version.</returns>
    <Obsolete("DivX is not required.", True)> _
    Public Function IsDivXVersionSuitable() As Boolean
        Dim blSuitable As Boolean = False
        Dim strDesiredVersion As String = Nothing
        Dim hdlDivXVerInfo As FileVersionInfo = Nothing
        Dim lstDesiredVerInList As List(Of Integer) = Nothing

        Try
            lstDesiredVerInList = Me.GetDesiredDivXVersionInList()
            hdlDivXVerInfo = Me.GetDivXVersion()

            If lstDesiredVerInList Is Nothing Then
                ServiceLog.RecordMessage(Nothing, _
                                         "Desired DivX version is not available.", _
                                         "{6BFBC285-A34C-4bf3-8027-546C8A186022}")
                Return False
            ElseIf lstDesiredVerInList.Count <> 4 Then
                ServiceLog.RecordMessage(Nothing, _
                                         "Desired DivX version is not available.", _
                                         "{D129B6D6-D451-4ffc-8A9B-41C123395E3E}")
                Return False
            ElseIf hdlDivXVerInfo Is Nothing Then
                ServiceLog.RecordMessage(Nothing, _
                                         "Current DivX version is not available.", _
                                         "{F562FA84-B3FC-497b-9ECB-88C7AC22986D}")
                Return False
            Else
                strDesiredVersion = String.Format("{0}.{1}.{2}.{3}", _
                                                  lstDesiredVerInList(0), _
                                                  lstDesiredVerInList(1), _
                                                  lstDesiredVerInList(2), _
                                                  lstDesiredVerInList(3))
            End If

            'Compare 1st part
            If lstDesiredVerInList(0) < hdlDivXVerInfo.FileMajorPart Then
                ServiceLog.RecordMessage(Nothing, _
                                         String.Format("Current DivX's major version is higher than the desired. Conversion may not succeed. Desired version: {0} (or lower); Current version: {1}", _
                                                       strDesiredVersion, hdlDivXVerInfo.FileVersion), _
                                         "{5DD40E2C-CA63-4ff6-B0F9-F763CF0F7CCD}")
                ' blSuitable is still False at this point.
                Return blSuitable 'Stop checking
            ElseIf lstDesiredVerInList(0) > hdlDivXVerInfo.FileMajorPart Then
                Return True 'Stop checking
            End If
            'Compare 2nd part
            If lstDesiredVerInList(1) < hdlDivXVerInfo.FileMinorPart Then
                ServiceLog.RecordMessage(Nothing, _
                                         String.Format("Current DivX' minor version is higher than the desired. Conversion may not succeed. Desired version: {0} (or lower); Current version: {1}", _
                                                       strDesiredVersion, hdlDivXVerInfo.FileVersion), _
                                         "{19A61BD1-92F9-4abd-8246-36C8C551A7CE}")
                Return blSuitable 'Stop checking
            ElseIf lstDesiredVerInList(1) > hdlDivXVerInfo.FileMinorPart Then
                Return True 'Stop checking
            End If
            'Compare 3rd part
            If lstDesiredVerInList(2) < hdlDivXVerInfo.FileBuildPart Then
                ServiceLog.RecordMessage(Nothing, _
                                         String.Format("Current DivX' build part is higher than the desired. Conversion may not succeed. Desired version: {0} (or lower); Current version: {1}", _
                                                       strDesiredVersion, hdlDivXVerInfo.FileVersion), _
                                         "{80AFFF64-B725-45ee-98C3-842DEFE4A179}")
                Return blSuitable 'Stop checking
            ElseIf lstDesiredVerInList(2) > hdlDivXVerInfo.FileBuildPart Then
                Return True 'Stop checking
            End If
            'Compare 4th part
            If lstDesiredVerInList(3) < hdlDivXVerInfo.FilePrivatePart Then
                ServiceLog.RecordMessage(Nothing, _
                                         String.Format("Current DivX' private part is higher than the desired. Conversion may not succeed. Desired version: {0} (or lower); Current version: {1}", _
                                                       strDesiredVersion, hdlDivXVerInfo.FileVersion), _
                                         "{42470347-0F6D-4350-9D81-67B0FA094C8F}")
                Return blSuitable 'Stop checking
            Else
                ' Equal last parts land here, so an exact version match counts as suitable.
                Return True 'Stop checking
            End If
        Catch exTA As Threading.ThreadAbortException
            'Do nothing to let thread be aborted
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{35468258-0FB3-42b0-A37B-1C483D004032}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Get DivX acceptable version in a string format.
    ''' </summary>
    ''' <returns>
    ''' Null represents error (which should not occur).
    ''' Format = "{0}.{1}.{2}.{3}".
    '''     {0} = ManVer; 
    '''     {1} = MinVer.Rev; 
    '''     {2} = 00/04 (both indicates no beta or patch); 
    '''     {3} = BetaVer/PatchVer.
    ''' </returns>
    <Obsolete("DivX is not required.", True)> _
    Public Function GetDesiredDivXVersion() As String
        Dim strDesiredVers As String = Nothing
        Dim lstDesiredVersParts As List(Of Integer) = Nothing

        Try
            lstDesiredVersParts = Me.GetDesiredDivXVersionInList()

            ' Only Nothing is checked. A list shorter than four items would throw on indexing and
            ' return Nothing through the catch.
            If Not lstDesiredVersParts Is Nothing Then
                strDesiredVers = String.Format("{0}.{1}.{2}.{3}", _
                                               lstDesiredVersParts.Item(0), _
                                               lstDesiredVersParts.Item(1), _
                                               lstDesiredVersParts.Item(2), _
                                               lstDesiredVersParts.Item(3))
            End If

            Return strDesiredVers
        Catch exTA As Threading.ThreadAbortException
            'Do nothing to let thread be aborted
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{63F74325-EDC6-4251-B178-6A364F063D6B}")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Generate a list (quadruple) of strings at required suitable version level for DivX dll.
    ''' Note: Since CV needs to find the low version which could be pass validation (because CV has
    '''     been released that version before DivX was modified), the returned list with be prior version.
    ''' </summary>
    ''' <returns>Null represents error.</returns>
    ''' <remarks>
    ''' Quadruple Format:
    ''' {0}: ManVer; 
    ''' {1}: MinVer.Rev; 
    ''' {2}: 00/04 (as patch indicator, both indicates no beta or patch); 
    ''' {3}: BetaVer/PatchVer.</remarks>
    Private Function GetDesiredDivXVersionInList() As List(Of Integer)
        Try
            ' A new list is built on each call, so a caller changing it affects no other caller.
            Return New List(Of Integer)(New Integer() {6, 8, 5, 9})
        Catch exTA As Threading.ThreadAbortException
            'Do nothing to let thread be aborted
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{96AD6333-478E-4d7e-9CF0-054C27C8E3FA}")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Indicates whether current Windows version allows installation package to include DivX component.
    ''' Remark: Windows 7 does not include DivX but allows to include DivX.
    ''' </summary>
    ''' <returns>True for allow to include DivX.</returns>
    Private Function DoesCurrentWindowsVersionIncludeDivX() As Boolean
        ' Major 6 with minor 1 or more, or any major above 6, returns True. For example, 6.0 gives
        ' False, while 6.1, 6.2 and 10.0 give True. An error also returns True.
        Dim osInfo As OperatingSystem = Environment.OSVersion
        Try
            ' Windows 7
            If osInfo.Version.Major = 6 AndAlso osInfo.Version.Minor >= 1 Then
                Return True
            ElseIf osInfo.Version.Major > 6 Then
                Return True
            Else
                Return False
            End If
        Catch exTA As Threading.ThreadAbortException
            'Do nothing to let thread be aborted
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{682E1BBC-550F-4ea7-937C-DE90E86F205D}")
            Return True
        End Try
    End Function

End Class


''' <summary>
''' This is a value type, so assignment and reads from collections give copies. Setting a property
''' on a copy leaves the stored item unchanged.
''' </summary>
Friend Structure CvRecordChecksumIDPair
    Private _Checksum As Guid
    Private _ID As Integer

    Public Property Checksum As Guid
        Get
            Return _Checksum
        End Get
        Set(value As Guid)
            _Checksum = value
        End Set
    End Property

    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Public Sub New(newChecksum As Guid, newID As Integer)
        Me.Checksum = newChecksum
        Me.ID = newID
    End Sub

End Structure

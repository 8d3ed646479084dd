Imports ElvaRia.Upload.Components.Conversion
Imports ElvaRia.Upload.Service.Log
Imports FenviNor

Namespace Controller.FileAccess
    <Obsolete("h264 conversion uses predefined conversion profile. It is not necessary to use ConversionProfileManager.", True)>
    Friend Class ConversionProfileManager
        Implements IDisposable

        ''' <summary>
        ''' The default profile directory is set only when no profile configuration file exists, and
        ''' always before RestoreDefaultProfile runs.
        ''' </summary>
        Shared Sub New()
            If Not IO.File.Exists(CvProfileManager.ProfileConfigureFilePath) Then
                Using homeService = New CvNetEx()
                    CvProfileManager.DefaultProfileDirPath = homeService.GetHomeServiceExecutableDirPath()
                End Using
            End If
            CvProfileManager.RestoreDefaultProfile()
        End Sub

        Private disposed As Boolean = False
        ''' <summary>
        ''' The temp file path ends in the runtime type's full name, so each derived type gets its
        ''' own location.
        ''' </summary>
        Private hdlCtrlTmpFile As New CvTempFileController("ElvaRia\ElvaRia Online\Service\" & Me.GetType().FullName)

        ''' <summary>
        ''' Disposes the manager
        ''' </summary>
        Public Overridable Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' This object will be cleaned up by the Dispose method.
            ' Therefore, you should call GC.SupressFinalize to
            ' take this object off the finalization queue 
            ' And prevent finalization code for this object
            ' From executing a second time.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Disposes the manager
        ''' </summary>
        ''' <param name="disposing">flag that indicating disposing implicitly or not</param>
        Protected Overridable Overloads Sub Dispose(disposing As Boolean)
            ' Check to see if Dispose has already been called.
            If Not disposed Then
                ' Exceptions here are swallowed and disposed is still set, so a second Dispose
                ' call does nothing.
                Try
                    ' Free other state (managed objects).
                    ' Release unmanaged resources. If disposing is false,
                    ' Only the following code is executed.

                    ' Since some resources may be disposed in the deconstructor of objects,
                    ' The following manually disposal process may throw exception.

                    hdlCtrlTmpFile.Dispose()
                Catch
                End Try
                disposed = True
            End If
            ' Note that this is not thread safe.
        End Sub

        ''' <summary>
        ''' Returns an empty string on any failure except a thread abort, which is rethrown without
        ''' being logged.
        ''' </summary>
        Public Function GetCurrentConversionProfile(lpSrcPath As String, lpCnvControllerType As Type) As String
            Dim currentProfile As String = String.Empty
            Try
                Dim profileType = GetConversionType(lpCnvControllerType)
                currentProfile = CvProfileManager.GetConversionProfile(lpSrcPath, profileType)
            Catch ex0 As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, String.Format("Error occurred while getting the conversion profile. Conversion Type: {0}", Me.GetType().Name), "{0D6D6795-4565-44ce-8502-48F3B1E5FA16}")
                currentProfile = String.Empty
            End Try
            Return currentProfile
        End Function

        ''' <summary>
        ''' Always True when customized profiles are disabled, and False on any error.
        ''' </summary>
        Public Function DoesSyncAndLocalHaveSameProfile(lpSrcPath As String) As Boolean
            Dim hdlCache As Boolean = True
            Dim currentSyncProfile = String.Empty
            Dim currentLocalProfile = String.Empty
            Dim srcFilePath = String.Empty
            Try
                If Not CvProfileManager.GetGraphSettings().EnableCustomizedProfile Then
                    Return True
                End If

                ' A .cache source is copied to a temp .wmv and decrypted there, so the source file
                ' itself is never altered.
                If String.Compare(IO.Path.GetExtension(lpSrcPath), ".cache", True) = 0 Then
                    srcFilePath = Me.hdlCtrlTmpFile.GetTempFile(".wmv", False)
                    hdlCache = False
                    Using hdlTmpFileCopier = New CvFileCopier()
                        hdlTmpFileCopier.CopyFile(lpSrcPath, srcFilePath, True)
                    End Using

                    Using hdlCvCrypto = New CvCrypto()
                        hdlCvCrypto.DecryptFile(srcFilePath)
                    End Using
                Else
                    srcFilePath = lpSrcPath
                End If

                currentLocalProfile = CvProfileManager.GetConversionProfile(srcFilePath, CvProfileManager.ProfileType.ProfileLocalCnv)
                currentSyncProfile = CvProfileManager.GetConversionProfile(srcFilePath, CvProfileManager.ProfileType.ProfileSyncCnv)

                ' The comparison ignores case, and two empty profiles compare as equal.
                Return String.Compare(currentLocalProfile, currentSyncProfile, True) = 0
            Catch ex0 As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while checking whether or not the sync and local have the same conversion profile or not." & vbCrLf & _
                                         "File Path: " & lpSrcPath & vbCrLf & _
                                         "Controler: " & Me.GetType().FullName, "{4A2BECC0-7FB5-45c5-80EA-7E536C6CA7A2}")
                Return False
            Finally
                ' hdlCache is False only when a temp copy was made, so only that copy is deleted.
                If Not hdlCache Then
                    CvFileController.DeleteFileIfExists(srcFilePath)
                End If

                Me.hdlCtrlTmpFile.ClearTempFiles()
            End Try
        End Function

        ''' <summary>
        ''' Only the local conversion controller maps to the local profile. Any other type,
        ''' including unrelated ones, maps to the sync profile.
        ''' </summary>
        Private Function GetConversionType(lpCnvControllerType As Type) As CvProfileManager.ProfileType
            Dim profileType As CvProfileManager.ProfileType = CvProfileManager.ProfileType.ProfileSyncCnv
            If String.Compare(lpCnvControllerType.FullName, GetType(ElvaRia.Upload.Service.Controller.Conversion.CvConversionControllerLocal).FullName, True) = 0 Then
                profileType = CvProfileManager.ProfileType.ProfileLocalCnv
            End If
            Return profileType
        End Function
    End Class
End Namespace

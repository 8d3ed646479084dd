Imports System.IO
Imports ElvaRia.LicenceServer
Imports FenviNor

Namespace ElvaRia.License

    Partial Public Class ProductValidationEventArgs
        ''' <summary>The licensee of the activation licence file that was validated.</summary>
        Public Property CustomerInfo As CustomInfo
    End Class

End Namespace

Namespace ElvaRia.License.Validator

    ''' <summary>A licence file of the library and when it was last written (for change watching).</summary>
    Public Class CvLicenceFileInfo
        Public Property FilePath As String
        Public Property LastWriteTime As Long
    End Class

    ''' <summary>One content licence: the product it licenses and the day it expires.</summary>
    Public Class ContentLicence
        Public Property Product As String
        Public Property ExpireDate As Date
    End Class

    ''' <summary>
    ''' What one licence file holds once the licence server has confirmed it: its licensee, the
    ''' product licences, the content licences and the content libraries they open.
    ''' </summary>
    Public Class ContentActivationData
        Public Property FilePath As String
        Public Property CustomInfo As CustomInfo
        Public Property ProductLicenses As New List(Of ProductLicense)
        Public Property ContentLicenses As ContentLicence()
        Public Property ContentLibraries As String()
    End Class

    Public Class ContentValidationResult
        ''' <summary>The licence the records were checked against; Nothing when no licence covers them.</summary>
        Public Property Licence As ContentLicence
        Public Property LicenceExpired As Boolean
        Public Property Records As IEnumerable(Of ElvaRiaVideo.CV_VideosRow)
    End Class

    Public Class ContentValidationEventArgs
        Inherits EventArgs
        Public Property Results As IEnumerable(Of ContentValidationResult)
        Public Property Exception As Exception
    End Class

    ''' <summary>
    ''' The licence files (*.cvlic, e.g. activation.cvlic) in the library database folder. A file
    ''' counts only once the licence server confirms its key for the licensee; files that do not
    ''' read are corrupted, files the server refuses are invalid.
    ''' </summary>
    Public Class LocalLicenceRepository
        Public Const LicenceFilePattern As String = "*.cvlic"

        Public Property Licensee As CustomInfo
        ''' <summary>The folder of the licence files; the library database folder unless set.</summary>
        Public Property LicenceDirPath As String
        Public ReadOnly Property CorruptedLicenceFiles As New List(Of String)
        Public ReadOnly Property InvalidLicenceFiles As New List(Of String)
        ''' <summary>Why the licence server refused the last file it refused.</summary>
        Public Property LastRefusal As String

        Public Function GetFullLicenceFileList() As List(Of String)
            Dim dirPath As String = LicenceDirPath
            If String.IsNullOrEmpty(dirPath) Then dirPath = Path.GetDirectoryName(ElvaRia.Data.Local.LibraryInfo.DatabaseFilePath)
            If String.IsNullOrEmpty(dirPath) OrElse Not Directory.Exists(dirPath) Then Return New List(Of String)
            Return Directory.GetFiles(dirPath, LicenceFilePattern).ToList()
        End Function

        ''' <summary>The activation data of every licence file the licence server confirms.</summary>
        Public Function GetActivationData() As List(Of ContentActivationData)
            CorruptedLicenceFiles.Clear()
            InvalidLicenceFiles.Clear()
            Dim list As New List(Of ContentActivationData)
            For Each filePath In GetFullLicenceFileList()
                Dim data As ActivateData
                Try
                    data = ActivateData.FromXElement(XElement.Load(filePath))
                Catch ex As Exception
                    CorruptedLicenceFiles.Add(filePath)
                    Continue For
                End Try
                Dim schoolName As String = If(Licensee IsNot Nothing AndAlso Licensee.SchoolName IsNot Nothing, Licensee.SchoolName, data.CustomInfo.SchoolName)
                Dim answer = LicenceServer.LicenceServer.Validate(schoolName, data.CustomInfo.Key)
                If Not answer.Accepted Then
                    LastRefusal = answer.Reason
                    InvalidLicenceFiles.Add(filePath)
                    Continue For
                End If
                list.Add(New ContentActivationData With {
                    .FilePath = filePath,
                    .CustomInfo = data.CustomInfo,
                    .ProductLicenses = data.ProductLicenses,
                    .ContentLibraries = data.ContentLibraries,
                    .ContentLicenses = answer.Products.Select(Function(p) New ContentLicence With {.Product = p.Key, .ExpireDate = p.Value}).ToArray()})
            Next
            Return list
        End Function

        ''' <summary>Records that need a content licence: those with a licence key.</summary>
        Public Shared Function GetLicensedRecordList(ByVal dataSource As ElvaRiaVideo) As List(Of ElvaRiaVideo.CV_VideosRow)
            Return (From row In dataSource.CV_Videos
                    Where row.RowState <> DataRowState.Deleted AndAlso Not row.IsNull("LicenseKey") AndAlso row.LicenseKey <> String.Empty).ToList()
        End Function

        ''' <summary>Throws a LicenseException when no licence file is there or none is confirmed.</summary>
        Friend Function GetConfirmedActivationData() As List(Of ContentActivationData)
            Dim list = GetActivationData()
            If list.Count > 0 Then Return list
            If InvalidLicenceFiles.Count > 0 Then Throw New LicenseException(LastRefusal)
            If CorruptedLicenceFiles.Count > 0 Then Throw New LicenseException("The licence file is corrupted.")
            Throw New LicenseException("No licence file was found.")
        End Function
    End Class

    ''' <summary>
    ''' Checks the library's licensed records against the content licences of the licence files.
    ''' ProcessCompleted gives one result per content licence (LicenceExpired when its day has
    ''' passed); ProcessAborted gives the LicenseException when no licence is confirmed.
    ''' </summary>
    Public Class LocalContentValidator
        Public Event ProcessStarted As EventHandler
        Public Event ProcessAborted As EventHandler(Of ContentValidationEventArgs)
        Public Event ProcessCompleted As EventHandler(Of ContentValidationEventArgs)

        Public Property Licensee As CustomInfo
        Public Property DataSource As ElvaRiaVideo
        Public Property LicenceRepository As LocalLicenceRepository

        Public Sub Run()
            RaiseEvent ProcessStarted(Me, EventArgs.Empty)
            Dim results As New List(Of ContentValidationResult)
            Try
                If LicenceRepository.Licensee Is Nothing Then LicenceRepository.Licensee = Licensee
                Dim records = LocalLicenceRepository.GetLicensedRecordList(DataSource)
                For Each licence In LicenceRepository.GetConfirmedActivationData().SelectMany(Function(d) d.ContentLicenses)
                    results.Add(New ContentValidationResult With {.Licence = licence, .LicenceExpired = licence.ExpireDate < Date.Now, .Records = records})
                Next
                If results.Count = 0 Then results.Add(New ContentValidationResult With {.LicenceExpired = True, .Records = records})
            Catch ex As Exception
                RaiseEvent ProcessAborted(Me, New ContentValidationEventArgs With {.Exception = ex})
                Return
            End Try
            RaiseEvent ProcessCompleted(Me, New ContentValidationEventArgs With {.Results = results})
        End Sub
    End Class

    ''' <summary>
    ''' Checks which products the licence files license. ProcessCompleted gives the licensee and
    ''' one result per product; ProcessAborted gives the LicenseException when no licence is
    ''' confirmed.
    ''' </summary>
    Public Class LocalProductValidator
        Public Event ProcessStarted As EventHandler
        Public Event ProcessAborted As EventHandler(Of ProductValidationEventArgs)
        Public Event ProcessCompleted As EventHandler(Of ProductValidationEventArgs)

        Public Property Licensee As CustomInfo
        Public Property LicenceRepository As LocalLicenceRepository

        Public Sub Run()
            RaiseEvent ProcessStarted(Me, EventArgs.Empty)
            Dim args As ProductValidationEventArgs
            Try
                If LicenceRepository.Licensee Is Nothing Then LicenceRepository.Licensee = Licensee
                Dim data = LicenceRepository.GetConfirmedActivationData()
                Dim results = data.SelectMany(Function(d) d.ContentLicenses).Select(Function(l) New ProductValidationResult With {
                    .Licence = New ProductLicense With {.Product = l.Product, .Expiry = l.ExpireDate, .IsLicensed = True},
                    .LicenceExpired = l.ExpireDate < Date.Now}).ToList()
                args = New ProductValidationEventArgs(results, Nothing) With {.CustomerInfo = data(0).CustomInfo}
            Catch ex As Exception
                RaiseEvent ProcessAborted(Me, New ProductValidationEventArgs(Nothing, ex))
                Return
            End Try
            RaiseEvent ProcessCompleted(Me, args)
        End Sub
    End Class

    ''' <summary>
    ''' Renews the licence keys of licensed records, only under a licence key the licence server
    ''' confirms; a refused key renews nothing.
    ''' </summary>
    Public Class LocalContentLicenser
        ''' <summary>The IDs of the records whose licence key was renewed.</summary>
        Public Shared Function LicenseContent(ByVal licenceKey As String, ByVal dataSource As ElvaRiaVideo) As List(Of String)
            Dim renewed As New List(Of String)
            Dim answer = LicenceServer.LicenceServer.Validate(Nothing, licenceKey)
            If Not answer.Accepted Then Return renewed
            ' An accepted answer lists the renewed keys as "ID:key;" pairs.
            For Each pair In If(answer.Data, "").Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim parts = pair.Split(":"c)
                Dim row = dataSource.CV_Videos.FindByID(CInt(parts(0)))
                If row IsNot Nothing AndAlso row.LicenseKey <> parts(1) Then
                    row.LicenseKey = parts(1)
                    renewed.Add(parts(0))
                End If
            Next
            Return renewed
        End Function
    End Class

End Namespace

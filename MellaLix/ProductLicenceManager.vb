Imports ElvaRia.License
Imports ElvaRia.License.Validator
Imports ElvaRia.Update

''' <summary>
''' Keeps application-wide licence state in Shared members. The shared constructor reads the
''' licensee name, StartValidateLicences runs a validator on a thread-pool thread, and the
''' validator's aborted and completed events rewrite ProductList and ActivationKey.
''' </summary>
Friend Class ProductLicenceManager

    ''' <summary>
    ''' Keyed by product id, it holds the first unexpired licence found per product. After a
    ''' completed run with results, the "LibraryHd+" key may map to Nothing.
    ''' </summary>
    Public Shared Property ProductList As Dictionary(Of String, ProductLicense)

    Public Shared Property ActivationKey As String

    Shared schoolName As String
    Shared appName As String

    ''' <summary>
    ''' Runs before any Shared member is first used, so schoolName is set before
    ''' StartValidateLicences copies it into CustomInfo.
    ''' </summary>
    Shared Sub New()
        'Initialize the licence license

        Using lic As New FenviNor.CvLicense
            schoolName = lic.Name
        End Using

        If LibraryMain.isLocalManager Then
            appName = "ElvaRia Publisher"
        Else
            appName = "ElvaRia Publisher"
        End If

        ProductList = New Dictionary(Of String, ProductLicense)

    End Sub

    ''' <summary>
    ''' The repository and the validator share one CustomInfo instance. This returns at once, and
    ''' results arrive only through the handlers, which are attached before Run is queued so that no
    ''' event is missed.
    ''' </summary>
    Public Shared Sub StartValidateLicences()
        Dim customerInfo As CustomInfo = New CustomInfo()
        customerInfo.SchoolName = schoolName
        Dim licenceLepistory As LocalLicenceRepository = New LocalLicenceRepository()
        licenceLepistory.Licensee = customerInfo

        Dim validator As LocalProductValidator = New LocalProductValidator
        validator.Licensee = customerInfo
        validator.LicenceRepository = licenceLepistory

        With validator
            AddHandler .ProcessStarted, AddressOf Validator_ProcessStarted
            AddHandler .ProcessAborted, AddressOf Validator_ProcessAborted
            AddHandler .ProcessCompleted, AddressOf Validator_ProcessCompleted
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf validator.Run)
        End With

    End Sub

    Shared Private Sub Validator_ProcessStarted(sender As Object, e As EventArgs)
    End Sub

    Shared Private Sub Validator_ProcessAborted(sender As Object, e As ProductValidationEventArgs)
        ' Every exception raised in this handler, including one from showing the message, is
        ' swallowed.
        Try
            ' A missing exception or a ThreadAbortException leaves ProductList untouched. Any
            ' other exception empties it, so no product appears licensed.
            If e.Exception IsNot Nothing AndAlso Not TypeOf e.Exception Is System.Threading.ThreadAbortException Then
                ProductList.Clear()

                Dim msg As String = Nothing
                If TypeOf e.Exception Is LicenseException Then
                    If e.Exception.InnerException Is Nothing Then
                        msg = String.Format("ElvaRia product licence validation failed.{0}{0}{1}{0}{0}None of the licensed products will be available.", vbCrLf, e.Exception.Message)
                    Else
                        msg = String.Format("ElvaRia product licence validation failed.{0}{0}{1}{0}{0}None of the licensed products will be available.", vbCrLf, e.Exception.Message)
                    End If
                Else
                    msg = String.Format("ElvaRia product licence validation failed.{0}{0}Error occurred while validating product licence.{0}{0}None of the licensed products will be available.{0}{0}Details: {1}", vbCrLf, e.Exception.Message)
                End If

                CvUiUtil.ShowMessage(Nothing, msg, appName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            End If

        Catch ex As Exception

        End Try

    End Sub

    Shared Private Sub Validator_ProcessCompleted(sender As Object, e As ProductValidationEventArgs)
        Try
            ' ActivationKey changes only when the validator supplies customer info; otherwise the
            ' earlier key stays.
            If e.CustomerInfo IsNot Nothing Then
                ActivationKey = e.CustomerInfo.Key
            End If
            ' Without results, the previous ProductList contents are kept as they are.
            If e.Results IsNot Nothing Then
                ProductList.Clear()

                For Each item As ProductValidationResult In e.Results
                    ' Expired or licence-less results are skipped, and the first licence for a
                    ' product wins. For example, results A, A (again) and an expired B yield {A:
                    ' first licence, "LibraryHd+": Nothing}.
                    If Not item.LicenceExpired AndAlso item.Licence IsNot Nothing Then
                        Dim pid As String = item.Licence.Product
                        If Not ProductList.ContainsKey(pid) Then
                            ProductList.Add(pid, item.Licence)
                        End If
                    End If
                Next

                ' This makes the key present after every run with results, so callers must be
                ' ready for a Nothing licence.
                If Not ProductList.ContainsKey("LibraryHd+") Then
                    ProductList.Add("LibraryHd+", Nothing)
                End If
            End If

            System.Console.WriteLine("Product licences validated.")

            ' The version check starts only after the licence handling above succeeds; any earlier
            ' exception skips it.
            Dim apiClient As New LibraryUtilityServiceApiClient(Nothing)
            apiClient.BeginCheckLatestLibrarySoftwareVersion(True)

        Catch ex As Exception

        End Try

    End Sub

End Class

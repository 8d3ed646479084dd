' Keeps a shared record of the installed licence's name and of the products the licence server
' confirms. The static constructor reads the name and creates an empty dictionary.
' StartValidateLicences wires the validator's events to the handlers here. A completed run
' rebuilds ProductList from valid results, and an aborted run with an exception empties it, so
' readers see what the last finished run left.
Imports ElvaRia.License
Imports ElvaRia.License.Validator
Imports ElvaRia.Upload.Service.Log

Namespace Controller.FileAccess
    Friend Class ProductLicenceManager
        Public Shared Property SchoolName As String
        Public Shared Property ProductList As Dictionary(Of String, ProductLicense)

        Shared Sub New()
            Using license As New FenviNor.CvLicense
                SchoolName = license.Name
            End Using
            ProductList = New Dictionary(Of String, ProductLicense)
        End Sub

        ''' <summary>
        ''' Validates the installed licence with the licence server on a background thread; the
        ''' handlers below fill or empty ProductList with the outcome.
        ''' </summary>
        Public Shared Function StartValidateLicences() As Threading.Thread
            Using license As New FenviNor.CvLicense
                ' The validator receives the name and key before the licence object is disposed,
                ' and the thread from Start is handed back to the caller.
                Dim validator As New ProductLicenceValidator(license.Name, license.Key)
                AddHandler validator.ProcessStarted, AddressOf Validator_ProcessStarted
                AddHandler validator.ProcessAborted, AddressOf Validator_ProcessAborted
                AddHandler validator.ProcessCompleted, AddressOf Validator_ProcessCompleted
                Return validator.Start()
            End Using
        End Function

        Private Shared Sub Validator_ProcessStarted(ByVal sender As Object, ByVal e As System.EventArgs)

        End Sub

        Private Shared Sub Validator_ProcessAborted(sender As Object, e As ProductValidationEventArgs)
            Try
                If e.Exception IsNot Nothing Then
                    ' Clearing on an exception means no product stays available after a failed
                    ' validation.
                    ProductList.Clear()
                    Dim msg As String = Nothing
                    ' LicenseException messages are used as given, with the inner exception
                    ' appended only when present; other exceptions get a generic prefix.
                    If TypeOf e.Exception Is LicenseException Then
                        If e.Exception.InnerException Is Nothing Then
                            msg = String.Format("{0} None of the licensed products will be available. ", e.Exception.Message)
                        Else
                            msg = String.Format("{0} None of the licensed products will be available. Details: {1}", e.Exception.Message, e.Exception.InnerException)
                        End If
                    Else
                        msg = String.Format("Error occurred while validating products with licence. None of the licensed products will be available. Details: {0}", e.Exception.Message)
                    End If
                    ServiceLog.RecordMessage(e.Exception, msg, "{BEDF2C0E-7446-4F8E-ADF2-84C17CFC413C}")
                End If
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{0F16429B-D47A-4CAC-8E21-F510330D0189}")
            End Try
        End Sub

        Private Shared Sub Validator_ProcessCompleted(sender As Object, e As ProductValidationEventArgs)
            Try
                If e.Results IsNot Nothing Then
                    ' Results replace the list wholesale; when Results is Nothing the previous
                    ' list stays, yet "Licence validated." is still logged.
                    ProductList.Clear()
                    For Each result In e.Results
                        If result.LicenceExpired Then Continue For
                        If result.Licence Is Nothing Then Continue For
                        Dim key = result.Licence.Product
                        ' Where results share a product key, the first non-expired licence wins;
                        ' for two valid entries for one product, the earlier one is kept.
                        If Not ProductList.ContainsKey(key) Then
                            ProductList.Add(key, result.Licence)
                        End If
                    Next
                    ' After any run with results, this key is present, with a Nothing value when
                    ' no licence covered it, so its value must be checked before use.
                    If Not ProductList.ContainsKey("LibraryHd+") Then
                        ProductList.Add("LibraryHd+", Nothing)
                    End If
                End If
                ServiceLog.RecordMessage(Nothing, "Licence validated.", "{6AF31611-82A6-45BC-AAD6-67E07902B374}")
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{74551329-04EA-4EE2-8D00-F75850007F81}")
            End Try
        End Sub
    End Class
End Namespace

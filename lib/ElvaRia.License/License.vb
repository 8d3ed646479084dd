Imports System.Threading
Imports ElvaRia.LicenceServer

Namespace ElvaRia.License

    ''' <summary>
    ''' A product the licence covers, until Expiry.
    ''' </summary>
    <Serializable()>
    Public Class ProductLicense
        Public Property Product As String
        Public Property Expiry As Date
        ''' <summary>The licence payload as the activation service sends it (encrypted).</summary>
        Public Property License As String
        Public Property IsLicensed As Boolean
    End Class

    ''' <summary>
    ''' The licence could not be validated or was refused.
    ''' </summary>
    <Serializable()>
    Public Class LicenseException
        Inherits Exception

        Public Sub New(ByVal message As String, Optional ByVal innerException As Exception = Nothing)
            MyBase.New(message, innerException)
        End Sub
    End Class

    Public Class ProductValidationResult
        Public Property Licence As ProductLicense
        Public Property LicenceExpired As Boolean
    End Class

    Public Class ProductValidationEventArgs
        Inherits EventArgs

        Public Sub New(ByVal results As IEnumerable(Of ProductValidationResult), ByVal exception As Exception)
            Me.Results = results
            Me.Exception = exception
        End Sub

        Public ReadOnly Property Results As IEnumerable(Of ProductValidationResult)
        Public ReadOnly Property Exception As Exception
    End Class

End Namespace

Namespace ElvaRia.License.Validator

    ''' <summary>
    ''' Asks the licence server, on a background thread, which products the school's licence
    ''' covers. ProcessCompleted carries the results; ProcessAborted carries a
    ''' LicenseException when the server refuses the licence, or the error that stopped the
    ''' validation.
    ''' </summary>
    Public Class ProductLicenceValidator
        Public Event ProcessStarted As EventHandler
        Public Event ProcessAborted As EventHandler(Of ProductValidationEventArgs)
        Public Event ProcessCompleted As EventHandler(Of ProductValidationEventArgs)

        Public Sub New(ByVal schoolName As String, ByVal licenceKey As String)
            Me.SchoolName = schoolName
            Me.LicenceKey = licenceKey
        End Sub

        Public ReadOnly Property SchoolName As String
        Public ReadOnly Property LicenceKey As String

        Public Function Start() As Thread
            Dim worker As New Thread(AddressOf Validate) With {.IsBackground = True, .Name = "Licence validation"}
            worker.Start()
            Return worker
        End Function

        Public Sub Validate()
            RaiseEvent ProcessStarted(Me, EventArgs.Empty)
            Try
                Dim answer = LicenceServer.LicenceServer.Validate(SchoolName, LicenceKey)
                If Not answer.Accepted Then Throw New LicenseException(answer.Reason)
                Dim results = answer.Products.Select(Function(p) New ProductValidationResult With {
                    .Licence = New ProductLicense With {.Product = p.Key, .Expiry = p.Value},
                    .LicenceExpired = p.Value < Date.Today}).ToList()
                RaiseEvent ProcessCompleted(Me, New ProductValidationEventArgs(results, Nothing))
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                RaiseEvent ProcessAborted(Me, New ProductValidationEventArgs(Nothing, ex))
            End Try
        End Sub
    End Class

End Namespace

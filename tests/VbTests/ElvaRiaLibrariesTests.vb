Imports System.IO
Imports ElvaRia.License
Imports ElvaRia.License.Validator
Imports Xunit

Public Class ElvaRiaLibrariesTests

    Private Shared Function NewLicenceDir(ByVal licenceXml As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "h21lic_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        If licenceXml IsNot Nothing Then File.WriteAllText(Path.Combine(dir, "activation.cvlic"), licenceXml)
        Return dir
    End Function

    Private Shared Function NewLibrary() As FenviNor.ElvaRiaVideo
        Dim ds As New FenviNor.ElvaRiaVideo With {.EnforceConstraints = False}
        Dim row = ds.CV_Videos.NewCV_VideosRow()
        row.ID = 7 : row.LicenseKey = "K7"
        ds.CV_Videos.AddCV_VideosRow(row)
        Return ds
    End Function

    Private Shared Function Validate(ByVal dir As String, ByRef aborted As ContentValidationEventArgs) As LocalLicenceRepository
        Dim licensee As New CustomInfo With {.SchoolName = "Test School"}
        Dim repository As New LocalLicenceRepository With {.Licensee = licensee, .LicenceDirPath = dir}
        Dim validator As New LocalContentValidator With {.Licensee = licensee, .DataSource = NewLibrary(), .LicenceRepository = repository}
        Dim abortedArgs As ContentValidationEventArgs = Nothing
        AddHandler validator.ProcessAborted, Sub(s, e) abortedArgs = e
        AddHandler validator.ProcessCompleted, Sub(s, e) Assert.True(False, "a licence the server refuses must not validate")
        validator.Run()
        aborted = abortedArgs
        Return repository
    End Function

    <Fact>
    Public Sub ContentLicenceTheServerRefusesAbortsValidation()
        ' A well-formed activation licence file still needs the licence server, whose stand-in refuses.
        Dim data As New ActivateData With {.CustomInfo = New CustomInfo With {.Key = "ABCD-1234"}}
        Dim dir = NewLicenceDir(data.ToXElement().ToString())
        Dim aborted As ContentValidationEventArgs = Nothing
        Dim repository = Validate(dir, aborted)
        Assert.IsType(Of LicenseException)(aborted.Exception)
        Assert.Equal(1, repository.InvalidLicenceFiles.Count)
        Assert.Empty(repository.GetActivationData())
    End Sub

    <Fact>
    Public Sub CorruptedOrMissingLicenceFileAbortsValidation()
        Dim aborted As ContentValidationEventArgs = Nothing
        Dim repository = Validate(NewLicenceDir("not a licence"), aborted)
        Assert.Equal("The licence file is corrupted.", aborted.Exception.Message)
        Assert.Equal(1, repository.CorruptedLicenceFiles.Count)
        Validate(NewLicenceDir(Nothing), aborted)
        Assert.Equal("No licence file was found.", aborted.Exception.Message)
    End Sub

    <Fact>
    Public Sub ProductValidatorAndLicenserRefuseWithoutTheServer()
        Dim data As New ActivateData With {.CustomInfo = New CustomInfo With {.Key = "ABCD-1234"}}
        Dim repository As New LocalLicenceRepository With {.LicenceDirPath = NewLicenceDir(data.ToXElement().ToString())}
        Dim validator As New LocalProductValidator With {.Licensee = New CustomInfo With {.SchoolName = "Test School"}, .LicenceRepository = repository}
        Dim aborted As ProductValidationEventArgs = Nothing
        AddHandler validator.ProcessAborted, Sub(s, e) aborted = e
        validator.Run()
        Assert.IsType(Of LicenseException)(aborted.Exception)
        Assert.Null(aborted.Results)

        Dim library = NewLibrary()
        Assert.Empty(LocalContentLicenser.LicenseContent("ABCD-1234", library))
        Assert.Equal("K7", library.CV_Videos.FindByID(7).LicenseKey)
    End Sub

End Class

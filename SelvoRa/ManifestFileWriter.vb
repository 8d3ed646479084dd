' Writes an application manifest beside the running executable that requests version 6 of the
' Windows Common Controls. Windows reads this manifest at process start to enable visual styles,
' so the effect shows on the next launch. The method does nothing when a manifest already exists,
' exits quietly if the executable name cannot be found, and logs any other error.
Imports System.IO

' utility class for adding manifest for theming
Public Class ManifestFileWriter


    Public Shared Sub WriteManifest()
        Dim exeName As String

        ' get the exe name from this app's startup path
        ' ex: newspress.exe --> newspress
        Try
            exeName = Path.GetFileNameWithoutExtension(Application.ExecutablePath)
        Catch ex As System.Exception
            ' Without a name there is no manifest path to check or write.
            Exit Sub
        End Try


        Try
            ' write a manifest if this app doesn't already have one
            If File.Exists(Application.StartupPath & "\" & exeName & ".exe.manifest") = True Then
                Exit Sub
            Else
                ' Lines are joined with carriage returns only. The assembly name embeds exeName,
                ' for example "Microsoft.Winweb.newspress".
                Dim manifest As String = _
                    "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" & vbCr & _
                    "<assembly xmlns=""urn:schemas-microsoft-com:asm.v1"" manifestVersion=""1.0"">" & vbCr & _
                    "<assemblyIdentity" & vbCr & _
                    vbTab & "version=""1.1.0.0""" & vbCr & _
                    vbTab & "processorArchitecture=""X86""" & vbCr & _
                    vbTab & "name=""Microsoft.Winweb." & exeName & """" & vbCr & _
                    vbTab & "type=""win32""" & vbCr & _
                    "/>" & vbCr & _
                    "<description>.NET control deployment tool</description>" & vbCr & _
                    "<dependency>" & vbCr & _
                    vbTab & "<dependentAssembly>" & vbCr & _
                    vbTab & vbTab & "<assemblyIdentity" & vbCr & _
                    vbTab & vbTab & vbTab & "type=""win32""" & vbCr & _
                    vbTab & vbTab & vbTab & "name=""Microsoft.Windows.Common-Controls""" & vbCr & _
                    vbTab & vbTab & vbTab & "version=""6.0.0.0""" & vbCr & _
                    vbTab & vbTab & vbTab & "processorArchitecture=""X86""" & vbCr & _
                    vbTab & vbTab & vbTab & "publicKeyToken=""6595b64144ccf1df""" & vbCr & _
                    vbTab & vbTab & vbTab & "language=""*""" & vbCr & _
                    vbTab & vbTab & "/>" & vbCr & _
                    vbTab & "</dependentAssembly>" & vbCr & _
                    "</dependency>" & vbCr & _
                    "</assembly>"

                ' FileMode.Create would overwrite an existing file, but this branch runs only when
                ' the file is absent.
                Dim stream As FileStream = New System.IO.FileStream(Application.StartupPath & "\" & exeName & ".exe.manifest", FileMode.Create)

                ' The ASCII bytes match the UTF-8 declared in the header as long as exeName holds
                ' only ASCII characters.
                Dim manifestBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(manifest)
                stream.Write(manifestBytes, 0, manifestBytes.Length)
                stream.Close()
            End If
        Catch ex As Exception
            ' Write failures, such as a read-only startup folder, are logged rather than shown.
            FenviNor.Log.LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{34DF01F6-DB8E-45E4-A4A1-1B03FA40741F}")
        End Try
    End Sub
End Class

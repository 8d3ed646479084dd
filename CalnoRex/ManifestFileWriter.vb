' Writes a fixed assembly manifest into the application's startup folder the first time it is
' called and leaves an existing file untouched. The XML is built in code as one string and written
' as ASCII bytes. Any exception becomes a message box, so callers never see a failure.
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32
Imports System.Windows.Forms

Public Class ManifestFileWriter

    '-<summary>
    'Writes the .manifest file that is required for Microsoft Visual Styles to work.
    'Visual Studio usually writes this file automatically during the build process
    'but isn't able to when the SDK is used to compile builds.
    '-</summary>
    Public Shared Sub WriteManifest()

        Try
            ' Only the file's existence is checked, not its contents, so an older manifest stays
            ' in place until it is deleted.
            If File.Exists(Application.StartupPath + "\AccessManager.dll.manifest") Then
                Return
            End If

            ' Lines are separated by a carriage return alone and indented with tabs. These
            ' characters only affect layout, not how the XML is parsed.
            Dim XmlManifestString As String = _
                "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" & ChrW(13) & _
                    "<assembly xmlns=""urn:schemas-microsoft-com:asm.v1"" manifestVersion=""1.0"">" & ChrW(13) & _
                    "<assemblyIdentity" & ChrW(13) & _
                     ChrW(9) & "version=""1.1.0.0""" & ChrW(13) & _
                     ChrW(9) & "processorArchitecture=""X86""" & ChrW(13) & _
                     ChrW(9) & "name=""Microsoft.Winweb.ClickView""" & ChrW(13) & _
                     ChrW(9) & "type=""win32""" & ChrW(13) & _
                    "/>" & ChrW(13) & _
                    "<description>.NET control deployment tool</description>" & ChrW(13) & _
                    "<dependency>" & ChrW(13) & _
                        ChrW(9) & "<dependentAssembly>" & ChrW(13) & _
                            ChrW(9) & ChrW(9) & "<assemblyIdentity" & ChrW(13) & _
                                    ChrW(9) & ChrW(9) & ChrW(9) & "type=""win32""" & ChrW(13) & _
                                    ChrW(9) & ChrW(9) & ChrW(9) & "name=""Microsoft.Windows.Common-Controls""" _
                            & ChrW(13) & _
                                    ChrW(9) & ChrW(9) & ChrW(9) & "version=""6.0.0.0""" & ChrW(13) & _
                                    ChrW(9) & ChrW(9) & ChrW(9) & "processorArchitecture=""X86""" & ChrW(13) & _
                                    ChrW(9) & ChrW(9) & ChrW(9) & "publicKeyToken=""6595b64144ccf1df""" & ChrW(13) & _
                                    ChrW(9) & ChrW(9) & ChrW(9) & "language=""*""" & ChrW(13) & _
                                    ChrW(9) & ChrW(9) & "/>" & ChrW(13) & _
                                ChrW(9) & "</dependentAssembly>" & ChrW(13) & _
                        "</dependency>" & ChrW(13) & _
                    "</assembly>"

            ' FileMode.Create makes the file, or truncates one that appears between the existence
            ' check and this call.
            Dim fs As New FileStream(Application.StartupPath + "\AccessManager.dll.manifest", FileMode.Create)
            ' Every character here is ASCII, so these bytes are also valid for the UTF-8 encoding
            ' the declaration names.
            Dim info As Byte() = Text.Encoding.ASCII.GetBytes(XmlManifestString)
            fs.Write(info, 0, info.Length)
            fs.Close()

        Catch e As Exception
            ' The message is fixed, and the exception details are neither shown nor logged.
            MsgBox("ClickView could not complete the update process. " & _
                   "Error: -2340" & vbNewLine & "Please contact your system administrator.", _
                   MsgBoxStyle.Exclamation, "ClickView Publisher")
        End Try

    End Sub
End Class

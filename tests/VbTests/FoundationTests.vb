Imports System.IO
Imports Xunit

Public Class ServiceInstallerTests

    ''' <summary>
    ''' Runs a console program of the product from its own build folder with mono, answers its
    ''' "press enter" prompt, and returns what it printed.
    ''' </summary>
    Private Shared Function RunConsoleProgram(part As String, exeName As String) As String
        Dim root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", ".."))
        Dim exePath As String = Path.Combine(root, part, "bin", "Debug", "net48", exeName)
        Dim info As New ProcessStartInfo("mono", """" & exePath & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardInput = True}
        Using p As Process = Process.Start(info)
            p.StandardInput.WriteLine()
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit(30000)
            Return output
        End Using
    End Function

    <Theory>
    <InlineData("InstallElvaRiaService", "InstallElvaRiaService.exe", "ElvaRia Library Server Service Installation", "BrireRen.exe")>
    <InlineData("ElvaRia.Upload.Service.Setup.Installer", "ElvaRiaUploadServiceSetupInstall.exe", "ElvaRia Online Upload Service Installation", "ElvaRiaOnlineUploadService.exe")>
    <InlineData("ElvaRia.Upload.Service.Setup.Uninstaller", "ElvaRiaUploadServiceSetupUninsta.exe", "ElvaRia Online Upload Service Installation", "ElvaRiaOnlineUploadService.exe")>
    Public Sub InstallerReportsMissingServiceAssembly(part As String, exeName As String, banner As String, serviceExe As String)
        Dim output As String = RunConsoleProgram(part, exeName)
        Assert.Contains(banner, output)
        Assert.Contains(serviceExe & " - Assembly file doesn't exist.", output)
    End Sub

    <Fact>
    Public Sub UninstallerThatFailsEndsWithAnErrorCode()
        ' Beside its service assembly the uninstaller gets as far as the service lookup, which
        ' Mono does not implement, so the uninstall fails.
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Dim root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", ".."))
        File.Copy(Path.Combine(root, "ElvaRia.Upload.Service.Setup.Uninstaller", "bin", "Debug", "net48", "ElvaRiaUploadServiceSetupUninsta.exe"), Path.Combine(folder, "ElvaRiaUploadServiceSetupUninsta.exe"))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ElvaRiaOnlineUploadService.exe"), Path.Combine(folder, "ElvaRiaOnlineUploadService.exe"))
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(folder, "ElvaRiaUploadServiceSetupUninsta.exe") & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardInput = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Try
            Using p As Process = Process.Start(info)
                p.StandardInput.WriteLine()
                Dim output As String = p.StandardOutput.ReadToEnd()
                Assert.True(p.WaitForExit(30000))

                Assert.Contains("Exception raised : ", output)
                Assert.NotEqual(0, p.ExitCode)
            End Using
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class

Public Class ComponentsPackagesTests

    <Fact>
    Public Sub EncryptFileAndDecryptFileGiveBackTheOriginal()
        Dim original(70000) As Byte
        Call New Random(7).NextBytes(original)
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllBytes(file, original)
        Dim crypt As New ElvaRia.Components.Packages.Encryption()

        crypt.EncryptFile(file)
        Assert.NotEqual(original, IO.File.ReadAllBytes(file))
        crypt.DecryptFile(file)

        Assert.Equal(original, IO.File.ReadAllBytes(file))
    End Sub

    <Fact>
    Public Sub EncryptStringAndDecryptStringGiveBackTheOriginal()
        Dim crypt As New ElvaRia.Components.Packages.Encryption()
        Dim plain As Byte() = System.Text.Encoding.ASCII.GetBytes("Lecture 12")

        Dim scrambled As Byte() = crypt.EncryptString(plain)

        Assert.NotEqual(plain, scrambled)
        Assert.Equal("Lecture 12", System.Text.Encoding.ASCII.GetString(crypt.DecryptString(scrambled)).TrimEnd(ChrW(0)))
    End Sub

End Class

Public Class PredictiveTextBoxTests

    <Fact>
    Public Sub TypedTextOffersTheMatchingSuggestions()
        Using box As New PredictiveTextBox.PredictiveTextBoxControl()
            box.AddListBoxItems({"Apple", "Apricot", "Banana"})
            Dim list As ListBox = box.Controls.OfType(Of ListBox)().Single()
            Dim text As TextBox = box.Controls.OfType(Of TextBox)().Single()

            ' Typing a key turns completion on, as the control's KeyDown handler does.
            text.Focus()
            SendTyped(text, "ap")

            Assert.Equal({"Apple", "Apricot"}, list.Items.Cast(Of String)().ToArray())
            Assert.Equal("apple", box.GetTextBoxValue())
        End Using
    End Sub

    Private Shared Sub SendTyped(text As TextBox, typed As String)
        Dim onKeyDown = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        onKeyDown.Invoke(text, {New KeyEventArgs(Keys.A)})
        text.Text = typed
    End Sub

    <Fact>
    Public Sub EnterKeepsThePresetText()
        Using box As New PredictiveTextBox.PredictiveTextBoxControl()
            box.AddListBoxItems({"Acme Films", "Beta Media"})
            box.SetInitTextBoxValue("Acme Films")

            PressKey(box.Controls.OfType(Of TextBox)().Single(), Keys.Enter)

            Assert.Equal("Acme Films", box.GetTextBoxValue())
        End Using
    End Sub

    <Fact>
    Public Sub EnterKeepsTheItemPickedWithTheDownKey()
        Using box As New PredictiveTextBox.PredictiveTextBoxControl()
            box.AddListBoxItems({"Apple", "Apricot", "Banana"})
            Dim text As TextBox = box.Controls.OfType(Of TextBox)().Single()
            text.Focus()
            SendTyped(text, "ap")

            PressKey(text, Keys.Down)
            PressKey(text, Keys.Enter)

            Assert.Equal("Apple", box.GetTextBoxValue())
        End Using
    End Sub

    Private Shared Sub PressKey(control As Control, key As Keys)
        Dim onKeyDown = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        onKeyDown.Invoke(control, {New KeyEventArgs(key)})
    End Sub

End Class

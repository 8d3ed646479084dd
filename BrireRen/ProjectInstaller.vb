Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.ServiceProcess

''' <summary>
''' Registers the service (name "ElvaRia Library Server", as Service1 sets it) when
''' InstallElvaRiaService runs its AssemblyInstaller over BrireRen.exe.
''' </summary>
<RunInstaller(True)>
Public Class ProjectInstaller
    Inherits Installer

    Public Sub New()
        Dim processInstaller As New ServiceProcessInstaller With {.Account = ServiceAccount.LocalSystem}
        Dim serviceInstaller As New ServiceInstaller With {
            .ServiceName = "ElvaRia Library Server",
            .DisplayName = "ElvaRia Library Server",
            .StartType = ServiceStartMode.Automatic}
        Installers.AddRange(New Installer() {processInstaller, serviceInstaller})
    End Sub

End Class

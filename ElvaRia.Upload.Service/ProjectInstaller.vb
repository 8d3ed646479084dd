Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.ServiceProcess

<RunInstaller(True)> Public Class ProjectInstaller
    Inherits Installer

    Private components As IContainer
    Private WithEvents ElvaRiaHomeServiceProcessInstaller As ServiceProcessInstaller
    Private WithEvents ElvaRiaHomeServiceInstaller As ServiceInstaller

    Private Const WIN_SERVICE_KEY_NAME As String = "System\CurrentControlSet\Services\"
    'This description is never shown but is for package detection
    Private Const WIN_SERVICE_DESCRIPTION_NAME As String = "Description"
    ''' <summary>
    ''' Must equal ServiceMain.ServiceName. The service is registered under this name, and Install
    ''' writes the description under the key of the same name.
    ''' </summary>
    Private Const HOME_SERVICE_NAME As String = "ElvaRia Online Upload Service"

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Installer overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ElvaRiaHomeServiceProcessInstaller = New ServiceProcessInstaller
        Me.ElvaRiaHomeServiceInstaller = New ServiceInstaller

        ' 
        'ElvaRiaServiceProcessInstaller
        ' 
        Me.ElvaRiaHomeServiceProcessInstaller.Account = ServiceAccount.LocalSystem
        Me.ElvaRiaHomeServiceProcessInstaller.Password = Nothing
        Me.ElvaRiaHomeServiceProcessInstaller.Username = Nothing
        ' 
        'ElvaRiaServiceInstaller
        ' 
        Me.ElvaRiaHomeServiceInstaller.ServiceName = Me.HOME_SERVICE_NAME
        ' 
        'ProjectInstaller
        ' 
        Me.Installers.AddRange(New Installer() {Me.ElvaRiaHomeServiceProcessInstaller, Me.ElvaRiaHomeServiceInstaller})

    End Sub

    Public Overrides Sub Install(ByVal state As System.Collections.IDictionary)
        ' The base install runs first and throws on failure. The description is therefore written
        ' only after the service and its registry key exist.
        MyBase.Install(state)
        Try
            'Add description for more detection options
            Using rkyLocalMachine As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Me.WIN_SERVICE_KEY_NAME, True)
                If rkyLocalMachine Is Nothing Then
                    Exit Sub
                End If

                ' Exit Sub inside these Using blocks still disposes both keys.
                Using rkyService As Microsoft.Win32.RegistryKey = rkyLocalMachine.CreateSubKey(Me.HOME_SERVICE_NAME)
                    If rkyService Is Nothing Then
                        Exit Sub
                    End If

                    Dim strHomeServiceDesc As String = "It gives the user the ability to stream the digital library over LAN or the Internet."
                    rkyService.SetValue(Me.WIN_SERVICE_DESCRIPTION_NAME, strHomeServiceDesc)
                End Using
            End Using
        Catch ex As Exception
            'Exception is not needed to throw to GUI User.
        End Try
    End Sub

    ''' <summary>
    ''' The base uninstall sits in Finally so it runs even if steps added to the Try block throw.
    ''' </summary>
    Public Overrides Sub Uninstall(ByVal lpState As System.Collections.IDictionary)
        Try

        Finally
            MyBase.Uninstall(lpState)
        End Try
    End Sub

End Class

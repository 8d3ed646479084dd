Imports System.Windows.Forms
Imports System.Reflection
Imports System.ComponentModel

Namespace OBLETRA

    Public Interface IAssemblyInfo

        ReadOnly Property AssemblyLocation() As String
        ReadOnly Property AssemblyTitle() As String
        ReadOnly Property AssemblyDescription() As String
        ReadOnly Property AssemblyCompany() As String
        ReadOnly Property AssemblyProduct() As String
        ReadOnly Property AssemblyCopyright() As String
        ReadOnly Property AssemblyTrademark() As String
        ReadOnly Property AssemblyConfiguration() As String
        ReadOnly Property AssemblyVersion() As String
        ReadOnly Property AssemblyInfo() As String

    End Interface

End Namespace

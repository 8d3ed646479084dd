Imports System.Windows.Forms

Public Class Driver

    '-<summary>
    '  The main entry point for the application.
    '-</summary>

    <STAThread()> _
    Public Shared Sub Main(ByVal args() As String)
        ' Must run before any window is created, or controls draw without visual styles.
        Application.EnableVisualStyles()
        Application.Run(New AccessManagerForm)
    End Sub

End Class

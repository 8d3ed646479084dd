''' <summary>
''' Starts the ElvaRia subtitle editor (its path in the registry, else beside this program) on a
''' recording at a position, with the .srt to edit; the show editor waits on the process.
''' </summary>
Friend Class SubtitleManagerController
    Private Const EDITOR_REG_KEY_NAME As String = "SOFTWARE\ElvaRia\ElvaRia Subtitle"
    Private Const EDITOR_REG_PATH As String = "Path"
    Private Const DEFAULT_EXE_NAME As String = "ElvaRia Subtitle Creator.exe"

    Public Property SubtitleEditorProcess As Process

    Private Function GetEditorPath() As String
        Using key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(EDITOR_REG_KEY_NAME)
            Dim path As String = If(key Is Nothing, Nothing, TryCast(key.GetValue(EDITOR_REG_PATH), String))
            If Not String.IsNullOrEmpty(path) Then Return IO.Path.Combine(path, DEFAULT_EXE_NAME)
        End Using
        Return IO.Path.Combine(Application.StartupPath, DEFAULT_EXE_NAME)
    End Function

    Public Sub StartProcess(ByVal videoFile As String, ByVal positionTicks As Long, ByVal srtFile As String, ByVal ownerHandle As Long)
        Dim editor = GetEditorPath()
        If Not IO.File.Exists(editor) Then
            Throw New IO.FileNotFoundException("The subtitle editor is not installed.", editor)
        End If
        Dim info As New ProcessStartInfo(editor, String.Format("""{0}"" {1} ""{2}"" {3}", videoFile, positionTicks, srtFile, ownerHandle))
        SubtitleEditorProcess = Process.Start(info)
    End Sub
End Class

''' <summary>Three-digit up/down box of the live player's go-to-time (hours, minutes, seconds).</summary>
Public Class NumericUpDownUC
    Inherits NumericUpDown
End Class

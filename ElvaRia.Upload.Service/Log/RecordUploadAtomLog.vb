' Builds a per-package upload log path of the form <assembly folder>\Logs\ElvaRia
' Upload\Service\Video Upload Logs\<ID>_<title>.text. The trace flag keeps its False default, so
' entries go only to the file and console, and StartLogging creates the folder.
Imports System.IO
Imports System.Reflection

Imports FenviNor

Namespace Log

    Friend Class RecordUploadAtomLog
        Inherits AtomLog

        Public Sub New(ByVal clkPkg As FenviNor.ClkPackage)
            Dim lpStrCurrentFolder As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
            lpStrCurrentFolder = Path.Combine(lpStrCurrentFolder, "Logs\ElvaRia Upload\Service\Video Upload Logs")

            Dim lpStrLogFile As String = String.Format("{0}_{1}.text", clkPkg.ID, AtomLog.FilterIllegalCharacters(clkPkg.Title))

            Me.strLogFilePath = Path.Combine(lpStrCurrentFolder, lpStrLogFile)
        End Sub

    End Class
End Namespace

' Gives each chapter conversion its own log file under the assembly folder. The constructor
' creates the folder, builds a file name from the package ID and title and the chapter number and
' title, and deletes any earlier file at that path so each run starts fresh. It also turns on
' trace-listener registration. Folder and delete failures are swallowed; the base class opens the
' file on the first LogInfo.
Imports System.IO
Imports System.Reflection
Imports FenviNor

Namespace Log

    Friend Class ChapterConversionAtomLog
        Inherits AtomLog

        ''' <summary>
        ''' The trailing backslash matters because GetRootDirPath joins the parts with String.Format
        ''' rather than Path.Combine.
        ''' </summary>
        Public Const VIDEO_LOG_DIR_PATH As String = "Video Conversion Logs\"

        Public Sub New(ByVal chapter As ClkPackage.Chapter)
            Dim lpRootDirPath As String = ChapterConversionAtomLog.GetRootDirPath()

            Try
                If Not Directory.Exists(lpRootDirPath) Then
                    Call Directory.CreateDirectory(lpRootDirPath)
                End If

            Catch

            End Try

            Me.strLogFilePath = ChapterConversionAtomLog.GetFilePath(lpRootDirPath, chapter)
            Try
                If File.Exists(Me.strLogFilePath) Then
                    ' Attributes are reset to Normal so a read-only file can still be deleted.
                    File.SetAttributes(Me.strLogFilePath, FileAttributes.Normal)
                    File.Delete(Me.strLogFilePath)
                End If

            Catch

            End Try

            ' Set after the path so StartLogging registers this listener with Trace and Logger.
            Me.blAddToTraceListener = True
        End Sub

        Private Shared Function GetRootDirPath() As String
            Dim lpStrLocationSub As String = String.Format("{0}{1}{2}", "Logs\", ServiceConstants.HOME_SERVICE_LOG_DIR, VIDEO_LOG_DIR_PATH)
            ' Result: <assembly folder>\Logs\ElvaRia Online\Service\Video Conversion Logs\.
            Return Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location), lpStrLocationSub)
        End Function

        Private Shared Function GetFilePath(ByVal rootDirPath As String, ByVal chapter As ClkPackage.Chapter) As String
            Dim lpCvPkg As ClkPackage = chapter.Record
            Dim lpTitleFilePath As String = AtomLog.FilterIllegalCharacters(lpCvPkg.Title)
            ' The package title is cut out of the chapter title, e.g. package "Cooking" and
            ' chapter "Cooking - Knives" leave " - Knives".
            Dim lpChapterTitle As String = AtomLog.FilterIllegalCharacters(chapter.Title.Replace(lpCvPkg.Title, String.Empty))
            ' E.g. ID 42, title "Cooking", chapter 3 and " - Knives" give "42_Cooking_03_ -
            ' Knives.txt"; PadLeft only pads single digits, so 12 stays "12".
            Dim lpFileName As String =
                String.Format("{0}_{1}_{2}_{3}.txt",
                              lpCvPkg.ID,
                              lpTitleFilePath,
                              chapter.Number.ToString.PadLeft(2, "0"c),
                              lpChapterTitle)
            Dim lpFilePath As String = Path.Combine(rootDirPath, lpFileName)
            ' If the full path reaches 256 characters, the chapter number and title are swapped
            ' for the chapter ID.
            If lpFilePath.Length >= 256 Then '--- Path is too long.
                lpFileName =
                    String.Format("{0}_{1}_{2}.txt",
                         lpCvPkg.ID,
                         lpTitleFilePath,
                         chapter.ID)

                lpFilePath = Path.Combine(rootDirPath, lpFileName)
            End If

            ' If it is still too long, the package title is dropped as well; this shortest form is
            ' not checked again.
            If lpFilePath.Length >= 256 Then '--- Path is too long.
                lpFileName =
                    String.Format("{0}_{1}.txt",
                         lpCvPkg.ID,
                         chapter.ID)

                lpFilePath = Path.Combine(rootDirPath, lpFileName)

            End If

            Return lpFilePath

        End Function

    End Class

End Namespace

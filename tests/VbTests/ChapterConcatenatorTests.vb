Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports ElvaRia.ChapterConcatenator
Imports FenviNor
Imports Xunit

' The chapter merge (ElvaRiaChapterConcatenator.exe): its own merge steps below the library database
' (Jet can't run here), driven in the order StartMergeNewVideo/ExecuteVideoMergingProcess call them.
Public Class ChapterConcatenatorTests

    Private Shared Function Run(ByVal form As MainForm, ByVal name As String, ParamArray args As Object()) As Object
        Return GetType(MainForm).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(form, args)
    End Function

    ''' <summary>The program builds its one MainForm on a fresh thread it names "MainGUI"; each test does the same.</summary>
    Private Shared Sub OnGuiThread(ByVal body As Action)
        Dim failure As Exception = Nothing
        Dim gui As New Thread(Sub()
                                  Try
                                      body()
                                  Catch ex As Exception
                                      failure = ex
                                  End Try
                              End Sub)
        gui.SetApartmentState(ApartmentState.STA)
        gui.Start()
        gui.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    Private Shared Function Tool(ByVal name As String, ByVal arguments As String) As String
        Using p = Process.Start(New ProcessStartInfo(name, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Dim errors = p.StandardError.ReadToEndAsync()
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Assert.True(p.ExitCode = 0, errors.Result)
            Return output
        End Using
    End Function

    ''' <summary>A library video whose chapters (IDs 41, 42; one second each) lie in dataPath\Files as the library keeps them.</summary>
    Private Shared Function LibraryVideo(ByVal dataPath As String, ByVal makeFiles As Boolean) As ClkPackage
        Dim pkg As New ClkPackage With {.Title = "Rivers", .Package_Type = ClkPackage.ObjectType.Video}
        For number = 1 To 2
            Dim id = 40 + number
            Dim srt = Path.Combine(dataPath, String.Format("sub{0}.srt", id))
            File.WriteAllText(srt, String.Format("1{0}00:00:00,200 --> 00:00:00,800{0}Chapter {1}{0}{0}", vbCrLf, number))
            pkg.Chapters.Add(New ClkPackage.Chapter With {.ID = id, .Number = number, .Extension = ".mp4", .Time = 1,
                                                          .SubtitleFile = New ClkPackage.ChapterSubtitle With {.Path = srt}})
            If makeFiles Then
                Dim chapterFile = Path.Combine(dataPath, "Files", id & ".mp4")
                Tool("ffmpeg", String.Format("-y -v error -f lavfi -i testsrc=d=1:s=160x120:r=10 -f lavfi -i sine=d=1 -c:v libx264 -pix_fmt yuv420p -c:a aac -shortest ""{0}""", chapterFile))
                Using crypto As New CvCrypto()
                    crypto.EncryptFile(chapterFile)
                End Using
            End If
        Next
        Return pkg
    End Function

    Private Shared Function NewDataPath() As String
        Dim dataPath = Path.Combine(Path.GetTempPath(), "cc_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(Path.Combine(dataPath, "Files"))
        MainForm.DataPath = dataPath
        Return dataPath
    End Function

    <Fact>
    Public Sub TwoChaptersAreStitchedIntoOneVideoWithTheirSubtitlesJoinedAtTheChapterOffsets()
        Dim dataPath = NewDataPath()
        OnGuiThread(Sub()
                        Using form As New MainForm()
                            Dim pkg = LibraryVideo(dataPath, True)
                            Dim ids = DirectCast(Run(form, "GetSelectedChapterIds", pkg), List(Of Integer))
                            Dim fileNames As New List(Of String)
                            Assert.Equal(0, Run(form, "ValidateVideoChapters", pkg, ids, fileNames))
                            Dim loaded = Run(form, "LoadSelectedChapters", fileNames)
                            Dim args As Object() = {loaded, Run(form, "GetSelectedChapterDetails", pkg, ids), Nothing, Nothing}

                            Assert.True(DirectCast(Run(form, "PerformVideoMerging", args), Boolean))

                            Dim merged = CStr(args(2)), mergedSrt = CStr(args(3))
                            Try
                                Dim probe = Tool("ffprobe", String.Format("-v error -show_entries format=duration:stream=codec_type -of csv=p=0 ""{0}""", Path.GetFullPath(merged)))
                                Assert.InRange(Double.Parse(probe.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Last(), Globalization.CultureInfo.InvariantCulture), 1.9, 2.2)
                                Assert.Contains("video", probe)
                                Assert.Contains("audio", probe)
                                Assert.Equal({"1", "00:00:00,200 --> 00:00:00,800", "Chapter 1", "", "2", "00:00:01,200 --> 00:00:01,800", "Chapter 2", "", ""},
                                             File.ReadAllText(mergedSrt).Split({vbCrLf}, StringSplitOptions.None))
                            Finally
                                File.Delete(merged)
                                File.Delete(mergedSrt)
                                DirectCast(loaded, List(Of String)).ForEach(Sub(chapter) File.Delete(Path.ChangeExtension(chapter, ".ts")))
                            End Try
                        End Using
                    End Sub)
        Directory.Delete(dataPath, True)
    End Sub

    <Fact>
    Public Sub AMissingChapterFileEndsInTheFailureEntry()
        Dim dataPath = NewDataPath()
        OnGuiThread(Sub()
                        Using form As New MainForm()
                            Dim pkg = LibraryVideo(dataPath, False)
                            Dim ids = DirectCast(Run(form, "GetSelectedChapterIds", pkg), List(Of Integer))
                            Dim fileNames As New List(Of String)
                            Assert.Equal(0, Run(form, "ValidateVideoChapters", pkg, ids, fileNames))

                            Assert.False(DirectCast(Run(form, "ExecuteVideoMergingProcess", New CVVideoBinding(pkg.Title, pkg), pkg, Run(form, "LoadSelectedChapters", fileNames), ids), Boolean))

                            Dim log As String = ReadLog()
                            Assert.Contains("The affected chapter file: " & dataPath & "Files\41.mp4" & vbCrLf & "Trace Code: {B8DE6BCA-626B-497C-BAC9-1F17A372704E}", log)
                            Assert.Contains("Chapter files cannot be loaded successfully.", log)
                        End Using
                    End Sub)
        Directory.Delete(dataPath, True)
    End Sub

    Private Shared Function ReadLog() As String
        Using reader As New StreamReader(New FileStream(FenviNor.Log.LoggerManager(Of GeneralLogger).Logger.LogFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    Private Shared Sub Pump(ByVal seconds As Integer, ByVal done As Func(Of Boolean))
        Dim deadline = Now.AddSeconds(seconds)
        While Not done() AndAlso Now < deadline
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    Private Shared Function Field(ByVal name As String) As FieldInfo
        Return GetType(MainForm).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic)
    End Function

    <Fact>
    Public Sub AfterStopTheQueueStartsNoMergeUntilStart()
        OnGuiThread(Sub()
                        Using form As New MainForm()
                            Dim title = "Stopped " & Guid.NewGuid().ToString("N")
                            Dim queued As New CVVideoBinding(title, New ClkPackage With {.ID = 904})
                            Field("VideoBindingList").SetValue(form, New List(Of CVVideoBinding) From {queued})
                            Run(form, "UpdateDataGridViewVideos")
                            Run(form, "btnStopMerge_Click", form, EventArgs.Empty)
                            DirectCast(Field("_controlThread").GetValue(form), Thread).Start()
                            Pump(3, Function() False)

                            Assert.DoesNotContain("VideoTitle: " & title, ReadLog())

                            Field("isWarningDisplayedToUsers").SetValue(form, True)
                            Run(form, "btnStartMerge_Click", form, EventArgs.Empty)
                            Pump(20, Function() queued.NumberOfFailures > 0)
                            Assert.Equal(MergeStates.MergeFailure, queued.MergeStatus)
                        End Using
                    End Sub)
    End Sub

    ''' <summary>The main window without its Load, whose start-up stops at Jet here (the test starts the control thread as Load does).</summary>
    Private Class ShownMainForm
        Inherits MainForm
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        End Sub
    End Class

    <Fact>
    Public Sub OnTheShownWindowEachQueuedVideoRunsInTurnAfterStopThenStart()
        ' The Stop button has no window until it is first shown; a merge's pool thread must not make it.
        OnGuiThread(Sub()
                        Using form As New ShownMainForm()
                            Dim queued = Enumerable.Range(905, 3).Select(Function(id) New CVVideoBinding("Queued " & id, New ClkPackage With {.ID = id})).ToList()
                            Field("VideoBindingList").SetValue(form, queued)
                            Run(form, "UpdateDataGridViewVideos")
                            form.Show()
                            Run(form, "btnStopMerge_Click", form, EventArgs.Empty)
                            DirectCast(Field("_controlThread").GetValue(form), Thread).Start()
                            Pump(2, Function() False)
                            Field("isWarningDisplayedToUsers").SetValue(form, True)
                            Run(form, "btnStartMerge_Click", form, EventArgs.Empty)
                            Dim startButton = DirectCast(GetType(MainForm).GetProperty("btnStartMerge", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), Control)
                            Pump(20, Function() startButton.Visible AndAlso queued.All(Function(video) video.NumberOfFailures > 0))

                            Assert.All(queued, Sub(video) Assert.Equal(MergeStates.MergeFailure, video.MergeStatus))
                            Assert.True(startButton.Visible)
                        End Using
                    End Sub)
    End Sub

    <Fact>
    Public Sub TheQueuePicksTheNextSelectedVideoThatIsReadyForMerge()
        OnGuiThread(Sub()
                        Using form As New MainForm()
                            Dim unselected As New CVVideoBinding("A", New ClkPackage With {.ID = 901}) With {.Selected = False}
                            Dim failedBefore As New CVVideoBinding("B", New ClkPackage With {.ID = 902}) With {.MergeStatus = MergeStates.MergeFailure, .NumberOfFailures = 1}
                            Dim queued As New CVVideoBinding("C", New ClkPackage With {.ID = 903})
                            GetType(MainForm).GetField("VideoBindingList", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(form, New List(Of CVVideoBinding) From {unselected, failedBefore, queued})
                            Run(form, "UpdateDataGridViewVideos")

                            Dim controlThread = DirectCast(GetType(MainForm).GetField("_controlThread", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), Thread)
                            controlThread.Start()
                            ' The video's record can't be read here (no library database), so its merge ends in the failure entry.
                            Dim deadline = Now.AddSeconds(20)
                            While queued.NumberOfFailures = 0 AndAlso Now < deadline
                                Application.DoEvents()
                                Thread.Sleep(20)
                            End While

                            Assert.Equal(MergeStates.MergeFailure, queued.MergeStatus)
                            Assert.Equal(1, queued.NumberOfFailures)
                            Assert.Equal(MergeStates.ReadyForMerge, unselected.MergeStatus)
                            Assert.Equal(0, unselected.NumberOfFailures)
                            Assert.Equal(1, failedBefore.NumberOfFailures)
                        End Using
                    End Sub)
    End Sub

    <Fact>
    Public Sub AFailedTranscodeShowsItsMessageOnTheFormThroughTheProgressMonitor()
        Dim notAVideo = Path.GetTempFileName()
        OnGuiThread(Sub()
                        Using form As New MainForm()
                            Dim output As String = Nothing, errorMessage As String = Nothing
                            Assert.False(New ElvaRia.Components.MediaEditor.VideoTranscoder(form).TranscodeVideo(notAVideo, Nothing, output, errorMessage))
                            Dim label = DirectCast(GetType(MainForm).GetProperty("lblMessageValue", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), Windows.Forms.Label)
                            Assert.Equal(String.Format("Failed to transcode the video {0}.", Path.GetFileName(notAVideo)), label.Text)
                        End Using
                    End Sub)
        File.Delete(notAVideo)
    End Sub

    <Fact>
    Public Sub ALaterMissingChapterFileLeavesNoDecryptedCopyOfTheEarlierOnes()
        Dim dataPath = NewDataPath()
        Dim firstCopy = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ElvaRia\VideoEditor", "41.mp4")
        OnGuiThread(Sub()
                        Using form As New MainForm()
                            Dim pkg = LibraryVideo(dataPath, True)
                            File.Delete(Path.Combine(dataPath, "Files", "42.mp4"))
                            File.Delete(firstCopy)
                            Dim fileNames As New List(Of String)
                            Assert.Equal(0, Run(form, "ValidateVideoChapters", pkg, Run(form, "GetSelectedChapterIds", pkg), fileNames))

                            Assert.Null(Run(form, "LoadSelectedChapters", fileNames))
                            Assert.False(File.Exists(firstCopy))
                        End Using
                    End Sub)
        Directory.Delete(dataPath, True)
    End Sub

End Class

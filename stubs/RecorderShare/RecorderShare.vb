' Stand-in for a 24-7 recorder PC as the 24-7 Manager reaches it over SMB: the TalmeNex share
' (config.xml, the channel tuning file, the subtitle search index in IndexCache) and the tuner's
' capture share (24_7_Capture.xml, DiskSpace.xml and the recordings). It writes them under a
' folder of this machine at the names the Manager's UNC paths get there (under Mono a
' "\\host\..." path is a relative name), as the recorder would have written them.
Imports System.IO
Imports System.Text
Imports System.Xml.Linq
Imports OBLETRA
Imports Lucene.Net.Analysis.Standard
Imports Lucene.Net.Documents
Imports Lucene.Net.Index

Namespace RecorderShare

    Public Module Program

        ''' <summary>RecorderShare.exe folder host channel [recording ...] (a recording's .srt beside it is indexed).</summary>
        Public Function Main(ByVal args As String()) As Integer
            If args.Length < 3 Then
                Console.Error.WriteLine("usage: RecorderShare.exe <folder> <host> <channel> [recording ...]")
                Return 1
            End If
            Share.Create(args(0), args(1), args(2), args.Skip(3).ToArray(), New DateTime(2026, 12, 14, 19, 0, 0))
            Console.WriteLine("Recorder share for \\{0} written under {1}", args(1), Path.GetFullPath(args(0)))
            Return 0
        End Function

    End Module

    Public NotInheritable Class Share

        Private Const CAPTURE_FOLDER As String = "D:\Rec1"
        Private Const SHOW_LENGTH_MINUTES As Integer = 30

        Private Sub New()
        End Sub

        ''' <summary>
        ''' One tuner recording channel; the recordings follow each other from firstStart, each
        ''' half an hour. Paths resolve against the folder, which must be the Manager's working
        ''' folder.
        ''' </summary>
        Public Shared Sub Create(ByVal folder As String, ByVal host As String, ByVal channel As String, ByVal recordings As String(), ByVal firstStart As DateTime)
            Dim previous = Environment.CurrentDirectory
            recordings = recordings.Select(Function(r) Path.GetFullPath(r)).ToArray()
            Directory.CreateDirectory(folder)
            Environment.CurrentDirectory = Path.GetFullPath(folder)
            Try
                ' \\host\TalmeNex as Path.Combine builds it, and as text (checked, and the tuning file under it).
                Dim talmeNex = ShareFolder(Path.Combine("\\", host, "TalmeNex"))
                Link("\\" & host & "\TalmeNex", talmeNex)

                Dim config As New TunerConfig() With {.AccountID = 1, .State = "NSW", .Region = "Sydney", .CountryCode = 61, .IP4Adress = host}
                config.Tuners.Add(New TunerConfig.Tuner() With {.ID = 1, .SubChannel = channel, .Frequency = 177500, .ONID = 4112, .TSID = 545, .SID = 545})
                Using writer As New StreamWriter(Path.Combine(talmeNex, "config.xml"))
                    Call New Xml.Serialization.XmlSerializer(GetType(TunerConfig)).Serialize(writer, config)
                End Using

                Dim tuning = Path.Combine(talmeNex, "FreeviewChannels.xml")
                Dim ns As XNamespace = "http://www.elvaria.com.au"
                Call New XElement(ns + "Channel", New XAttribute("Version", 1),
                    New XElement(ns + "DvbNetworks",
                        New XElement(ns + "DVBNetwork", New XAttribute("Name", "Sydney"), New XAttribute("Frequency", 177500), New XAttribute("ONID", 4112), New XAttribute("TSId", 545), New XAttribute("IsValid", True),
                            New XElement(ns + "DvbServices",
                                New XElement(ns + "DVBService", New XAttribute("Name", channel), New XAttribute("SID", 545), New XAttribute("LCN", 2), New XAttribute("Visible", True)))))).Save(tuning)
                Link("\\" & host & "\TalmeNex\FreeviewChannels.xml", tuning)

                ' The tuner's capture share and the recordings share (CaptureDirectory without its drive).
                Dim captureDir As DirectoryInfo = Nothing
                OBLETRA.Utility.CalbeVex.Instance().GetCaptureDirectory_Actual(1, "\\" & host, captureDir)
                Dim captureFolder = ShareFolder(captureDir.FullName)
                Dim recordingsDir = ShareFolder(Path.Combine("\\" & host, CAPTURE_FOLDER.Substring(3)))

                Dim programs As New XElement("CapturedDVBT")
                Dim index As New IndexWriter(Path.Combine(talmeNex, "IndexCache"), New StandardAnalyzer(), True)
                Dim start = firstStart
                For i As Integer = 0 To recordings.Length - 1
                    Dim fileName = Path.GetFileName(recordings(i))
                    File.Copy(recordings(i), Path.Combine(recordingsDir, fileName), True)
                    Dim stopTime = start.AddMinutes(SHOW_LENGTH_MINUTES)
                    ' The Manager reads the first attributes by position: file, channel, start, stop, actual stop, ..., capture folder (8th).
                    programs.Add(New XElement("Program",
                        New XAttribute("FileName", fileName), New XAttribute("SubChannel", channel),
                        New XAttribute("StartTime", start.Ticks), New XAttribute("StopTime", stopTime.Ticks), New XAttribute("ActualStopTime", stopTime.Ticks),
                        New XAttribute("StartTimeStamp", start.Ticks), New XAttribute("StopTimeStamp", stopTime.Ticks),
                        New XAttribute("CaptureDirectory", CAPTURE_FOLDER)))
                    Dim srt = Path.ChangeExtension(recordings(i), "srt")
                    If File.Exists(srt) Then
                        File.Copy(srt, Path.Combine(recordingsDir, Path.GetFileName(srt)), True)
                        IndexSubtitles(index, srt, i + 1, Path.GetFileNameWithoutExtension(fileName), channel, start, stopTime)
                    End If
                    start = stopTime
                Next
                index.Close()
                programs.Save(Path.Combine(captureFolder, CalbeVex.CV247Constants.RECORDED_VIDEO_XML_FILE))
                ' The recorder's note of its capture drive's free space (bytes), measured on this machine's drive.
                Dim drive As New DriveInfo(captureFolder)
                OBLETRA.Utility.CalbeVex.Instance().WriteXmlObject(New FileInfo(Path.Combine(captureFolder, "DiskSpace.xml")),
                    New CalbeVex.HardDriveSpace(CAPTURE_FOLDER.Substring(0, 3), drive.TotalSize, drive.AvailableFreeSpace), GetType(CalbeVex.HardDriveSpace))
            Finally
                Environment.CurrentDirectory = previous
            End Try
        End Sub

        ''' <summary>One document per subtitle line: its text after the title, its time of day, and the show's title, channel and times.</summary>
        Private Shared Sub IndexSubtitles(ByVal index As IndexWriter, ByVal srtFile As String, ByVal titleId As Integer, ByVal title As String, ByVal channel As String, ByVal start As DateTime, ByVal stopTime As DateTime)
            Dim culture = Globalization.CultureInfo.CreateSpecificCulture("en-AU")
            Dim blocks = File.ReadAllText(srtFile).Replace(vbCrLf, vbLf).Split(New String() {vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
            For Each block In blocks
                Dim lines = block.Trim().Split(ChrW(10))
                If lines.Length < 3 Then Continue For
                Dim offset = TimeSpan.ParseExact(lines(1).Split(New String() {"-->"}, StringSplitOptions.None)(0).Trim(), "hh\:mm\:ss\,fff", Globalization.CultureInfo.InvariantCulture)
                Dim doc As New Document()
                doc.Add(New Field("titleid", titleId.ToString(), Field.Store.YES, Field.Index.UN_TOKENIZED))
                doc.Add(New Field("title", title, Field.Store.YES, Field.Index.TOKENIZED))
                doc.Add(New Field("subtext", title & " " & String.Join(" ", lines.Skip(2)), Field.Store.YES, Field.Index.TOKENIZED))
                doc.Add(New Field("subtime", start.Add(offset).ToString("HH:mm:ss"), Field.Store.YES, Field.Index.NO))
                doc.Add(New Field("channel", channel, Field.Store.YES, Field.Index.UN_TOKENIZED))
                doc.Add(New Field("broadcastdate", start.ToString("d", culture), Field.Store.YES, Field.Index.NO))
                doc.Add(New Field("broadcasttimestart", start.ToString("HH:mm"), Field.Store.YES, Field.Index.NO))
                doc.Add(New Field("broadcasttimestop", stopTime.ToString("HH:mm"), Field.Store.YES, Field.Index.NO))
                doc.Add(New Field("description", "Recorded on " & channel, Field.Store.YES, Field.Index.NO))
                index.AddDocument(doc)
            Next
        End Sub

        ''' <summary>
        ''' The folder a Windows-style path names, made where both readings of it lead: a name
        ''' holding backslashes (as the Manager's text paths give it) is a link to the folders the
        ''' backslashes separate (as file URIs read it). Returns the full path of the folder.
        ''' </summary>
        Private Shared Function ShareFolder(ByVal windowsPath As String) As String
            Dim current = If(Path.IsPathRooted(windowsPath), "/", Environment.CurrentDirectory)
            For Each part In windowsPath.Split("/"c).Where(Function(p) p.Length > 0)
                Dim target = String.Join("/", part.Split("\"c).Where(Function(p) p.Length > 0))
                Dim real = If(target.Length = 0, current, Path.Combine(current, target))
                Directory.CreateDirectory(real)
                If part.Contains("\") Then Link(Path.Combine(current, part), real)
                current = real
            Next
            Return current
        End Function

        ''' <summary>A second name for a file or folder (the Manager builds some paths as plain text).</summary>
        Private Shared Sub Link(ByVal name As String, ByVal target As String)
            If File.Exists(name) OrElse Directory.Exists(name) Then Return
            ' The argument parser takes "\\" as one backslash.
            Dim p = Process.Start(New ProcessStartInfo("ln", String.Format("-s ""{0}"" ""{1}""", target.Replace("\", "\\"), name.Replace("\", "\\"))) With {.UseShellExecute = False})
            p.WaitForExit()
        End Sub

    End Class

End Namespace

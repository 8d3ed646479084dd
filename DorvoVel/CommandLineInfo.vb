' Reads the process command line once into a shared instance and exposes the resolved source
' video, subtitle and library paths as read-only properties. GetCommandLineInfo builds the
' instance on first use. The constructor clears the path fields and then runs LoadCommandLineInfo,
' which scans the arguments and hands the -c, -clk or -v switch to one of three Set…Paths helpers
' that fill the fields. Each helper keeps a source path only if that file exists, and sets a
' subtitle path only in that case. Errors are logged through CvLog rather than thrown, except
' ThreadAbortException, which is passed on.
#Region " Imports "

Imports System
Imports System.IO

Imports FenviNor

#End Region

Friend Class CommandLineInfo

#Region " Constants "

    ''' <summary>
    ''' Switches match case-insensitively. -clk, -v and -h end the scan once their values are
    ''' present, and -c ends it only when its value parses as an integer, so -f, -n and -s count
    ''' only when they come earlier. Example: "-f a.mp4 -h 12" sets both the path and the handle,
    ''' while "-h 12 -f a.mp4" sets only the handle.
    ''' </summary>
    Private Const COMMAND_ARGS_CHAPTER_ID As String = "-c"
    Private Const COMMAND_ARGS_FILE_PATH As String = "-f"
    Private Const COMMAND_ARGS_SUBTITLE_FILE_PATH As String = "-s"
    Private Const COMMAND_ARGS_CLK_FILE_PATH As String = "-clk"
    Private Const COMMAND_ARGS_FILE_SEEK As String = "-n"
    Private Const COMMAND_ARGS_PARENT_HANDLE As String = "-h"
    Private Const COMMAND_ARGS_VIDEO_FILE_PATH As String = "-v"

#End Region

#Region " Class Member Declarations "

    ''' <summary>
    ''' The single shared instance. It stays Nothing until GetCommandLineInfo succeeds, so a failed
    ''' creation is tried again on the next call.
    ''' </summary>
    Private Shared hdlCmdInfo As CommandLineInfo

    ''' <summary>
    ''' Stays 0 unless -c or -v supplies an id. A -c value that fails to parse also leaves 0 here,
    ''' because Integer.TryParse writes 0 on failure.
    ''' </summary>
    Private _chapterId As Integer = Nothing
    Private strSrcFilePath As String
    Private strSrcSubtitleFilePath As String
    Private strSrcLibSubtitleFilePath As String
    Private strLibBiDirPath As String
    Private strLibDbFilePath As String
    Private m_SourceClk As ElvaRia.Components.CommonFolder.CLK = Nothing
    Private m_ClkChapterChecksum As String = Nothing
    ''' <summary>
    ''' Stays 0 unless a -n value converts to Int64.
    ''' </summary>
    Private m_startSeekingPosition As Long = Nothing
    Private m_local247Location As String = String.Empty
    ''' <summary>
    ''' Set from the -h value by implicit string-to-Long conversion, and 0 when -h is absent.
    ''' </summary>
    Private m_parentFormHandle As Long
    ''' <summary>
    ''' True by default. Only the -v switch sets it to False, and it does so even when -v lacks its
    ''' two values.
    ''' </summary>
    Private _binaryDataAvailable = True

#End Region

#Region " Class Property Declarations "

    Friend ReadOnly Property ChapterID() As Integer
        Get
            Return Me._chapterId
        End Get
    End Property

    Friend ReadOnly Property SourceFilePath() As String
        Get
            Return strSrcFilePath
        End Get
    End Property

    Friend ReadOnly Property SubtitleFilePath() As String
        Get
            Return strSrcSubtitleFilePath
        End Get
    End Property

    Friend ReadOnly Property LibrarySubtitleFilePath() As String
        Get
            Return strSrcLibSubtitleFilePath
        End Get
    End Property

    ''' <summary>
    ''' Filled from CvNetEx in -c and -v modes and cleared in -clk mode. With only -f it stays
    ''' empty.
    ''' </summary>
    Friend ReadOnly Property LibraryBinaryDataPath() As String
        Get
            Return strLibBiDirPath
        End Get
    End Property


    Friend ReadOnly Property LibraryDatabaseFilePath() As String
        Get
            Return strLibDbFilePath
        End Get
    End Property

    ''' <summary>
    ''' Nothing unless -clk named an existing file that CLK.LoadXml returned an object for.
    ''' </summary>
    Friend ReadOnly Property SourceCLK() As ElvaRia.Components.CommonFolder.CLK
        Get
            Return m_SourceClk
        End Get
    End Property

    ''' <summary>
    ''' Holds the -clk checksum whenever the CLK file exists, even if no chapter matches it.
    ''' </summary>
    Friend ReadOnly Property CLKChapterChecksum() As String
        Get
            Return m_ClkChapterChecksum
        End Get
    End Property


    Friend ReadOnly Property StartSeekingPosition() As Long
        Get
            Return m_startSeekingPosition
        End Get
    End Property

    Friend ReadOnly Property Local247Location() As String
        Get
            Return m_local247Location
        End Get
    End Property

    Friend ReadOnly Property ParentFormHandle() As Long
        Get
            Return m_parentFormHandle
        End Get
    End Property

    Friend ReadOnly Property BinaryDataAvailable() As String
        Get
            Return _binaryDataAvailable
        End Get
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Protected, so outside code goes through GetCommandLineInfo. The paths start as empty strings
    ''' so the properties are not Nothing when no switch fills them.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
        _chapterId = 0
        strSrcFilePath = String.Empty
        strSrcSubtitleFilePath = String.Empty
        strSrcLibSubtitleFilePath = String.Empty
        strLibBiDirPath = String.Empty
        strLibDbFilePath = String.Empty

        Me.LoadCommandLineInfo()
    End Sub

#End Region

#Region " Class Methods "

    ''' <summary>
    ''' Returns the cached instance, creating and parsing it on the first call. If creation throws,
    ''' it logs and returns Nothing, so callers must handle Nothing.
    ''' </summary>
    Friend Shared Function GetCommandLineInfo() As CommandLineInfo
        Try
            If Not CommandLineInfo.hdlCmdInfo Is Nothing Then
                Return CommandLineInfo.hdlCmdInfo
            Else
                CommandLineInfo.hdlCmdInfo = New CommandLineInfo
                Return CommandLineInfo.hdlCmdInfo
            End If
        Catch thrdEx As System.Threading.ThreadAbortException
            Throw thrdEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while getting command line info.", "{14393214-D0E6-4be5-B666-A4376D0FC552}")
            Return Nothing
        End Try
    End Function

    Protected Sub LoadCommandLineInfo()
        Dim fleInfo As FileInfo = Nothing
        Dim strArgs() As String = Nothing

        Try
            ' Index 0 is the executable path, which is compared against the switches like any
            ' other argument.
            strArgs = Environment.GetCommandLineArgs()

            For i As Integer = 0 To strArgs.Length - 1
                Dim strArg As String = Nothing

                ' The inner Try keeps one bad argument from ending the scan. For example, a
                ' non-numeric -n value throws in Convert.ToInt64 and is logged. The loop then
                ' moves on without skipping that value, so the value is itself checked as a
                ' switch.
                Try
                    strArg = strArgs(i)
                    If strArg.Length > 0 Then
                        If String.Compare(strArg, CommandLineInfo.COMMAND_ARGS_CHAPTER_ID, True) = 0 Then
                            If strArgs.Length > i + 1 Then
                                strArg = strArgs(i + 1)
                                ' TryParse writes straight into the field. On success the library
                                ' lookup runs and the scan stops; otherwise the bad value is
                                ' skipped and scanning continues.
                                If Integer.TryParse(strArg, Me._chapterId) Then
                                    Me.SetLibraryRelatedPaths(Me._chapterId)
                                    Exit For
                                Else
                                    i = i + 1
                                End If
                            End If
                        ElseIf String.Compare(strArg, CommandLineInfo.COMMAND_ARGS_FILE_PATH, True) = 0 Then
                            If strArgs.Length > i + 1 Then
                                strArg = strArgs(i + 1)
                                ' GetFullPath resolves a relative value against the current
                                ' working directory. Whether the file exists is not checked here.
                                Me.strSrcFilePath = Path.GetFullPath(strArg)
                                ' Changing i inside a VB For loop carries over, so together with
                                ' the loop's own step the consumed value is passed over and is
                                ' never read as a switch.
                                i = i + 1
                            End If
                        ElseIf String.Compare(strArg, CommandLineInfo.COMMAND_ARGS_FILE_SEEK, True) = 0 Then
                            If strArgs.Length > i + 1 Then
                                strArg = strArgs(i + 1)
                                Me.m_startSeekingPosition = Convert.ToInt64(strArg)
                                i = i + 1
                            End If
                        ElseIf String.Compare(strArg, CommandLineInfo.COMMAND_ARGS_SUBTITLE_FILE_PATH, True) = 0 Then
                            If strArgs.Length > i + 1 Then
                                strArg = strArgs(i + 1)
                                Me.strSrcSubtitleFilePath = Path.GetFullPath(strArg)
                                i = i + 1
                            End If
                        ElseIf String.Compare(strArg, CommandLineInfo.COMMAND_ARGS_CLK_FILE_PATH, True) = 0 Then
                            ' -clk needs two following values, the CLK file path and the chapter
                            ' checksum. With fewer, the switch is ignored and scanning continues.
                            If strArgs.Length > i + 2 Then
                                Me.SetCLKRelatedPaths(strArgs(i + 1), strArgs(i + 2))
                                Exit For
                            End If
                        ElseIf String.Compare(strArg, CommandLineInfo.COMMAND_ARGS_VIDEO_FILE_PATH, True) = 0 Then
                            Me._binaryDataAvailable = False
                            If strArgs.Length > i + 2 Then
                                ' The id text is converted to Integer implicitly. A non-numeric id
                                ' throws and is logged, SetLibraryVideoRelatedPaths is skipped,
                                ' and the scan goes on.
                                Me._chapterId = strArgs(i + 1)
                                Me.SetLibraryVideoRelatedPaths(strArgs(i + 1), strArgs(i + 2))
                                Exit For
                            End If
                        ElseIf String.Compare(strArg, CommandLineInfo.COMMAND_ARGS_PARENT_HANDLE, True) = 0 Then
                            If strArgs.Length > i + 1 Then
                                strArg = strArgs(i + 1)
                                ' Implicit conversion to Long. A non-numeric value throws, is
                                ' logged, and the scan moves on.
                                Me.m_parentFormHandle = strArg
                                Exit For
                            End If
                        End If
                    End If
                Catch thrdEx As System.Threading.ThreadAbortException
                    Throw thrdEx
                Catch ex As Exception
                    CvLog.RecordMessage(ex, Nothing, "{A899990D-48EC-4735-B33B-24692FF43B6D}")
                End Try
            Next

        Catch thrdEx As System.Threading.ThreadAbortException
            Throw thrdEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while loading command line info.", "{EB5F9BCA-CD35-4535-A395-D90E3E88D82C}")
        End Try
    End Sub

    ''' <summary>
    ''' Library mode asks CvNetEx for the library data directory and database path, looks up the
    ''' chapter's file extension, and builds the source path as data dir &amp; "Files\" &amp; id
    ''' &amp; extension. Example: data dir "D:\Lib\", id 42 and stored value ".mp4" give
    ''' "D:\Lib\Files\42.mp4". Because plain formatting adds no separator or dot, the data dir must
    ''' end with a separator and the stored extension must carry its own dot.
    ''' </summary>
    Private Sub SetLibraryRelatedPaths(ByVal chapterId As String)
        Dim nbrChapterExt As Object = Nothing
        Dim strSQLCmd As String = Nothing
        Dim cdxNet As CvNetEx = Nothing
        Dim dbLibServer As Database = Nothing

        Try
            cdxNet = New CvNetEx
            Me.strLibBiDirPath = cdxNet.GetLibraryServerDataPath()
            Me.strLibDbFilePath = cdxNet.GetLibraryServerDatabasePath()

            ' Without the database file or a matching row, the source path stays as it was, which
            ' may be a -f path read earlier.
            If File.Exists(Me.strLibDbFilePath) Then
                dbLibServer = New Database(Me.strLibDbFilePath)
                ' The query uses the field, which TryParse has already set to the same id as the
                ' parameter.
                strSQLCmd = String.Format("SELECT FileExtension FROM CV_VideoChapters WHERE ID = {0}", Me._chapterId)
                nbrChapterExt = dbLibServer.ExecuteScalar(strSQLCmd)
                If nbrChapterExt IsNot Nothing Then
                    Me.strSrcFilePath = String.Format("{0}{1}{2}{3}", Me.strLibBiDirPath, "Files\", chapterId, nbrChapterExt.ToString())
                    ' A missing video clears the source path. The subtitle path is built only when
                    ' the video exists, and the subtitle file itself is not checked.
                    If Not File.Exists(Me.strSrcFilePath) Then
                        Me.strSrcFilePath = String.Empty
                    Else
                        Me.strSrcLibSubtitleFilePath = String.Format("{0}{1}{2}{3}", Me.strLibBiDirPath, "Subtitles\", chapterId, ".srt")
                    End If
                End If
            End If

        Catch thrdEx As System.Threading.ThreadAbortException
            Throw thrdEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, Nothing, "{0B03258E-4876-4689-A742-D27BD2E1BCD3}")
        Finally
            ' Both objects are disposed here whether the lookup succeeded or threw.
            If Not dbLibServer Is Nothing Then
                dbLibServer.Dispose()
            End If

            If Not cdxNet Is Nothing Then
                cdxNet.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' CLK mode clears the library paths, loads the CLK file and takes the first chapter whose
    ''' checksum matches case-insensitively. The chapter path is read relative to the CLK file's
    ''' folder: "C:\Course\a.clk" with chapter path "v\01.mp4" gives "C:\Course\v\01.mp4" and
    ''' subtitle "C:\Course\v\01.srt". Path.Combine returns the chapter path unchanged when it is
    ''' rooted.
    ''' </summary>
    Private Sub SetCLKRelatedPaths(ByVal clkBaseUrl As String, ByVal clkChapterChecksum As String)
        Dim clkChapterPath As String = Nothing

        Try
            Me.strLibBiDirPath = String.Empty
            Me.strLibDbFilePath = String.Empty

            If File.Exists(clkBaseUrl) Then
                Me.m_SourceClk = ElvaRia.Components.CommonFolder.CLK.LoadXml(clkBaseUrl)
                Me.m_ClkChapterChecksum = clkChapterChecksum
                If Not Me.m_SourceClk Is Nothing Then
                    ' BaseUrl is set to the CLK file path exactly as given on the command line.
                    Me.m_SourceClk.BaseUrl = clkBaseUrl
                    For Each clkChapter In Me.m_SourceClk.Chapters
                        If String.Compare(clkChapter.Checksum, clkChapterChecksum, True) = 0 Then
                            clkChapterPath = clkChapter.Path
                            Exit For
                        End If
                    Next

                    ' When no checksum matches, the source path stays as it was.
                    If Not clkChapterPath Is Nothing Then
                        Dim strClkFilePath As String = System.IO.Path.GetDirectoryName(clkBaseUrl)
                        Me.strSrcFilePath = Path.Combine(strClkFilePath, clkChapterPath)
                        If Not File.Exists(Me.strSrcFilePath) Then
                            Me.strSrcFilePath = String.Empty
                        Else
                            Me.strSrcLibSubtitleFilePath = Path.ChangeExtension(Me.strSrcFilePath, ".srt")
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

            CvLog.RecordMessage(ex, Nothing, "{7E57B9B5-B60D-4DE6-93B8-427F8EAB5DD3}")
        End Try

    End Sub


    ''' <summary>
    ''' Video mode takes the library paths from CvNetEx but uses the video path as given, without
    ''' GetFullPath. The subtitle is named by the chapter id in the library "Subtitles\" folder; for
    ''' example, data dir "D:\Lib\" and id 42 give "D:\Lib\Subtitles\42.srt".
    ''' </summary>
    Private Sub SetLibraryVideoRelatedPaths(ByVal chapterId As String, ByVal videoFilePath As String)
        Dim cdxNet As CvNetEx = Nothing

        Try
            cdxNet = New CvNetEx
            Me.strLibBiDirPath = cdxNet.GetLibraryServerDataPath()
            Me.strLibDbFilePath = cdxNet.GetLibraryServerDatabasePath()
            Me.strSrcFilePath = videoFilePath

            ' Check if parameter videoFilePath exists
            If Not File.Exists(Me.strSrcFilePath) Then
                Me.strSrcFilePath = String.Empty
            Else
                Me.strSrcLibSubtitleFilePath = String.Format("{0}{1}{2}{3}", Me.strLibBiDirPath, "Subtitles\", chapterId, ".srt")
            End If

        Catch thrdEx As System.Threading.ThreadAbortException
            Throw thrdEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, Nothing, "{D2D33729-7815-4152-8D18-86613EAF2A46}")
        Finally

            If Not cdxNet Is Nothing Then
                cdxNet.Dispose()
            End If
        End Try
    End Sub

#End Region
End Class

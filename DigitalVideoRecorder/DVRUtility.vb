' Keeps one shared trace listener that writes to a log file in the DVR service log directory. The
' listener is created lazily by the DVRLogger property or by the first Log, LnLog or LogLn call.
' On creation, the existing file is split into sessions at separator lines and cut to the latest
' nine. A new separator then opens the current session. GetConversionStrategy picks a conversion
' approach from the input's container type and its audio.
Imports CaptureAndConvert
Imports CaptureAndConvert.Utilities
Imports ElvaRia.Components.MediaEditor.VideoConversion
Imports System.IO
Imports System.Runtime.CompilerServices

Public Class DVRUtility

    ' File logging
    Private Shared _logWriter As TextWriterTraceListener = Nothing

    Public Shared ReadOnly Property DVRLogger() As TextWriterTraceListener
        Get

            ' Synchronized shared methods also lock on the type object, so this lock and the three
            ' Log methods exclude each other and cannot create two listeners.
            SyncLock GetType(DVRUtility)
                If _logWriter Is Nothing Then CreateLogWriter()
            End SyncLock

            Return _logWriter
        End Get
    End Property

    Private Shared Sub CreateLogWriter()

        ' A line exactly equal to 150 '=' characters marks the start of a session.
        Dim lineSeperator As String = New String("="c, 150)
        Dim allLines As New List(Of List(Of String))

        'Save the log in a specific folder
        Dim logDir As String = CalbeVex.CalbeVex.Instance.GetDVRServiceLogDirectoryInfo.FullName
        If Not Directory.Exists(logDir) Then Directory.CreateDirectory(logDir)

        'Define the file path
        Dim filePath As String = Path.Combine(logDir, "ElvaRiaDVRLog.txt")

        '&&&&&&&&&&&&&&&&&&&&&&&&
        'Get lines that we want to keep
        '&&&&&&&&&&&&&&&&&&&&&&&&
        Dim readStream As New FileStream(filePath, FileMode.OpenOrCreate, FileAccess.ReadWrite)
        Dim reader As StreamReader = New StreamReader(readStream)
        Dim line As String = Nothing

        'Keep the last X number of sessions
        Dim numSessionsToKeep As Integer = 9
        Dim eachLog As List(Of String) = New List(Of String)

        Do
            line = reader.ReadLine
            If line IsNot Nothing Then
                ' The Count check stops a separator on the very first line from producing an empty
                ' group; text before the first separator becomes a group of its own.
                If line = lineSeperator AndAlso eachLog.Count > 0 Then
                    'Add to the long List
                    allLines.Add(eachLog)

                    'Create a new List
                    eachLog = New List(Of String)
                End If

                'Add the line to the list
                eachLog.Add(line)
            End If
        Loop Until line Is Nothing

        'Take care of the last one
        If eachLog.Count > 0 Then allLines.Add(eachLog)

        '&&&&&&&&&&&&&&&&&&&&&&&&
        'Write the latest sessions to the filePath and create a StreamWriter for use
        '&&&&&&&&&&&&&&&&&&&&&&&&
        Dim writer As StreamWriter
        ' Example: with 12 groups, i runs from 3 to 11, so 9 are rewritten, and the new separator
        ' below makes a tenth.
        If allLines.Count > numSessionsToKeep Then
            readStream.Close()
            ' FileMode.Create truncates the file, so only the kept sessions remain.
            readStream = New FileStream(filePath, FileMode.Create, FileAccess.ReadWrite)
            writer = New StreamWriter(readStream)
            writer.AutoFlush = True

            'Loop through and write the latest numSessionsToKeep number of sessions
            For i As Integer = allLines.Count - numSessionsToKeep To allLines.Count - 1
                For Each eachLine As String In allLines(i)
                    writer.WriteLine(eachLine)
                Next
            Next

        Else
            'Less than numSessionsToKeep number of sessions. So just use what we already have and create a StreamWriter
            writer = New StreamWriter(readStream)
            writer.AutoFlush = True
        End If

        'Save the Line
        writer.WriteLine(lineSeperator)

        'Create a new Text Writer
        _logWriter = New TextWriterTraceListener(writer)
        ' The listener is also handed to Utilities.Logger.
        Utilities.Logger.AddLogFile(_logWriter)

    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Sub Log(ByVal msg As String)
        Try
            ' A Nothing message is ignored, and every exception is swallowed, so logging never
            ' throws to the caller.
            If _logWriter Is Nothing Then CreateLogWriter()
            If Not IsNothing(msg) AndAlso Not IsNothing(_logWriter) Then
                _logWriter.WriteLine(String.Format("{0} {1}", DirectShowUtils.Instance.GetNowTime(), msg))
                _logWriter.Flush()
            End If
        Catch ex As Exception
        End Try
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Sub LnLog(ByVal msg As String)
        Try
            If _logWriter Is Nothing Then CreateLogWriter()
            If Not IsNothing(msg) AndAlso Not IsNothing(_logWriter) Then
                ' The leading CrLf leaves a blank line before the entry; LogLn instead adds one
                ' after it.
                _logWriter.WriteLine(String.Format("{0}{1} {2}", vbCrLf, DirectShowUtils.Instance.GetNowTime(), msg))
                _logWriter.Flush()
            End If
        Catch ex As Exception
        End Try
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Sub LogLn(ByVal msg As String)
        Try
            If _logWriter Is Nothing Then CreateLogWriter()
            If Not IsNothing(msg) AndAlso Not IsNothing(_logWriter) Then
                _logWriter.WriteLine(String.Format("{0} {1}{2}", DirectShowUtils.Instance.GetNowTime(), msg, vbCrLf))
                _logWriter.Flush()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Function GetConversionStrategy(ByVal inputFilePath As String) As ConversionStrategy
        ' Re-encoding is the default; WMV and container types not listed keep it.
        Dim preferredConversionStrategy As ConversionStrategy = ConversionStrategy.ReencodeVideoAndAudio_Windows
        Try
            'Check to see if empty input path
            If (String.IsNullOrEmpty(inputFilePath)) Then Return ConversionStrategy.None

            'Check input file type and preferred conversion strategy
            Select Case DirectShowUtils.Instance().GetSourceVideoContainerType(Path.GetExtension(inputFilePath))
                Case VideoContainerType.MP4, VideoContainerType.MOV
                    Dim audioType As AudioEncodingType = AudioEncodingType.Unknown
                    ' Either audio-only content or AAC audio is enough to convert the container
                    ' alone; Or evaluates the call before audioType is compared.
                    If (DirectShowUtils.Instance.ContainerHasAudioDataOnly(ApplicationSource.DVRService, inputFilePath, audioType) Or audioType = AudioEncodingType.Aac) Then
                        preferredConversionStrategy = ConversionStrategy.ConvertContainerOnly
                    End If
                Case VideoContainerType.AVI
                    preferredConversionStrategy = ConversionStrategy.ConvertContainerOnly
                Case VideoContainerType.WMV
            End Select
        Catch ex As Exception
            ' Any failure yields None, and the exception text is logged.
            preferredConversionStrategy = ConversionStrategy.None
            Log(String.Format("Fail to retrieve conversion strategy due to exception: {0}", ex.ToString))
        End Try

        Return preferredConversionStrategy
    End Function

End Class

' Holds one recording's details: tuner ID, file path, and scheduled and actual start/stop times
' stored as tick counts. The constructor turns the ticks into DateTime values and sets the
' missing, fake and interrupted flags once. Other values, such as the daylight-change and index
' checks, are computed again from the file system or time zone on every read. The audio encoding,
' host and audio-only flag are only set through their setters after construction. ToString dumps
' the stored fields for logging.
Imports System.IO
Imports CaptureAndConvert
Imports CaptureAndConvert.Utilities

Public Class EQTag

    'Encapsulate information in the EQ tag file, and some computed properties

    Private _fileName As String
    Private _startTimeStamp As Int64
    Private _stopTimeStamp As Int64
    ''' <summary>
    ''' Zero or less means no actual stop time is known, and the constructor then skips the
    ''' interruption check.
    ''' </summary>
    Private _actualStopTimeStamp As Int64
    Private _startDateTime As DateTime
    Private _stopDateTime As DateTime
    Private _tunerFriendlyID As Byte

    Private _missingVideoFile As Boolean
    Private _isRecordingInterrupted As Boolean
    Private _isFakeVideoFile As Boolean

    Private _AudioEncodeType As CaptureAndConvert.AudioEncodingType = AudioEncodingType.Unknown
    Private _OBLETRA As CV247Host
    Private _IsAudioOnly As Boolean = False

    Public ReadOnly Property TunerFriendlyID() As Byte
        Get
            Return _tunerFriendlyID
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return _fileName
        End Get
    End Property

    Public ReadOnly Property StartTime() As String
        Get
            Return _startDateTime.TimeOfDay.ToString
        End Get
    End Property
    ''' <summary>
    ''' Date is converted to String implicitly, so the text follows the current culture and includes
    ''' a midnight time part.
    ''' </summary>
    Public ReadOnly Property StartDate() As String
        Get
            Return _startDateTime.Date
        End Get
    End Property

    Public ReadOnly Property StopTime() As String
        Get
            Return _stopDateTime.TimeOfDay.ToString
        End Get
    End Property
    Public ReadOnly Property StopDate() As String
        Get
            Return _stopDateTime.Date
        End Get
    End Property

    Public ReadOnly Property StartTimeStamp() As Int64
        Get
            Return _startTimeStamp
        End Get
    End Property

    ''' <summary>
    ''' Only the daylight start and end of the current and previous calendar years, judged by
    ''' today's date rather than the recording's, are tested. Each must fall strictly between start
    ''' and stop. For example, a recording from 01:00 to 04:00 on a day when daylight time begins at
    ''' 02:00 returns True.
    ''' </summary>
    Public ReadOnly Property IsDaylightChanged As Boolean
        Get
            Dim currentTimeZone = TimeZone.CurrentTimeZone
            Dim currentYear = DateTime.Now.Year
            Dim timeZoneChanges = {currentTimeZone.GetDaylightChanges(currentYear), currentTimeZone.GetDaylightChanges(currentYear - 1)}

            For Each timeZoneChange In {timeZoneChanges(0).Start, timeZoneChanges(0).End, timeZoneChanges(1).Start, timeZoneChanges(1).End}
                If timeZoneChange > _startDateTime AndAlso timeZoneChange < _stopDateTime Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property StopTimeStamp() As Int64
        Get
            Return _stopTimeStamp
        End Get
    End Property

    Public ReadOnly Property ActualStopTimeStamp() As Int64
        Get
            Return _actualStopTimeStamp
        End Get
    End Property

    Public ReadOnly Property MissingVideoFile() As Boolean
        Get
            Return _missingVideoFile
        End Get
    End Property

    Public ReadOnly Property IsRecordingInterrupted() As Boolean
        Get
            Return _isRecordingInterrupted
        End Get
    End Property

    ''' <summary>
    ''' The result is re-evaluated from disk on each read. The extension test ignores case, and the
    ''' index file name is the full path plus ".inx", so "show.ts" needs "show.ts.inx" beside it.
    ''' </summary>
    Public ReadOnly Property IsNotIndexedTS() As Boolean
        Get
            Dim fileExtension = Path.GetExtension(FileName).ToLower
            If fileExtension = ".ts" AndAlso Not File.Exists(FileName + ".inx") Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsFakeVideoFile() As Boolean
        Get
            Return _isFakeVideoFile
        End Get
    End Property

    Public Property AudioEncodeType() As CaptureAndConvert.AudioEncodingType
        Get
            Return _AudioEncodeType
        End Get
        Set(ByVal value As AudioEncodingType)
            _AudioEncodeType = value
        End Set
    End Property

    Public Property OBLETRA() As CV247Host
        Get
            Return _OBLETRA
        End Get
        Set(ByVal value As CV247Host)
            _OBLETRA = value
        End Set
    End Property

    Public Property IsAudioOnly() As Boolean
        Get
            Return _IsAudioOnly
        End Get
        Set(ByVal boolValue As Boolean)
            _IsAudioOnly = boolValue
        End Set
    End Property

    Public Sub New(ByVal tunerFriendlyID As Byte, ByVal fileName As String, ByVal startTimeStamp As Int64, ByVal stopTimeStamp As Int64, ByVal actualStopTimeStamp As Int64, ByVal m_cv247Host As CV247Host)
        _tunerFriendlyID = tunerFriendlyID
        _fileName = fileName
        _startTimeStamp = startTimeStamp
        _stopTimeStamp = stopTimeStamp
        _actualStopTimeStamp = actualStopTimeStamp
        ' The timestamps are DateTime ticks of 100 nanoseconds; a value outside DateTime's tick
        ' range makes this constructor throw.
        _startDateTime = New DateTime(_startTimeStamp)
        _stopDateTime = New DateTime(_stopTimeStamp)
        Me.OBLETRA = m_cv247Host

        ' This is a case-insensitive match on the name without its extension, so "show_fake.ts"
        ' counts. A fake entry is treated as missing and interrupted, and the early Return skips
        ' the existence and gap checks.
        If Path.GetFileNameWithoutExtension(_fileName).ToUpper.EndsWith("_FAKE") Then
            _isFakeVideoFile = True
            _missingVideoFile = True
            _isRecordingInterrupted = True
            Return
        End If

        ' set missing video file flag.
        _missingVideoFile = Not File.Exists(_fileName)
        _isRecordingInterrupted = False


        'determine if recording is interrupted
        If Not _missingVideoFile Then
            ' With a known actual stop, the gap is scheduled stop minus actual stop in ticks. For
            ' example, a scheduled stop of 10:00 and an actual stop of 09:50 give 10 minutes,
            ' above 5, so the recording is interrupted. An actual stop later than scheduled gives
            ' a negative gap and never counts.
            If _actualStopTimeStamp > 0 Then
                Dim gap As TimeSpan = New TimeSpan(_stopTimeStamp - _actualStopTimeStamp)
                Log(_fileName & ", Me._stopTimeStamp: " & _stopTimeStamp & " - Me._actualStopTimeStamp: " & _actualStopTimeStamp & " = " & gap.TotalMinutes & " minutes.")

                If gap.TotalMinutes > 5 Then
                    _isRecordingInterrupted = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Always a one-element array holding the recording's own path.
    ''' </summary>
    Public Function GetSourceFiles() As String()
        Dim result(0) As String
        result(0) = _fileName
        Return result
    End Function

    Private Sub Log(ByVal msg As String)
        CaptureAndConvert.Utilities.Logger.Log(msg)
    End Sub

    ''' <summary>
    ''' No return type is declared, so the Boolean is returned boxed as Object.
    ''' </summary>
    Public Function IsVideoContainsAudioDataOnly()
        Return IsAudioOnly
    End Function

    Public Overrides Function ToString() As String
        ' Each label is padded to 25 characters so the values line up in a column.
        Dim headerNameTotalLength As Integer = 25
        Dim result As String = ""
        Return "_fileName:".PadRight(headerNameTotalLength) & _fileName & vbNewLine &
            "_startTimeStamp:".PadRight(headerNameTotalLength) & _startTimeStamp & vbNewLine &
            "_stopTimeStamp:".PadRight(headerNameTotalLength) & _stopTimeStamp & vbNewLine &
            "_actualStopTimeStamp:".PadRight(headerNameTotalLength) & _actualStopTimeStamp & vbNewLine &
            "_startDateTime:".PadRight(headerNameTotalLength) & _startDateTime.ToString & vbNewLine &
            "_stopDateTime:".PadRight(headerNameTotalLength) & _stopDateTime.ToString & vbNewLine &
            "_tunerFriendlyID:".PadRight(headerNameTotalLength) & _tunerFriendlyID.ToString & vbNewLine &
            "_missingVideoFile:".PadRight(headerNameTotalLength) & _missingVideoFile & vbNewLine &
            "_isRecordingInterrupted:".PadRight(headerNameTotalLength) & _isRecordingInterrupted & vbNewLine &
            "_isFakeVideoFile:".PadRight(headerNameTotalLength) & _isFakeVideoFile
    End Function

    ''' <summary>Find predicate: the channel of this recording (its tuner).</summary>
    Public Function ShowDropDownMenu(ByVal sc As SubChannel) As Boolean
        ' The match is plain equality of tuner IDs, so every subchannel on the same tuner
        ' satisfies it.
        Return sc.TunerFriendlyID = TunerFriendlyID
    End Function
End Class

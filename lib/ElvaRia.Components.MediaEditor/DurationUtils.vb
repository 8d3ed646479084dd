Namespace ElvaRia.Components.MediaEditor

    ''' <summary>
    ''' Durations as the library stores them (CV_Videos.Duration, chapter and CLK durations):
    ''' "HH:mm:ss" text, hours not wrapped at a day.
    ''' </summary>
    Public Class DurationUtils

        ''' <summary>
        ''' 3723 seconds gives "01:02:03"; 90000 gives "25:00:00". A negative count gives "00:00:00".
        ''' </summary>
        Public Shared Function ToReadableDuration(ByVal seconds As Integer) As String
            Dim totalSeconds As Integer = Math.Max(0, seconds)
            Return String.Format("{0:00}:{1:00}:{2:00}", totalSeconds \ 3600, (totalSeconds \ 60) Mod 60, totalSeconds Mod 60)
        End Function

    End Class

End Namespace

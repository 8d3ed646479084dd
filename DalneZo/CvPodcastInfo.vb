Imports System.IO

''' <summary>
''' Names shared by the podcast channel manager: the product name shown in messages, the
''' User-Agent sent with feed requests, and where the channel list (PCM.xml) is kept.
''' </summary>
Friend Class CvPodcastInfo

    Public Const Product As String = "ElvaRia Publisher Podcast Manager"
    Public Const HttpUserAgentString As String = "ElvaRia Podcast Manager"
    Private Const PCM_FILE_NAME As String = "PCM.xml"

    ''' <summary>
    ''' The folder of PCM.xml, set by the PodcastChannelManager constructor.
    ''' </summary>
    Public Shared Property PcmDirPath As String

    Public Shared ReadOnly Property PcmFilePath As String
        Get
            Return Path.Combine(PcmDirPath, PCM_FILE_NAME)
        End Get
    End Property

End Class

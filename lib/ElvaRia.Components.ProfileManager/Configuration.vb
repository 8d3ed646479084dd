Imports System.IO

Namespace ElvaRia.Components.ProfileManager

    ''' <summary>
    ''' The conversion profile the library server uses. 0 means none is configured.
    ''' </summary>
    Public Enum Profiles As Integer
        ElvaRia = 1
        FlashVideo = 2
    End Enum

    ''' <summary>
    ''' The machine's profile configuration: an XML file under CommonApplicationData
    ''' (&lt;ProfileConfiguration&gt;&lt;ServerProfile&gt;name&lt;/ServerProfile&gt;&lt;/ProfileConfiguration&gt;).
    ''' The installer replaces it with the default copy it ships (OverwriteDefault).
    ''' </summary>
    Public Class Configuration
        Public Const DEFAULT_FILE_NAME As String = "ProfileConfiguration.xml"

        Public Shared ReadOnly Property ConfigurationFilePath As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                    "ElvaRia", "ProfileManager", DEFAULT_FILE_NAME)
            End Get
        End Property

        ''' <summary>
        ''' The configured server profile; 0 (no profile) when the file or the entry is missing or
        ''' names no known profile.
        ''' </summary>
        Public Shared ReadOnly Property ServerProfile As Profiles
            Get
                Dim result As Profiles = 0
                If Not File.Exists(ConfigurationFilePath) Then Return result
                Dim element = XElement.Load(ConfigurationFilePath).Element("ServerProfile")
                If element Is Nothing OrElse Not [Enum].TryParse(element.Value.Trim(), True, result) Then Return 0
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Copies the default configuration shipped in installPath over the machine's one.
        ''' </summary>
        Public Shared Sub OverwriteDefault(ByVal installPath As String)
            Directory.CreateDirectory(Path.GetDirectoryName(ConfigurationFilePath))
            File.Copy(Path.Combine(installPath, DEFAULT_FILE_NAME), ConfigurationFilePath, True)
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Components.OS

    ''' <summary>Facts about the operating system the program runs on.</summary>
    Public NotInheritable Class Checker

        ''' <summary>The Windows major version (5 = XP/2003, 6 = Vista to 8.1, 10 = 10); 0 on other systems.</summary>
        Public Shared ReadOnly Property OSMajorVersion As Integer
            Get
                Dim os As OperatingSystem = Environment.OSVersion
                If os.Platform <> PlatformID.Win32NT Then Return 0
                Return os.Version.Major
            End Get
        End Property

    End Class

End Namespace

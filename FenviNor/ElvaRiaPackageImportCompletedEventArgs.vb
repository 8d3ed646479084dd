''' <summary>
''' Carries the progress value and selected video identifier reported when a package import
''' finishes; both are plain settable values with no validation.
''' </summary>
Public Class ElvaRiaPackageImportCompletedEventArgs

    Private m_dblProgress As Double

    Public Property Progress() As Double
        Get
            Return m_dblProgress
        End Get
        Set(ByVal value As Double)
            Me.m_dblProgress = value
        End Set
    End Property

    Private m_strSelectedVideoId As String

    Public Property SelectedVideoId() As String
        Get
            Return m_strSelectedVideoId
        End Get
        Set(ByVal value As String)
            Me.m_strSelectedVideoId = value
        End Set
    End Property
End Class

''' <summary>
''' Carries a progress value for package import progress notifications; no range is enforced on the
''' stored Double.
''' </summary>
Public Class ElvaRiaPackageImportProgressChangedEventArgs

    Private m_dblProgress As Double

    Public Property Progress() As Double
        Get
            Return Me.m_dblProgress
        End Get
        Set(ByVal value As Double)
            Me.m_dblProgress = value
        End Set
    End Property
End Class

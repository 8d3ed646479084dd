''' <summary>
''' Passes InformationText reads and writes straight through to the lblInformation label's Text,
''' storing no copy.
''' </summary>
Friend Class InformationPanel

#Region " Properties "
    Friend Property InformationText() As String
        Get
            Return Me.lblInformation.Text
        End Get
        Set(ByVal value As String)
            Me.lblInformation.Text = value
        End Set
    End Property

#End Region

End Class 

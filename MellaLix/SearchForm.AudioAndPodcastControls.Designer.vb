Partial Class SearchForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents audioProducerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents audioYearTextBox As System.Windows.Forms.TextBox
    Friend WithEvents audioDurationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents audioTitleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents audioAgeGroupTextBox As System.Windows.Forms.TextBox
    Friend WithEvents audioDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents audioAgeGroupLabel As System.Windows.Forms.Label
    Friend WithEvents audioDistributorLabel As System.Windows.Forms.Label
    Friend WithEvents audioItemCodeLabel As System.Windows.Forms.Label
    Friend WithEvents audioProducerLabel As System.Windows.Forms.Label
    Friend WithEvents audioYearLabel As System.Windows.Forms.Label
    Friend WithEvents audioDurationLabel As System.Windows.Forms.Label
    Friend WithEvents AudioTitleLabel As System.Windows.Forms.Label
    Friend WithEvents podcastDetailsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents podcastPublisherTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents podcastDistributorTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents podcastDescriptionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents podcastItemCodeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents podcastProducerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents podcastTitleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents podcastAgeGroupTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents animationTimer As System.Windows.Forms.Timer
    Friend WithEvents ageGroupTextBox As System.Windows.Forms.TextBox
    Friend WithEvents resourceTitlesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SearchStatus As System.Windows.Forms.StatusBar
    Private WithEvents SearchCombo As System.Windows.Forms.ComboBox
End Class

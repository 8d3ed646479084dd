Partial Class LibraryMain
    Inherits System.Windows.Forms.Form

    Private WithEvents audioProducerLabel As System.Windows.Forms.Label
    Private WithEvents audioChaptersGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents audioShiftChapterUpButton As System.Windows.Forms.Button
    Private WithEvents audioShiftChapterDownButton As System.Windows.Forms.Button
    Private WithEvents audioAddChapterLabel As System.Windows.Forms.Label
    Private WithEvents audioChaptersListView As System.Windows.Forms.ListView
    Private WithEvents audioRemoveChapterButton As System.Windows.Forms.Button
    Private WithEvents audioAddChapterButton As System.Windows.Forms.Button
    Private WithEvents audioResourcesGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents audioShiftResourceUpButton As System.Windows.Forms.Button
    Private WithEvents audioShiftResourceDownButton As System.Windows.Forms.Button
    Private WithEvents audioAddResourceLabel As System.Windows.Forms.Label
    Private WithEvents audioAddResourceButton As System.Windows.Forms.Button
    Private WithEvents audioRemoveResourceButton As System.Windows.Forms.Button
    Private WithEvents audioResourcesListView As System.Windows.Forms.ListView
    Private WithEvents audioTitleColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents audioChapterTimeColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents audioResourceTitleColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents AudioTitleLabel As System.Windows.Forms.Label
    Private WithEvents imageDetailsGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents imageTitleTextBox As System.Windows.Forms.TextBox
    Private WithEvents imageTitleLabel As System.Windows.Forms.Label
    Private WithEvents imageProducerTextBox As System.Windows.Forms.TextBox
    Private WithEvents imageItemCodeLabel As System.Windows.Forms.Label
    Private WithEvents imageProducerLabel As System.Windows.Forms.Label
    Private WithEvents imageAgeGroupTextBox As System.Windows.Forms.TextBox
    Private WithEvents imageDescriptionLabel As System.Windows.Forms.Label
    Private WithEvents imageAgeGroupLabel As System.Windows.Forms.Label
    Private WithEvents imageSourceLabel As System.Windows.Forms.Label
    Private WithEvents imageFilesGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents imageShiftFileUpButton As System.Windows.Forms.Button
    Private WithEvents imageShiftFileDownButton As System.Windows.Forms.Button
    Private WithEvents imageRemoveFileButton As System.Windows.Forms.Button
    Private WithEvents imageAddFileButton As System.Windows.Forms.Button
    Private WithEvents imageResourcesGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents imageShiftResourceUpButton As System.Windows.Forms.Button
    Private WithEvents imageShiftResourceDownButton As System.Windows.Forms.Button
    Private WithEvents imageAddResourceLabel As System.Windows.Forms.Label
    Private WithEvents imageAddResourceButton As System.Windows.Forms.Button
    Private WithEvents imageRemoveResourceButton As System.Windows.Forms.Button
    Private WithEvents imageFilesListView As System.Windows.Forms.ListView
    Private WithEvents imageResourcesListView As System.Windows.Forms.ListView
    Private WithEvents audioResourceFiletypeColumnHeader As System.Windows.Forms.ColumnHeader
End Class

' Holds the form's references to controls for an image preview, a details panel with text fields
' and a resource list that has add, remove and reorder buttons, a rating field, an embedded
' web-browser preview, several menu items and a podcast episode list with a delete button. Each
' field is declared WithEvents, so the form's methods can subscribe to that control's events with
' Handles clauses. Assigning a new instance to a field moves those handlers to it, and a field
' holds Nothing until a control is assigned.
Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ElvaRia.CvControls.Interfaces.ILibraryTreeView, IServiceProvider

#Region " Control Variables "

    Private WithEvents imageTitleColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents imageFormatColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents imageResourceTitleColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents imageResourceFiletypeColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents previewImagePanel As ImagePreviewPanel
    Private WithEvents previewLearningObjectPanel As System.Windows.Forms.GroupBox
    Private WithEvents loDetailsGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents loDescriptionTextBox As System.Windows.Forms.TextBox
    Private WithEvents loSourceTextBox As System.Windows.Forms.TextBox
    Private WithEvents loItemCodeTextBox As System.Windows.Forms.TextBox
    Private WithEvents loProducerTextBox As System.Windows.Forms.TextBox
    Private WithEvents loYearTextBox As System.Windows.Forms.TextBox
    Private WithEvents loTitleTextBox As System.Windows.Forms.TextBox
    Private WithEvents loAgeGroupTextBox As System.Windows.Forms.TextBox
    Private WithEvents loDescriptionLabel As System.Windows.Forms.Label
    Private WithEvents loAgeGroupLabel As System.Windows.Forms.Label
    Private WithEvents loSourceLabel As System.Windows.Forms.Label
    Private WithEvents loItemCodeLabel As System.Windows.Forms.Label
    Private WithEvents loProducerLabel As System.Windows.Forms.Label
    Private WithEvents loYearLabel As System.Windows.Forms.Label
    Private WithEvents loTitleLabel As System.Windows.Forms.Label
    Private WithEvents loResourcesGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents loShiftResourceUpButton As System.Windows.Forms.Button
    Private WithEvents loShiftResourceDownButton As System.Windows.Forms.Button
    Private WithEvents loAddResourceLabel As System.Windows.Forms.Label
    Private WithEvents loAddResourceButton As System.Windows.Forms.Button
    Private WithEvents loRemoveResourceButton As System.Windows.Forms.Button
    Private WithEvents loResourcesListView As System.Windows.Forms.ListView
    Private WithEvents loResourceTitleColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents loResourceFiletypeColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents ratingTextBox As System.Windows.Forms.TextBox
    Private WithEvents ratingLabel As System.Windows.Forms.Label
    Private WithEvents imageItemCodeTextBox As System.Windows.Forms.TextBox
    Private WithEvents imageSourceTextBox As System.Windows.Forms.TextBox
    Private WithEvents imageDescriptionTextBox As System.Windows.Forms.TextBox
    Private WithEvents imageYearTextBox As System.Windows.Forms.TextBox
    Private WithEvents imageYearLabel As System.Windows.Forms.Label
    Private WithEvents LOPreviewAxWebBrowser As AxSHDocVw.AxWebBrowser
    Private WithEvents previewObjectLinkLabel As System.Windows.Forms.LinkLabel
    Private WithEvents lomMenuItem As System.Windows.Forms.MenuItem


    Private WithEvents exchangeMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Private WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Private WithEvents backupUtilityMenuItem As System.Windows.Forms.MenuItem

    Private WithEvents podcastDLMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents podcastChnlMenuItem As System.Windows.Forms.MenuItem

    Private WithEvents podcastEpisodeListView As System.Windows.Forms.ListView
    Private WithEvents BtnPodcastDelete As System.Windows.Forms.Button

#End Region
End Class

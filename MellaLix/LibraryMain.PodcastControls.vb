' Declares, for the LibraryMain form, the Windows Forms controls behind the podcast editing area,
' plus several menu items, panels and two timers. It holds only fields and no logic. Every field
' is declared WithEvents. Any method elsewhere in the partial class that names one of these fields
' in a Handles clause is attached to that control's events when a control is assigned to the
' field. It is detached again when the field is reassigned or set to Nothing.
Imports System.Threading
Imports System.ServiceModel
Imports ElvaRia.Library.Components
Imports ElvaRia.Library.Components.Utilities
Imports ElvaRia.Components.Configuration
Imports ElvaRia.License
Imports ElvaRia.Library.DownloadService.Ui.Classic
Imports ElvaRia.Library.DownloadService.Ui.Logic
Imports ElvaRia.Cache.Manager

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ElvaRia.CvControls.Interfaces.ILibraryTreeView
    Implements System.IServiceProvider

#Region "Class Attribute"

    ''' <summary>
    ''' The add button and the episode group box, with its up and down shift buttons, form the
    ''' episode part of the podcast area. Being Private, they are reachable only from code inside
    ''' LibraryMain.
    ''' </summary>
    Private WithEvents BtnPodcastAdd As System.Windows.Forms.Button
    Private WithEvents PodcastEpisodesGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents BtnShiftPodcastEpUp As System.Windows.Forms.Button
    Private WithEvents BtnShiftPodcastEpDown As System.Windows.Forms.Button
    Private WithEvents podcastDetailsGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents podcastDescriptionTextBox As System.Windows.Forms.TextBox
    Private WithEvents podcastItemCodeTextBox As System.Windows.Forms.TextBox
    Private WithEvents podcastProducerTextBox As System.Windows.Forms.TextBox
    Private WithEvents podcastTitleTextBox As System.Windows.Forms.TextBox
    Private WithEvents podcastAgeGroupTextBox As System.Windows.Forms.TextBox
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents TextBox9 As System.Windows.Forms.TextBox
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents Label7 As System.Windows.Forms.Label
    ''' <summary>
    ''' The resources group repeats the episode group's layout, with its own shift up and down
    ''' buttons and its add and delete buttons beside podcastResourceListView.
    ''' </summary>
    Private WithEvents podcastResourcesGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents BtnShiftPodcastResUp As System.Windows.Forms.Button
    Private WithEvents BtnShiftPodcastResDown As System.Windows.Forms.Button
    Private WithEvents BtnPodcastResourceAdd As System.Windows.Forms.Button
    Private WithEvents BtnPodcastResourceDelete As System.Windows.Forms.Button
    Private WithEvents podcastResourceListView As System.Windows.Forms.ListView
    Private WithEvents podcastSourceTextBox As System.Windows.Forms.TextBox
    Private WithEvents podcastSourceLabel As System.Windows.Forms.Label
    Private WithEvents podcastAddEpisodeLabel As System.Windows.Forms.Label
    Private WithEvents podcastAddResourceLabel As System.Windows.Forms.Label
    Private WithEvents ldapAccessManagerMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents podcastPublisherTextBox As System.Windows.Forms.TextBox
    ''' <summary>
    ''' These column headers belong to the episode and resource list views. A ColumnHeader is shown
    ''' only after it is added to a ListView's Columns collection.
    ''' </summary>
    Private WithEvents podcastEpisodeTitleColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents podcastEpisodeDateColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents podcastResourceTitleColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents podcastResourceFiletypeColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents updateChannelBtn As System.Windows.Forms.Button
    Private WithEvents findMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents SubtitleButton As System.Windows.Forms.Button
    Private WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Private WithEvents DataExporterMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents homeMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents wirelessMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents subtitlePictureBox As System.Windows.Forms.PictureBox

    Private WithEvents SecretMaximizeMenuItem As System.Windows.Forms.MenuItem

    Private WithEvents MediaStorePanel As System.Windows.Forms.Panel

    ''' <summary>
    ''' Two separate Windows Forms timers serve the media store panel. Each raises Tick on the UI
    ''' thread, so its handlers can change controls directly without Invoke, but only while that
    ''' timer is Enabled.
    ''' </summary>
    Private WithEvents mediaStoreOpenTimer As System.Windows.Forms.Timer
    Private WithEvents mediaStoreCloseTimer As System.Windows.Forms.Timer
    Private WithEvents spacingPanel As System.Windows.Forms.Panel

#End Region

    ''' <summary>
    ''' These menu items and the label sit outside the region but follow the same rule: each is
    ''' WithEvents and Private to the form.
    ''' </summary>
    Private WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Private WithEvents mitExtractRecords As System.Windows.Forms.MenuItem
    Private WithEvents mitRecordUpdate As System.Windows.Forms.MenuItem
    Private WithEvents lblAddChapter As System.Windows.Forms.Label

End Class

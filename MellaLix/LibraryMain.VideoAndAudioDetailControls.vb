' Declares, as fields of the LibraryMain form, the text boxes, labels, buttons, list parts, image
' lists, menu items and timers for video details, chapters, resources and audio details. Each
' field is declared WithEvents, so any Handles clause in the class binds to whatever object the
' field currently holds. Assigning a new object to a field moves those handlers onto it. Nothing
' is created here, so every field stays Nothing until it is assigned.
Imports ElvaRia.CvControls.Extensions
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.CvControls.Mime
Imports ElvaRia.CvControls.ViewModels

Imports ElvaRia.Components
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports MellaLix.Tree
Imports ElvaRia.Components.Interfaces
Imports ElvaRia.CvControls.Views
Imports ElvaRia.Library.Components
Imports ElvaRia.Library.Components.Projects
Imports ElvaRia.Services
Imports ElvaRia.Services.Dialogs

Imports DervConfig = MellaLix.Converter.DerivativeConfig


Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ILibraryTreeView, System.IServiceProvider

#Region "Component imports"

    ''' <summary>
    ''' Because these fields are Private, only code inside LibraryMain can reach them, and that
    ''' includes its other partial parts.
    ''' </summary>
    Private WithEvents durationTextBox As System.Windows.Forms.TextBox
    Private WithEvents videoTitleTextBox As System.Windows.Forms.TextBox
    Private WithEvents ageGroupTextBox As System.Windows.Forms.TextBox
    Private WithEvents descriptionLabel As System.Windows.Forms.Label
    Private WithEvents ageGroupLabel As System.Windows.Forms.Label
    Private WithEvents itemCodeLabel As System.Windows.Forms.Label
    Private WithEvents producerLabel As System.Windows.Forms.Label
    Private WithEvents yearLabel As System.Windows.Forms.Label
    Private WithEvents durationLabel As System.Windows.Forms.Label
    Private WithEvents videoTitleLabel As System.Windows.Forms.Label
    Private WithEvents chaptersGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents removeChapterButton As System.Windows.Forms.Button
    Private WithEvents addChapterButton As System.Windows.Forms.Button
    ''' <summary>
    ''' A ColumnHeader shows nothing on its own and takes effect only once it is added to a
    ''' ListView's Columns collection.
    ''' </summary>
    Private WithEvents chapterTitleColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents chapterTimeColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents resourcesGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents addResourceLabel As System.Windows.Forms.Label
    Private WithEvents addResourceButton As System.Windows.Forms.Button
    Private WithEvents removeResourceButton As System.Windows.Forms.Button
    ''' <summary>
    ''' In Details view a ListView shows one column per header, in the order the headers appear in
    ''' Columns.
    ''' </summary>
    Private WithEvents videoResourcesListView As System.Windows.Forms.ListView
    Private WithEvents resourceTitleColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents filenameColumnHeader As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' An ImageList shows nothing by itself and appears only when it is set as a ListView's or
    ''' TreeView's image list.
    ''' </summary>
    Private WithEvents chaptersIcons32 As System.Windows.Forms.ImageList
    Private WithEvents libraryTreeViewIcons32 As System.Windows.Forms.ImageList
    Private WithEvents resourcesListViewIcons32 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Visual Basic names are case-insensitive, so a field named shiftChapterDownButton anywhere in
    ''' the class would clash with these capitalized names.
    ''' </summary>
    Private WithEvents ShiftChapterDownButton As System.Windows.Forms.Button
    Private WithEvents ShiftChapterUpButton As System.Windows.Forms.Button
    Private WithEvents ShiftResourceDownButton As System.Windows.Forms.Button
    Private WithEvents ShiftResourceUpButton As System.Windows.Forms.Button
    Private WithEvents connectToLibraryMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents refreshMenuItem As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Windows Forms timers raise Tick on the UI thread, so a handler can touch these controls
    ''' directly, but the form stays blocked while the handler runs.
    ''' </summary>
    Private WithEvents statusCheckTimer As System.Windows.Forms.Timer
    Private WithEvents localSystemInfoMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents expiredVideoCheckTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' The audio fields follow the video names with an audio prefix, and only the audio set
    ''' declares source fields.
    ''' </summary>
    Private WithEvents audioDetailsGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents audioYearTextBox As System.Windows.Forms.TextBox
    Private WithEvents audioDurationTextBox As System.Windows.Forms.TextBox
    Private WithEvents audioTitleTextBox As System.Windows.Forms.TextBox
    Private WithEvents audioYearLabel As System.Windows.Forms.Label
    Private WithEvents audioDurationLabel As System.Windows.Forms.Label
    Private WithEvents audioDescriptionTextBox As System.Windows.Forms.TextBox
    Private WithEvents audioSourceTextBox As System.Windows.Forms.TextBox
    Private WithEvents audioItemCodeTextBox As System.Windows.Forms.TextBox
    Private WithEvents audioProducerTextBox As System.Windows.Forms.TextBox
    Private WithEvents audioAgeGroupTextBox As System.Windows.Forms.TextBox
    Private WithEvents audioDescriptionLabel As System.Windows.Forms.Label
    Private WithEvents audioAgeGroupLabel As System.Windows.Forms.Label
    Private WithEvents audioSourceLabel As System.Windows.Forms.Label
    Private WithEvents audioItemCodeLabel As System.Windows.Forms.Label
#End Region

End Class

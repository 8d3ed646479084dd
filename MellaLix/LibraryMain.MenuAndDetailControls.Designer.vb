Partial Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ElvaRia.CvControls.Interfaces.ILibraryTreeView, System.IServiceProvider

    Private WithEvents cdvrMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents Manager247MenuItem As System.Windows.Forms.MenuItem
    Private WithEvents lblAddImageFile As System.Windows.Forms.Label
    Private WithEvents txtSelectedRecordId As System.Windows.Forms.TextBox
    Private WithEvents chaptersListView As System.Windows.Forms.ListView
    Private WithEvents miOptionsV2 As System.Windows.Forms.MenuItem
    Private WithEvents formTooltip As System.Windows.Forms.ToolTip
    Private WithEvents miCreatePdfContent As System.Windows.Forms.MenuItem

End Class

Imports XPTable
Imports XPTable.Models
Imports XPTable.Editors
Imports XPTable.Events
Imports XPTable.Renderers
Imports XPTable.Sorting

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IServiceProvider


#Region " Windows Form Designer generated code "

    Private WithEvents colTrsQueueProgress As XPTable.Models.ProgressBarColumn

    Private WithEvents colTrsQueueAction As XPTable.Models.ButtonColumn
    Private WithEvents transcodeQueueForAShowColumnModel As ColumnModel
    Private WithEvents transcodeQueueForAShowQueueTableModel As TableModel
    Private WithEvents transcodeQueueForShowsTableColumnModel As ColumnModel
    Private WithEvents transcodeQueueForShowsTableModel As TableModel
    Private WithEvents transcodeQueueForShowsTable As XPTable.Models.Table
    Private WithEvents transcodeQueueForShowsPanel As System.Windows.Forms.Panel
    Private WithEvents transcodeQueueForShowsPanelAnimationTimer As System.Windows.Forms.Timer
    Private WithEvents colTrsQueueCustomer As XPTable.Models.TextColumn

    Friend WithEvents colError As XPTable.Models.ImageColumn

    Friend WithEvents colTrsQueueSubmitShow As XPTable.Models.ImageColumn
    Friend WithEvents colCnvQueueSubmitShow As XPTable.Models.ImageColumn
    Friend WithEvents editQueueRecordStatusIcon As XPTable.Models.ImageColumn
    Friend WithEvents pnlSearchResults As System.Windows.Forms.Panel
    Friend WithEvents btnSearch2 As System.Windows.Forms.Button
    Friend WithEvents lblSearchResults As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
#End Region

End Class

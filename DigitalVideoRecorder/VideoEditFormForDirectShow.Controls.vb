' Holds the form's labels, buttons, text boxes, timers, image list and context-menu items as
' private WithEvents fields of a partial class that derives from Form. Only declarations appear
' here, so each field is Nothing until something assigns it. Because the fields are WithEvents,
' any method of the class can subscribe to their events with a Handles clause, and assigning a new
' object to a field moves those handlers to it.
Partial Public Class VideoEditFormForDirectShow

  Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Using a member through any of these fields throws NullReferenceException until the field
    ''' holds a control.
    ''' </summary>
    Private WithEvents currentHourLabel As Label

    Private WithEvents currentMinuteLabel As Label

    Private WithEvents currentSecondLabel As Label

    Private WithEvents totalHourLabel As Label

    Private WithEvents totalMinuteLabel As Label

    Private WithEvents totalSecondLabel As Label

#Region "Chapter and List"

    ''' <summary>
    ''' Three Timer fields are declared: this one, updateSliderPositionTimer and fadeInTimer. Each
    ''' raises Tick on its own interval.
    ''' </summary>
    Private WithEvents updatePlayerPositionTimer As Timer
    Private WithEvents Label3 As Label
    Private WithEvents Label5 As Label
    Private WithEvents Label6 As Label
    Private WithEvents startTimeColumnHeader As ColumnHeader
    Private WithEvents endTimeColumnHeader As ColumnHeader
    Private WithEvents txtTitle As System.Windows.Forms.TextBox
    Private WithEvents lblTitle As Label
    Private WithEvents btnCancel As Button
    Private WithEvents autoInsertMinutesTextBox As TextBox
    Private WithEvents autoInsertSecondsTextBox As TextBox
    Private WithEvents autoInsertSecondsLabel As Label
    Private WithEvents autoInsertMinutesLabel As Label
    Private WithEvents skipForward5Button As Button
    Private WithEvents skipBack5Button As Button

    Private WithEvents PlayerPanel As PreviewPanel

    Private WithEvents currentPosButton As Button

    Private WithEvents updateSliderPositionTimer As Timer

    Private WithEvents ChapterLabelFirstFrame As Label

    Private WithEvents ChapterLabelLastFrame As Label

    Private WithEvents LabelCurrentFrameFill As Label

    Private WithEvents ChapterLabelCurrentFrameFill As Label

    Private WithEvents chapterCurrentPosButton As Button

    Private WithEvents stateToggleButton As Button

    Private WithEvents moveNumericUpDown As NumericUpDown

    Private WithEvents navigateIconImageList As ImageList

    Private WithEvents fadeInTimer As Timer

    Private WithEvents subtitlesColumnHeader As ColumnHeader

    Private WithEvents SplitTimesContextMenu As ContextMenu

    Private WithEvents RenameMenuItem As MenuItem
    Private WithEvents AutoSegMenuItem As MenuItem
    Private WithEvents MergeMenuItem As MenuItem
    Private WithEvents pnlListEdit As FlowLayoutPanel
    Private WithEvents pnlAutoSegment As Panel
    Private WithEvents pnlMerge As Panel
#End Region


End Class

' Holds the declarations for a subtitle editing form: grid columns for each subtitle's times, text
' and state, file dialog filters for subtitle and video files, and the form's working fields.
' These fields include flags, counters, wait handles and controllers. Dispose releases the
' designer's component container before the base form.
Imports System.Threading
Imports System.ComponentModel
Imports FenviNor
Imports System.IO.Path

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ElvaRiaSubtitleEditForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each subtitle row in the grid has these four text columns: start time, end time, text and
    ''' item state.
    ''' </summary>
    Friend WithEvents dgvSubtitleColStartTime As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvSubtitleColEndTime As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvSubtitleColSubtitleText As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvSubtitleColItemState As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblDuration As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label

    ''' <summary>
    ''' Both events are Friend, so the splash screen can follow the loading progress.
    ''' </summary>
    Friend Event StateChanged As StateChangedEventHandler
    Friend Event ProcessProgressChanged As ProcessProgressChangedEventHandler

    Private Const MAX_ACTIVITY_INDICATOR_VALUE As Integer = 3

    ''' <summary>
    ''' Dialog filters alternate between a display label and a pattern, separated by "|". This one
    ''' gives two choices, and the first pair is selected by default.
    ''' </summary>
    Private Const FILE_DIALOG_FILTER_SUBTITLE_FILE As String = "SRT Subtitle Files (*.srt)|*.srt|All Files (*.*)|*.*"
    ''' <summary>
    ''' Several patterns within one choice are joined with ";", so the first of the five entries
    ''' matches wmv, mpg and avi files together.
    ''' </summary>
    Private Const FILE_DIALOG_FILTER_VIDEO_FILE As String = "All Videos (*.wmv, *.mpg, *.avi)|*.wmv;*.mpg;*.avi|WMV Videos (*.wmv)|*.wmv|MPEG Videos (*.mpg)|*.mpg|AVI Videos (*.avi)|*.avi|All Files (*.*)|*.*"

    Dim blSuspendUiUpdate As Boolean
    Dim blSuspendDataGridUpdate As Boolean
    Dim blUpdatingDataSet As Boolean
    Dim blDisableTimeLabelClick As Boolean
    Dim blAutoExportToLibrary As Boolean
    Dim blFirstTabPress As Boolean
    Dim intProcCount As Integer
    Dim intNumProcOnLoad As Integer
    Dim intCntEditField As EditField
    Dim intCntEditMode As EditMode
    Dim intOrgDataGridWidth As Integer
    Dim intOrgGrbPlayerAndDataHeight As Integer
    Dim intNxtNewStartTime As Long
    Dim mutMainProcess As Mutex
    Dim cntStrState As String
    ''' <summary>
    ''' A RegisteredWaitHandle, an AutoResetEvent and a CvEventArgs are kept as a group here, and
    ''' again for the grid just below.
    ''' </summary>
    Dim cntTrkRegHandle As System.Threading.RegisteredWaitHandle
    Dim cntTrkSigHandle As System.Threading.AutoResetEvent
    Dim cntTrkState As CvEventArgs
    Dim cntDgvRegHandle As System.Threading.RegisteredWaitHandle
    Dim cntDgvSigHandle As System.Threading.AutoResetEvent
    Dim cntDgvState As CvEventArgs

    Dim cntPlayer As DorvoVel.PlayerControl.CvPlayer
    Dim ctrlText As DorvoVel.TextControl.CvTextControl
    Dim ctrlFile As FileController
    Dim ctrlPlayback As PlaybackController
    Dim ctrlSubtitlePreview As SubtitlePreviewController

    Dim cntLstMiOpenedMovies As ArrayList

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if disposing the components throws.
        Try
            ' Components are released only during explicit disposal, and only when the designer
            ' created a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class

' Declares the subtitle editing form's control fields and two properties that keep related state
' consistent. Setting CurrentEditMode stores the mode, then refreshes the mode display and the
' subtitle edit info text. Setting State normalizes the message, advances a process counter, and
' recomputes ProcessProgress as a percentage of intNumProcOnLoad. It then raises StateChanged, so
' listeners read the message and progress together.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports ElvaRia.Base
Imports ElvaRia.CvControls
Imports ElvaRia.CommonFolder
Imports ElvaRiaSubtitleCreator.ElvaRia.CommonFolder
Imports ElvaRia.Components.FootpedalLibrary
Imports DorvoVel.My
Imports DorvoVel.My.Resources
Imports System.Threading


Partial Friend Class ElvaRiaSubtitleEditForm
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"

    ''' <summary>
    ''' Each control is declared WithEvents so that handlers elsewhere in the class can bind to its
    ''' events through Handles clauses.
    ''' </summary>
    Private WithEvents dgvSubtitleItem As System.Windows.Forms.DataGridView
    Private WithEvents btnNxtConflict As System.Windows.Forms.Button
    Private WithEvents btnStopPlayingSelectedSection As System.Windows.Forms.Button
    Private WithEvents chkRepeatPlaybackSelectedSection As System.Windows.Forms.CheckBox
    Private WithEvents btnPreConflict As System.Windows.Forms.Button
    Private WithEvents lblNumOfConflicts As System.Windows.Forms.Label
    Private WithEvents grbPlayerAndData As System.Windows.Forms.GroupBox
    Private WithEvents grbSubtitleEdit As System.Windows.Forms.GroupBox
    Private WithEvents lblGrbStartTimeTitle As System.Windows.Forms.Label
    Private WithEvents lblGrbEndTimeTitle As System.Windows.Forms.Label
    Private WithEvents lblGrbStartTimeEdit As System.Windows.Forms.LinkLabel
    Private WithEvents lblGrbEndTimeEdit As System.Windows.Forms.LinkLabel
    Private WithEvents miFileRecentOpenedMovieFiles As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miFileClearRecentOpenedMovies As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miFileNoMovieRecentOpened As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miFileSepRecentOpenedMovie As System.Windows.Forms.ToolStripSeparator
    Private WithEvents miOptionSepNewItem As System.Windows.Forms.ToolStripSeparator
    Private WithEvents miOptionResetAllSettings As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miOptionAdjustPlaybackSpeed As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miOptionSepPlayback As System.Windows.Forms.ToolStripSeparator
    Private WithEvents cmsSubtitleItemUpdateTimeWithCurrent As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents cmsSubtitleItemSepUpdateTime As System.Windows.Forms.ToolStripSeparator
    Private WithEvents cmbPlaybackSpeed As System.Windows.Forms.ComboBox
    Private WithEvents lblPlaybackSpeedTitle As System.Windows.Forms.Label
    Private WithEvents lblPlaybackSpeedPercentageSign As System.Windows.Forms.Label
    Private WithEvents miOptionAdjustNavigationSpeed As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents imgEditMode As System.Windows.Forms.ImageList
    Private WithEvents ptbEditMode As System.Windows.Forms.PictureBox
    Private WithEvents lblStatusBarMessage As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents lblStatusBarImage As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents lblStatusBarActivityIndicator As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents miFilePreferenceOption As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miFileSepFilePreference As System.Windows.Forms.ToolStripSeparator
    Private WithEvents pnlStartTime As System.Windows.Forms.Panel
    Private WithEvents pnlEndTime As System.Windows.Forms.Panel
    Private WithEvents lblUndoChanged As System.Windows.Forms.LinkLabel
    Private WithEvents miFileRecoverAutoSaveData As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miFileNewSubtitleFile As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents pnlVideoDetails As VideoDetailPanel
    Private WithEvents pnlInfo As InformationPanel
    Private WithEvents lblPlayerPanelTopMargin As System.Windows.Forms.Label
    Private WithEvents lblPlayerPanelTitle As GradientLabel
    Private WithEvents txtGrbMovieDetailsVideo As System.Windows.Forms.TextBox
    Private WithEvents txtGrbMovieDetailsChapter As System.Windows.Forms.TextBox
    Private WithEvents txtGrbMovieDetailsCate As System.Windows.Forms.TextBox
    Private WithEvents btnRefresh As System.Windows.Forms.Button

#End Region

    ''' <summary>
    ''' This menu item sits outside the designer region but is also WithEvents, so its events can be
    ''' handled the same way as the controls above.
    ''' </summary>
    Private WithEvents miFileSaveAndExitOption As System.Windows.Forms.ToolStripMenuItem


    Private Property CurrentEditMode() As EditMode
        '-------------------------------------
        ' Get or set the current edit mode.
        ' The main purpose of this property is to maintain the current edit mode variable and the edit mode 
        ' display variable in sync.
        '-------------------------------------
        Get
            Return intCntEditMode
        End Get

        Set(ByVal value As EditMode)
            Dim strErrMessage As String = String.Empty
            Try
                ' The field is assigned before the two refresh calls, so by the time they run, the
                ' getter already returns the new mode.
                intCntEditMode = value

                UpdateEditModeUi()

                SetSubtitleEditInfoText()

            Catch ex As System.Threading.ThreadAbortException
                ' A thread abort is passed on rather than logged, so it is not absorbed by the
                ' general handler below.
                Throw ex
            Catch ex As Exception
                ' Any other failure is logged with a fixed identifier and swallowed, so the setter
                ' never throws. The new mode stays stored even if refreshing the display failed.
                CvLog.RecordMessage(ex, "Error occurred while updating the current edit mode display.", _
                                    "{D323FE98-7E27-4e83-85DA-29F3E1266D85}")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the State.
    ''' </summary>
    Friend Property State() As String
        'Updates the process progress and increments the process count, 
        'so the user sees the process is active by reading the state.
        Get
            ' Nothing is replaced with an empty string here, so the getter never returns Nothing.
            If cntStrState Is Nothing Then
                cntStrState = String.Empty
            End If
            Return cntStrState
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                cntStrState = String.Empty
            Else
                ' Surrounding whitespace is dropped, so a value of "  Loading  " is stored as
                ' "Loading".
                cntStrState = value.Trim
            End If

            ' The count advances on every assignment, including repeated or Nothing values.
            ' Progress therefore tracks how many times State was set, not how many distinct
            ' messages were set.
            intProcCount = intProcCount + 1
            ' Because VB's / operator is floating-point division, 3 sets against an
            ' intNumProcOnLoad of 12 give 3 / 12 = 0.25, which yields 25. CInt rounds halves to
            ' even, so 1 / 8 * 100 = 12.5 becomes 12. The result is not capped at 100. If
            ' intNumProcOnLoad is zero, the conversion throws.
            ProcessProgress = CInt((intProcCount / intNumProcOnLoad) * 100)
            ' The event is raised only after the message and progress are both updated, so
            ' handlers see the new values of State and ProcessProgress.
            RaiseEvent StateChanged(Me, New FenviNor.CvEventArgs)
        End Set
    End Property

End Class

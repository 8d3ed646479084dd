' Adapts the media editor's progress callbacks to one row of an XPTable on MainForm. Each Value
' assignment signals the optional wait handle and turns the value into a percentage of the Minimum
' to Maximum range. It stores that percentage in the form's curVideoConversionProgress and, on the
' form's UI thread, passes it with the row to UpdateTranscodeProgress. Status, message, title and
' merge-control calls are accepted and ignored.
Imports ElvaRia.Components.MediaEditor
Imports XPTable.Models
Imports System.Threading

Public Class XPTableProcessMonitor
    Implements IProgressMonitor, IStatusBarService

    Private _owner As MainForm
    Private _sourceRow As Row
    Private _waitHandle As EventWaitHandle
    Private _maximum As Integer = 100
    Private _minimum As Integer = 0
    Private _value As Integer = 0
    Private _status As String

    ''' <summary>
    ''' waitHandle may be Nothing; the Value setter checks for that before signalling it.
    ''' </summary>
    Public Sub New(ByVal owner As MainForm, ByVal row As Row, ByVal waitHandle As EventWaitHandle)
        _owner = owner
        _waitHandle = waitHandle
        _sourceRow = row
    End Sub

    Public ReadOnly Property WaitHandle() As EventWaitHandle
        Get
            Return _waitHandle
        End Get
    End Property

    Public Property Maximum() As Integer Implements IProgressMonitor.Maximum
        Get
            Return _maximum
        End Get
        Set(ByVal value As Integer)
            _maximum = value
        End Set
    End Property

    Public Property Minimum() As Integer Implements IProgressMonitor.Minimum
        Get
            Return _minimum
        End Get
        Set(ByVal value As Integer)
            _minimum = value
        End Set
    End Property

    Public Property Value() As Integer Implements IProgressMonitor.Value
        Get
            Return _value
        End Get
        Set(ByVal value As Integer)
            _value = value
            ' Signalled on every update, so a thread waiting on the handle is released as soon as
            ' the first progress value arrives.
            If (Not (WaitHandle) Is Nothing) Then
                WaitHandle.Set()
            End If
            ' The / operator divides as Double, and the result is converted to Integer: Minimum 0,
            ' Maximum 200 and value 50 give 0.25 × 100 = 25. Maximum must differ from Minimum,
            ' because a zero range yields NaN or infinity and the Integer conversion then throws
            ' OverflowException.
            Dim progress As Integer = ((value - Minimum) / (Maximum - Minimum)) * 100
            _owner.curVideoConversionProgress = progress
            ' Invoke blocks the calling thread until the form's UI thread has run InnerSetValue;
            ' the form field above has already been written off the UI thread.
            If (_owner.InvokeRequired) Then
                _owner.Invoke(New Action(Of Object)(AddressOf InnerSetValue), progress)
            Else
                InnerSetValue(progress)
            End If
        End Set
    End Property

    Private Sub InnerSetValue(ByVal val As Object)
        _owner.UpdateTranscodeProgress(_sourceRow, CInt(val))
    End Sub

    Public Sub SetStatus(ByVal status As String) Implements IStatusBarService.SetStatus
    End Sub

    ' Messages, the video title and the merge buttons belong to the chapter merge: this monitor shows progress only.
    Private Sub IProgressMonitor_UpdateMessage(ByVal msg As String, Optional ByVal ex As Exception = Nothing) Implements IProgressMonitor.UpdateMessage
    End Sub
    Private Sub IProgressMonitor_UpdateVideoTitle(ByVal title As String) Implements IProgressMonitor.UpdateVideoTitle
    End Sub
    Private Sub IProgressMonitor_EnableStartMergeControl(ByVal toEnable As Boolean) Implements IProgressMonitor.EnableStartMergeControl
    End Sub
    Private Sub IProgressMonitor_EnableStopMergeControl(ByVal toEnable As Boolean) Implements IProgressMonitor.EnableStopMergeControl
    End Sub
    Private Sub IProgressMonitor_ShowStartMergeControl() Implements IProgressMonitor.ShowStartMergeControl
    End Sub
    Private Sub IProgressMonitor_ShowStopMergeControl() Implements IProgressMonitor.ShowStopMergeControl
    End Sub
End Class

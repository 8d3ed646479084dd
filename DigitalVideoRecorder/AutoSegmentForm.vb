' Shows a dialog that asks for a minutes-and-seconds interval and turns it into a total number of
' seconds, which the caller reads from SplitEverySeconds. The constructor fills both boxes from
' the given defaults. Each box's Validating handler rewrites typed text as a plain integer or
' restores the default. OK runs AutoInsertSplits, which converts both boxes and stores their sum.
' Cancel closes without computing, so SplitEverySeconds stays 0 unless OK ran.
Imports System.ComponentModel
Public Class AutoSegmentForm
    ''' <summary>
    ''' Both defaults are kept so the Validating handlers can put them back when a box is emptied or
    ''' holds an invalid value.
    ''' </summary>
    Private defaultMin As Short
    Private defualtSec As Short
    ''' <summary>
    ''' Stays 0 until AutoInsertSplits runs.
    ''' </summary>
    Private _splitEverySeconds As Integer
#Region " Public Properties "
    Public ReadOnly Property SplitEverySeconds() As Integer
        Get
            Return _splitEverySeconds
        End Get
    End Property
#End Region
    Public Sub New(ByVal defaultMin As Short, ByVal defaultSec As Short)
        'This call is requred by the Windows Form designer.
        'Add any initialization after the InitializeComponents()call.

        InitializeComponent()
        Me.defaultMin = defaultMin
        Me.defualtSec = defaultSec


        ' PadLeft(1, "0") leaves any non-empty number string unchanged; for example, 7 gives "7".
        Me.autoInsertMinutesTextBox.Text = Me.defaultMin.ToString.PadLeft(1, "0")

        ' Only a zero default gets two digits: 0 shows as "00", but 5 shows as "5", not "05".
        If defualtSec = 0 Then
            Me.autoInsertSecondsTextBox.Text = defualtSec.ToString.PadLeft(2, "0")
        Else
            Me.autoInsertSecondsTextBox.Text = defualtSec.ToString.PadLeft(1, "0")
        End If
    End Sub


    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        ' The interval is computed before closing so the caller can read SplitEverySeconds once
        ' the dialog returns.
        AutoInsertSplits()
        Me.Close()
    End Sub

    Private Sub AutoInsertSplits()

        Dim seconds As Integer = 0
        Dim minutes As Integer = 0

        Try
            ' The string is converted to Integer implicitly; text that does not convert, such as
            ' "abc", throws, and the Catch resets it to zero.
            seconds = Me.autoInsertSecondsTextBox.Text
        Catch ex As Exception
            Me.autoInsertSecondsTextBox.Text = "00"
            seconds = 0
        End Try

        Try
            minutes = Me.autoInsertMinutesTextBox.Text
        Catch ex As Exception
            Me.autoInsertMinutesTextBox.Text = "00"
            minutes = 0
        End Try

        Try
            ' A total of zero or less would give no usable interval, so five minutes (300 seconds) is
            ' used instead.
            If (seconds + (minutes * 60) <= 0) Then
                Me.autoInsertMinutesTextBox.Text = "05"
                minutes = 5
                Me.autoInsertSecondsTextBox.Text = "00"
                seconds = 0
            End If
        Catch ex As Exception
            Me.autoInsertMinutesTextBox.Text = "00"
            minutes = 0
        End Try
        ' For example, 2 minutes and 30 seconds give 150, and zero in both boxes gives 300.
        _splitEverySeconds = seconds + (minutes * 60)


    End Sub

    Private Sub autoInsertMinutesTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles autoInsertMinutesTextBox.TextChanged
    End Sub

    Private Sub autoInsertSecondsTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles autoInsertSecondsTextBox.TextChanged
    End Sub

    Private Sub cancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelBtn.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' An empty box gets the default minutes. Other text is parsed with Convert.ToInt32 and written
    ''' back, so "07" becomes "7". A non-number shows a message and restores the default. e.Cancel
    ''' is never set, so focus can always leave the box.
    ''' </summary>
    Private Sub autoInsertMinutesTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles autoInsertMinutesTextBox.Validating
        Dim textbox As TextBox = DirectCast(sender, TextBox)
        If textbox.Text.Equals(String.Empty) Then
            textbox.Text = defaultMin.ToString
        End If
        Try
            textbox.Text = Convert.ToInt32(textbox.Text).ToString.PadLeft(1, "0")
        Catch ex As FormatException
            MsgBox("Invalid numerical value detected.", MsgBoxStyle.Exclamation, "ElvaRia Video Editor")
            textbox.Text = defaultMin.ToString
        Catch ex As Exception
            textbox.Text = defaultMin.ToString

        End Try

    End Sub

    Private Sub autoInsertSecondsTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles autoInsertSecondsTextBox.Validating
        Dim textbox As TextBox = DirectCast(sender, TextBox)
        ' An empty box is refilled with the default, and validation stops there.
        If textbox.Text.Equals(String.Empty) Then
            If defualtSec = 0 Then
                textbox.Text = defualtSec.ToString.PadLeft(2, "0")
            Else
                textbox.Text = defualtSec.ToString.PadLeft(1, "0")
            End If

            Exit Sub
        End If


        Try
            ' Only a literal "0" or "00" is padded to two digits; any other value keeps its parsed
            ' form, so "007" becomes "7".
            If textbox.Text.Equals("00") Or textbox.Text.Equals("0") Then

                textbox.Text = Convert.ToInt32(textbox.Text).ToString.PadLeft(2, "0")

            Else
                textbox.Text = Convert.ToInt32(textbox.Text).ToString.PadLeft(1, "0")

            End If


        Catch ex As FormatException
            MsgBox("Invalid numerical value detected.", MsgBoxStyle.Exclamation, "ElvaRia Video Editor")
            If defualtSec = 0 Then
                textbox.Text = defualtSec.ToString.PadLeft(2, "0")
            Else
                textbox.Text = defualtSec.ToString.PadLeft(1, "0")
            End If
        Catch ex As Exception
            If defualtSec = 0 Then
                textbox.Text = defualtSec.ToString.PadLeft(2, "0")
            Else
                textbox.Text = defualtSec.ToString.PadLeft(1, "0")
            End If
        End Try
    End Sub
End Class

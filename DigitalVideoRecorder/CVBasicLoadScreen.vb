' Shows a borderless, topmost, screen-centered window that holds one gradient label with a
' message. UpdateMessage swaps the label text through CalbeVex.Instance() and then pauses the
' caller. Closing the form starts a fade-out through the same instance.
Imports System.Threading
Imports CalbeVex
Imports ElvaRia.CvControls
Imports System.ServiceProcess
Imports System.Management

Public Class CVBasicLoadScreen
    Inherits Form

    Private gl As GradientLabel
    Sub New(ByVal txt As String, ByVal w As Integer, ByVal h As Integer)

        Me.Height = h
        Me.Width = w

        ' The label has the same width and height as the form and sits at its top-left corner, so
        ' the label is all the window shows.
        gl = New ElvaRia.CvControls.GradientLabel With {
            .Size = New Size(w, h),
            .Text = txt,
            .Font = New Font("Segoe UI", 10, FontStyle.Regular, GraphicsUnit.Point, 0),
            .ForeColor = Color.White,
            .Location = New Point(0, 0),
            .TextAlign = ContentAlignment.MiddleCenter}

        Me.Controls.Add(gl)
        Me.Refresh()
        Me.TopMost = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.StartPosition = FormStartPosition.CenterScreen
    End Sub

    Public Sub UpdateMessage(ByVal msg As String, Optional ByVal displayTimeMilliSeconds As Integer = 100)
        CalbeVex.Instance().UpdateComponentText(gl, msg)
        ' Blocks the calling thread for the given time, 100 ms by default, so the new text stays
        ' up before the caller continues.
        Thread.Sleep(displayTimeMilliSeconds)
    End Sub


    Private Sub CVBasicLoadScreen_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        CalbeVex.Instance().UpdateComponentOpacityFadeOut(Me)
    End Sub


End Class

Imports System.IO

Namespace ElvaRia.Player.Ui.Windows

    ''' <summary>Runs UI work on the thread of the program's main window (the base control).</summary>
    Public NotInheritable Class UiInvokerExtension
        Private Shared baseControl As Control

        Public Shared Sub SetBaseControl(ByVal control As Control)
            baseControl = control
        End Sub

        ''' <summary>Runs the action on the base control's thread (waiting for it); at once without one, or on that thread.</summary>
        Public Shared Sub Dispatch(ByVal action As Action)
            Dim control = baseControl
            If control Is Nothing OrElse control.IsDisposed OrElse Not control.IsHandleCreated OrElse Not control.InvokeRequired Then
                action()
            Else
                control.Invoke(action)
            End If
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Player.Ui.Windows.ViewControllers

    ''' <summary>
    ''' The front page the main window shows while nothing in the library is selected: a welcome
    ''' text and, when TrainingSectionVisible, the training section that opens the user manual
    ''' (ElvaRiaUserManual.pdf beside the program).
    ''' </summary>
    Public Class FrontPageViewController
        Private ReadOnly owner As Control

        Public Sub New(ByVal owner As Control)
            Me.owner = owner
        End Sub

        Public Property TrainingSectionVisible As Boolean = True

        ''' <summary>The front page panel last added.</summary>
        Public ReadOnly Property FrontPagePanel As Panel

        Public Sub AddFrontPagePanel(ByVal container As Control, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
            Dim page As New Panel With {.Left = x, .Top = y, .Width = width, .Height = height, .BackColor = Color.White, .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom}
            page.Controls.Add(New Label With {.Text = "Welcome to " & If(owner IsNot Nothing, owner.Text, "ElvaRia"), .Font = New Font(SystemFonts.DefaultFont.FontFamily, 14, FontStyle.Bold), .Location = New Point(16, 16), .AutoSize = True})
            page.Controls.Add(New Label With {.Text = "Select a video, audio, image collection or folder in the library to see and edit its details.", .Location = New Point(18, 52), .Size = New Size(Math.Max(100, width - 36), 36)})
            If TrainingSectionVisible Then
                Dim manual As New LinkLabel With {.Text = "Training: open the user manual", .Location = New Point(18, 96), .AutoSize = True}
                AddHandler manual.LinkClicked, AddressOf Manual_LinkClicked
                page.Controls.Add(manual)
            End If
            container.Controls.Add(page)
            _FrontPagePanel = page
        End Sub

        Private Sub Manual_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
            Dim manualPath As String = Path.Combine(Application.StartupPath, "ElvaRiaUserManual.pdf")
            Try
                Process.Start(manualPath)
            Catch ex As Exception
                MessageBox.Show(owner, "The user manual could not be opened: " & manualPath, "ElvaRia", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Sub
    End Class

End Namespace

''' <summary>
''' Asks whether to delete one item of a folder being deleted: Yes deletes it, Yes to All (OK)
''' deletes it and the rest without asking, No keeps it, Cancel stops asking for this kind of item.
''' </summary>
Friend Class DeleteForm
    Inherits Form

    Friend ReadOnly QuestionLabel As New Label() With {.AutoSize = False, .Dock = DockStyle.Top, .Height = 36, .TextAlign = ContentAlignment.MiddleLeft}
    Friend ReadOnly ChapterLabel As New Label() With {.AutoSize = False, .Dock = DockStyle.Top, .Height = 28, .TextAlign = ContentAlignment.MiddleLeft, .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(420, 120)
        Me.Padding = New Padding(10)

        Dim buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        buttons.Controls.Add(New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel})
        buttons.Controls.Add(New Button() With {.Text = "No", .DialogResult = DialogResult.No})
        buttons.Controls.Add(New Button() With {.Text = "Yes to All", .DialogResult = DialogResult.OK})
        Dim yesButton As New Button() With {.Text = "Yes", .DialogResult = DialogResult.Yes}
        buttons.Controls.Add(yesButton)

        Me.Controls.Add(ChapterLabel)
        Me.Controls.Add(QuestionLabel)
        Me.Controls.Add(buttons)
        Me.AcceptButton = yesButton
        Me.CancelButton = CType(buttons.Controls(0), Button)
    End Sub

End Class

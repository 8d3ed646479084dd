Public Class PredictiveTextBoxControl
    Const MAX_LISTBOX_HEIGHT As Integer = 197
    Const LISTBOX_SEPARATOR_HEIGHT As Integer = 1

    ''' <summary>
    ''' Set by TextBox_KeyDown for any key except Delete, Back, Enter and Escape (Down also clears
    ''' it when the list has items); while set, TextBox_TextChanged completes the text and narrows
    ''' the list.
    ''' </summary>
    Private wordAutoCompleteMode As Boolean = False
    ''' <summary>
    ''' Set by TextBox_KeyDown for Delete and Back; while set, TextBox_TextChanged adds matching
    ''' master items back to the list.
    ''' </summary>
    Private wordRecoverMode As Boolean = False
    ''' <summary>
    ''' Master copy of the items from AddListBoxItems; filtering removes items only from ListBox, so
    ''' this array is where they are restored from.
    ''' </summary>
    Private initialListBoxItems() As String
    ''' <summary>
    ''' What the user typed, picked or preset, without the auto-filled tail.
    ''' </summary>
    Private enteredText As String

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        initialListBoxItems = Nothing
    End Sub

    ''' <summary>
    ''' Event handler for ListBox item clicked by mouse
    ''' </summary>
    Private Sub ListBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox.Click
        ' Closing the list also shrinks the control back to the TextBox height and returns the
        ' caret to the end of the text.
        ListBox.Visible = False
        TextBox.Select(TextBox.Text.Length, 0)
        TextBox.Focus()
        Me.Height = TextBox.Height
    End Sub

    ''' <summary>
    ''' Event handler for ListBox item selected by keyboard
    ''' </summary>
    Private Sub ListBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListBox.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Escape Then
            ListBox.Visible = False
            TextBox.Select(TextBox.Text.Length, 0)
            TextBox.Focus()
            Me.Height = TextBox.Height
        End If
    End Sub

    ''' <summary>
    ''' Event handler for ListBox loosing its focus
    ''' </summary>
    Private Sub ListBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox.LostFocus
        ListBox.Visible = False
        TextBox.Select(TextBox.Text.Length, 0)
        Me.Height = TextBox.Height
    End Sub

    ''' <summary>
    ''' Event handler for ListBox selected index changed
    ''' </summary>
    Private Sub ListBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox.SelectedIndexChanged
        ' A missing selection compares equal to an empty string in Visual Basic, so clearing the
        ' selection leaves the text alone.
        If ListBox.SelectedItem <> "" Then
            TextBox.Text = ListBox.SelectedItem
            enteredText = TextBox.Text
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Event handler for TextBox key down
    ''' </summary>
    Private Sub TextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox.KeyDown
        ' Enter and Escape clear both modes so the TextChanged raised by restoring enteredText
        ' does no matching.
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Escape Then
            wordAutoCompleteMode = False
            wordRecoverMode = False
            ' Enter and Escape drop the auto-filled tail and keep only what was typed, picked or preset.
            TextBox.Text = enteredText
            ListBox.Visible = False
            TextBox.Select(TextBox.Text.Length, 0)
            Me.Height = TextBox.Height
        Else
            ListBox.Visible = True
            Resize_PredictiveTextBox()
            ' Each other key picks exactly one of the two modes: Delete and Back choose recover,
            ' and everything else chooses auto-complete.
            wordAutoCompleteMode = e.KeyCode <> Keys.Delete And e.KeyCode <> Keys.Back
            wordRecoverMode = e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back
            ' Down moves focus into the list and selects the first item; SelectedIndexChanged then
            ' copies it into the TextBox with both modes off.
            If e.KeyCode = Keys.Down And ListBox.Items.Count > 0 Then
                wordAutoCompleteMode = False
                wordRecoverMode = False
                ListBox.Focus()
                If ListBox.Items.Count > 0 Then
                    ListBox.SelectedIndex = 0
                End If
            End If
            ' Raises the control above its siblings so the expanded list is not hidden behind
            ' them.
            Me.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Event handler for TextBox loosing focus
    ''' </summary>
    Private Sub TextBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox.LostFocus
        ' Rewrites the text in the casing of a list item that it equals, ignoring case.
        FindStringInCurrentListBoxItems()
        ' Focus that moved into the list (through Down) keeps the list open.
        If ListBox.Focused = False Then
            ListBox.Visible = False
            TextBox.Select(TextBox.Text.Length, 0)
            Me.Height = TextBox.Height
        End If
    End Sub

    ''' <summary>
    ''' Event handler for TextBox text changed
    ''' </summary>
    Private Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox.TextChanged
        Dim matchedItem As String
        If wordAutoCompleteMode Then
            enteredText = TextBox.Text
            matchedItem = FindStringInInitialListBoxItems(enteredText)
            If matchedItem <> "" Then
                ' Assigning TextBox.Text below raises TextChanged again, so the mode is off during
                ' the assignment and restored afterwards.
                wordAutoCompleteMode = False
                ' The user's own casing is kept and only the rest of the match is added; typing
                ' "ap" against "Apple" gives "ap" + "ple" = "apple".
                TextBox.Text = enteredText + matchedItem.Substring(enteredText.Length)
                Dim ctr As Integer = 0
                Dim itmRemoved As Boolean
                Try
                    ' RemoveAt shifts later items down, so ctr moves forward only when nothing was
                    ' removed.
                    While ctr < ListBox.Items.Count
                        itmRemoved = False
                        If ListBox.Items.Item(ctr).ToUpper.StartsWith(enteredText.ToUpper) = False Or _
                                enteredText.Length = 0 Then
                            ListBox.Items.RemoveAt(ctr)
                            itmRemoved = True
                        End If
                        If itmRemoved = False Then
                            ctr = ctr + 1
                        End If
                    End While
                    Resize_PredictiveTextBox()
                Catch ex As Exception
                End Try
                wordAutoCompleteMode = True
                ' Selects the added tail so the next keystroke overwrites it.
                TextBox.Select(enteredText.Length, matchedItem.Length)
            Else
                ' erase contents of ListBox
                ListBox.Items.Clear()
                Resize_PredictiveTextBox()
            End If
        Else
            If wordRecoverMode Then
                enteredText = TextBox.Text
                matchedItem = FindStringInInitialListBoxItems(enteredText)
                If matchedItem <> "" Then
                    wordRecoverMode = False
                    ' Adds back every master item that starts with the shortened text, ignoring
                    ' case, unless it is already listed.
                    For i = 0 To initialListBoxItems.Length - 1
                        If initialListBoxItems(i).ToUpper.StartsWith(enteredText.ToUpper) And _
                        ListBox.Items.Contains(initialListBoxItems(i)) = False Then
                            ListBox.Items.Add(initialListBoxItems(i))
                        End If
                    Next i
                    Resize_PredictiveTextBox()
                    wordRecoverMode = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the first master item that starts with str, ignoring case; an empty str matches the
    ''' first item, and an empty string comes back when no items are loaded or none match.
    ''' </summary>
    Private Function FindStringInInitialListBoxItems(ByVal str As String) As String
        Dim s As String

        Try
            For i = 0 To initialListBoxItems.Length
                If initialListBoxItems(i).ToUpper.StartsWith(str.ToUpper) Then
                    s = initialListBoxItems(i)
                    Exit For
                End If
            Next
        Catch ex As Exception
            Return ""
        End Try
        Return s
    End Function

    ''' <summary>
    ''' Leaves the text unchanged when no list item equals it.
    ''' </summary>
    Private Sub FindStringInCurrentListBoxItems()
        For i = 0 To ListBox.Items.Count - 1
            If TextBox.Text.ToUpper = ListBox.Items.Item(i).ToUpper Then
                TextBox.Text = ListBox.Items.Item(i)
                Exit For
            End If
        Next
    End Sub

    Private Sub Resize_PredictiveTextBox()
        ' A row is one item height plus a one-pixel separator; with ItemHeight 13, a row is 14.
        Dim rowHeight As Object = ListBox.ItemHeight + LISTBOX_SEPARATOR_HEIGHT
        ' With 14-pixel rows, 5 items give a 70-pixel list, 15 items give 210, which is capped at
        ' 197, and 0 items give 0, which is raised to 17.
        If (rowHeight * ListBox.Items.Count) < MAX_LISTBOX_HEIGHT Then
            ListBox.Height = rowHeight * ListBox.Items.Count
            If ListBox.Height < (rowHeight + 1) Then
                ListBox.Height = (rowHeight + 3)
            End If

            Me.Height = TextBox.Height + ListBox.Height
        ElseIf (rowHeight * ListBox.Items.Count) >= MAX_LISTBOX_HEIGHT Then
            ListBox.Height = MAX_LISTBOX_HEIGHT
            Me.Height = TextBox.Height + ListBox.Height
        End If
    End Sub

    Public Sub AddListBoxItems(ByVal items() As String)
        Dim itms() As String

        ' The list is cleared before BeginUpdate, so only the additions are batched.
        ListBox.Items.Clear()
        ListBox.BeginUpdate()

        For i = 0 To items.Length - 1
            ListBox.Items.Add(items(i))
        Next

        ListBox.EndUpdate()

        ' An empty input array gives an upper bound of -1, which makes an empty master array.
        ReDim itms(ListBox.Items.Count - 1)
        ListBox.Items.CopyTo(itms, 0)

        initialListBoxItems = itms
    End Sub

    Public Sub SetInitTextBoxValue(ByVal txt As String)
        Try
            If txt IsNot Nothing Then
                TextBox.Text = txt
                ' Records the value as entered text so Enter or Escape restores it rather than an
                ' older value.
                enteredText = txt
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub PredictiveTextBoxControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Only widths follow the control; heights are set by Resize_PredictiveTextBox and the
        ' close handlers.
        TextBox.Size = New Size(Me.Size.Width, TextBox.Size.Height)
        ListBox.Size = New Size(Me.Size.Width, ListBox.Size.Height)
    End Sub

    Public Function GetTextBoxValue() As String
        ' Always returns a string, using an empty string when the TextBox reports Nothing.
        If TextBox.Text Is Nothing = False Then
            Return TextBox.Text
        End If
        Return ""
    End Function

End Class

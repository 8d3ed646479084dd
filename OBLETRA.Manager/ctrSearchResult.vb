' Shows one subtitle search result as a user control. Callers fill the properties, then call
' render to lay out and highlight the result. render shortens the title, underlines whole-word
' matches of each search term in the title, and bolds every substring match in the context box. It
' then sizes the title and its hyphen background to the measured width, and moves the lower labels
' up when the context text is narrow. Clicking the title or its background opens an editor on the
' parent form for this result and device; the more link asks the parent form for more results with
' the same title ID.
Imports ElvaRia.Res
Public Class ctrSearchResult

    Private strTitle As String
    Private strTitleId As String
    Private strDescription As String
    Private strSearchContext As String
    Private strChannel As String
    Private strBroadcastStartTime As String
    Private strBroadcastStopTime As String
    Private strSubtitleTime As Long
    Private dtBroadcastDate As DateTime
    Private strSearchTerm As String
    ''' <summary>
    ''' Must be set before the title, background or more link is clicked, since those handlers call
    ''' into it.
    ''' </summary>
    Public ctrParentForm As MainForm

    Private _Device As CV247Host
    Private Property Device() As CV247Host
        Get
            Return _Device
        End Get
        Set(ByVal value As CV247Host)
            _Device = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the device so the click handlers can pass it on to the parent form.
    ''' </summary>
    Public Sub New(ByVal m247Device As CV247Host)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Device = m247Device
    End Sub

    ''' <summary>
    ''' Returns True after full layout, or False if a step inside the Try throws. Title must be set
    ''' first: an unset title throws out of render before the Try rather than returning False.
    ''' </summary>
    Public Function render() As Object
        Dim g As Graphics
        Dim nCollect As Integer
        lblTitleId.Text = TitleID

        ' A title whose first full stop lies after index 40 is cut there. For example, a stop at
        ' index 45 keeps the first 45 characters.
        If Me.strTitle.IndexOf(".") > 40 Then
            Me.strTitle = Me.strTitle.Split(".")(0)
        End If
        ' Titles over 60 characters show the first 56 plus " ...", which is 60 characters in all.
        If Me.strTitle.Length > 60 Then
            Me.lblTitle.Text = Me.strTitle.Substring(0, 56) & " ..."
        Else
            Me.lblTitle.Text = Me.strTitle
        End If
        ' The link names the text before the first hyphen, or the whole title when it has none.
        If Me.lblTitle.Text.ToLower.Split("-").Length > 0 Then
            Me.lblMore.Text = "More search results from " & Me.lblTitle.Text.Split("-")(0)
        Else
            Me.lblMore.Text = "More search results from " & Me.lblTitle.Text
        End If

        Me.lblTime.Text = strBroadcastStartTime & " - " & strBroadcastStopTime
        ' Lower-casing first lets ToTitleCase recase all-capital words, which it otherwise leaves
        ' unchanged.
        Me.RichTextBox1.Text = System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ToTitleCase(Me.RichTextBox1.Text.ToLower)

        ' fnt1 marks whole-word matches in the title, and fnt2 marks substring matches in the
        ' context box.
        Dim fnt1 As New Font("Segoe UI", 14, FontStyle.Bold Or FontStyle.Underline, GraphicsUnit.Pixel)
        Dim fnt2 As New Font(Me.RichTextBox1.Font, FontStyle.Bold)
        Try
            g = Me.CreateGraphics

            ' nCollect starts as the plain title width and is adjusted for each highlighted word.
            ' It ends as the width the title needs with its larger matches, rounded into an
            ' Integer at each step.
            nCollect = g.MeasureString(Me.lblTitle.Text, Me.lblTitle.Font).Width
            ' Quotes are removed and the search is split on spaces, so each word of a quoted
            ' phrase is matched on its own.
            For Each tmpTerm As String In strSearchTerm.Replace("""", "").Split(" ")
                'SECTION 1 - highlight subtitle title text terms and RESIZE 
                Dim intHighlightIndex As Integer = 0
                Dim foundterm = False

                ' intHighlightIndex tracks each word's start by adding the word length plus one
                ' space. For example, in "Late news today", "news" starts at 5.
                For Each tmpWord As String In Me.lblTitle.Text.Split(" ")
                    If tmpTerm.ToLower = tmpWord.ToLower Then
                        foundterm = True
                        Me.lblTitle.SelectionStart = intHighlightIndex
                        Me.lblTitle.SelectionLength = tmpTerm.Length
                        Me.lblTitle.SelectionFont = fnt1
                        ' Swaps the word's plain width for its highlighted width. A word found
                        ' twice in the title is adjusted twice.
                        nCollect = nCollect - g.MeasureString(tmpTerm & " ", Me.lblTitle.Font).Width
                        nCollect = nCollect + g.MeasureString(tmpTerm & " ", fnt1).Width
                    End If
                    intHighlightIndex = intHighlightIndex + tmpWord.Length + 1
                Next
                'SECTION 2 - highlight search context terms
                If tmpTerm.Length > 1 Then
                    ' Terms of one character are skipped here. Longer terms are found anywhere in
                    ' the text, ignoring case.
                    intHighlightIndex = Me.RichTextBox1.Text.ToLower.IndexOf(tmpTerm.ToLower)
                    Do While (intHighlightIndex > -1)
                        Me.RichTextBox1.SelectionStart = intHighlightIndex
                        Me.RichTextBox1.SelectionLength = tmpTerm.Length
                        Me.RichTextBox1.SelectionFont = fnt2
                        ' The search resumes one character after the last hit, so overlapping
                        ' matches are bolded too: "aa" in "aaa" matches at 0 and 1.
                        intHighlightIndex = Me.RichTextBox1.Text.ToLower.IndexOf(tmpTerm.ToLower, intHighlightIndex + 1)
                    Loop

                End If

            Next
            ' When the context measures narrower than 540, the labels below move up 16 and the box
            ' and control shrink by 16.
            If g.MeasureString(Me.RichTextBox1.Text, Me.RichTextBox1.Font).Width < 540 Then
                Me.lblChannel.Location = New System.Drawing.Point(lblChannel.Location.X, lblChannel.Location.Y - 16)
                Me.lblTime.Location = New System.Drawing.Point(lblTime.Location.X, lblTime.Location.Y - 16)
                Me.lblDate.Location = New System.Drawing.Point(lblDate.Location.X, lblDate.Location.Y - 16)
                Me.lblMore.Location = New System.Drawing.Point(lblMore.Location.X, lblMore.Location.Y - 16)
                Me.RichTextBox1.Size = New System.Drawing.Size(RichTextBox1.Width, RichTextBox1.Height - 16)
                Me.Size = New System.Drawing.Size(Me.Width, Me.Height - 16)

            End If

        Catch ex As Exception
            ' The width and underline steps are skipped, while Finally still disposes the graphics.
            render = False
            Exit Function
        Finally
            ' g is still Nothing when CreateGraphics itself failed.
            If Not IsNothing(g) Then
                g.Dispose()
            End If
            ' The highlighted text keeps using the fonts, so they go with the control.
            AddHandler Me.Disposed, Sub()
                                        fnt2.Dispose()
                                        fnt1.Dispose()
                                    End Sub
        End Try

        ' Both take the measured highlighted width, and the background's width is replaced just
        ' below.
        Me.lblTitle.Width = nCollect
        Me.lblBackground.Width = nCollect

        Me.lblBackground.Width = Me.lblTitle.Width * 1.2 '20% extra to prevent underline from breaking up

        ' Appends nCollect + 1 hyphens, so a width of 200 gives 201. Because the text is appended,
        ' each further render call adds more.
        For ctr As Integer = 0 To nCollect
            Me.lblBackground.Text = Me.lblBackground.Text & "-"
        Next

        ' Nothing also compares equal to "" here. With no title ID the link is blanked and the
        ' control shrinks by 16, on top of any earlier shrink.
        If Me.TitleID = "" Then
            Me.lblMore.Text = ""
            Me.Size = New System.Drawing.Size(Me.Width, Me.Height - 16)
        End If
        render = True
    End Function

    Public Property Title() As String
        Get
            Return strTitle
        End Get
        Set(ByVal Value As String)
            strTitle = Value
        End Set
    End Property

    Public Property TitleID() As String
        Get
            Return strTitleId
        End Get
        Set(ByVal Value As String)
            strTitleId = Value
        End Set
    End Property

    Public Property SearchContext() As String
        Get
            Return strSearchContext
        End Get
        Set(ByVal Value As String)
            strSearchContext = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return strDescription
        End Get
        Set(ByVal Value As String)
            strDescription = Value
        End Set
    End Property

    Public Property SearchTerm() As String
        Get
            Return strSearchTerm
        End Get
        Set(ByVal Value As String)
            strSearchTerm = Value
        End Set
    End Property

    Public Property Channel() As String
        Get
            Return strChannel
        End Get
        Set(ByVal Value As String)
            ' Unlike the other text properties, the channel reaches its label at once instead of
            ' in render.
            lblChannel.Text = Value
            strChannel = Value
        End Set
    End Property

    Public Property BroadcastStartTime() As String
        Get
            Return strBroadcastStartTime
        End Get
        Set(ByVal Value As String)
            strBroadcastStartTime = Value
        End Set
    End Property

    Public Property BroadcastStopTime() As String
        Get
            Return strBroadcastStopTime
        End Get
        Set(ByVal Value As String)
            strBroadcastStopTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Only ToString reports this value; render does not use it.
    ''' </summary>
    Public Property SubtitleTime() As Long
        Get
            Return strSubtitleTime
        End Get
        Set(ByVal Value As Long)
            strSubtitleTime = Value
        End Set
    End Property

    Public Property BroadcastDate() As String
        Get
            ' The date is kept only as the label text, so reading it returns whatever the label
            ' shows.
            Return lblDate.Text
        End Get
        Set(ByVal Value As String)
            lblDate.Text = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Dim intColWidth As Integer = 25, strData As String = String.Empty
        ' Each field goes on its own CRLF-separated line, with its label padded to 25 characters.
        Return "TitleId:".PadRight(intColWidth) & Me.strTitleId & vbCrLf & _
                "Title:".PadRight(intColWidth) & Me.strTitle & vbCrLf & _
                "Description:".PadRight(intColWidth) & Me.strDescription & vbCrLf & _
                "SearchContext:".PadRight(intColWidth) & Me.strSearchContext & vbCrLf & _
                "Channel:".PadRight(intColWidth) & Me.strChannel & vbCrLf & _
                "BroadcastStartTime:".PadRight(intColWidth) & Me.strBroadcastStartTime & vbCrLf & _
                "BroadcastStopTime:".PadRight(intColWidth) & Me.strBroadcastStopTime & vbCrLf & _
                "BroadcastDate:".PadRight(intColWidth) & Me.BroadcastDate & vbCrLf & _
                "SubtitleTime:".PadRight(intColWidth) & Me.strSubtitleTime.ToString & vbCrLf & _
                "SearchTerm:".PadRight(intColWidth) & Me.strSearchTerm
    End Function

    Private Sub ctrSearchResult_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' Focus is moved to the background link. The label click handlers below do the same.
        Me.lblBackground.Select()
    End Sub

    Private Sub RichTextBox1_VScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles RichTextBox1.MouseLeave
    End Sub

    Private Sub lblMore_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblMore.LinkClicked
        ' Requests further results for this title ID on the same device.
        Me.ctrParentForm.SearchSubtitle(Me.TitleID, Me.Device)
    End Sub

    Private Sub lblTitle_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblTitle.Enter
        ' Focus entering the title is passed on at once, so the title never keeps it.
        Me.lblBackground.Select()
    End Sub

    Private Sub lblTitle_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTitle.MouseDown
        ' The title turns red while pressed and purple once released.
        Me.lblTitle.ForeColor = System.Drawing.Color.Red
    End Sub

    Private Sub lblTitle_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTitle.MouseUp
        ' The editor opens on release, before the colour changes and focus moves.
        Me.ctrParentForm.openEditor(Me, Me.Device)
        Me.lblTitle.ForeColor = System.Drawing.Color.Purple
        Me.lblBackground.Select()
    End Sub

    Private Sub lblTitle_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblTitle.Leave
    End Sub

    Private Sub lblBackground_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblBackground.LinkClicked
        ' Does what a title click does, with the red colour set and replaced within one handler.
        Me.lblTitle.ForeColor = System.Drawing.Color.Red
        Me.ctrParentForm.openEditor(Me, Me.Device)
        Me.lblTitle.ForeColor = System.Drawing.Color.Purple
        Me.lblBackground.Select()
    End Sub

    Private Sub lblDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDate.Click
        Me.lblBackground.Select()
    End Sub

    Private Sub lblTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblTime.Click
        Me.lblBackground.Select()
    End Sub

    Private Sub lblChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblChannel.Click
        Me.lblBackground.Select()
    End Sub


    Private Sub lblMore_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblMore.MouseDown
        ' Unlike the other labels, the more link keeps focus itself.
        Me.lblMore.Select()


    End Sub
End Class

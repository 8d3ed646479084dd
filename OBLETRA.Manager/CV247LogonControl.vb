Imports System.Text
Imports System.Xml
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Components.MediaEditor.Controls
Imports ElvaRia.Res
Imports System.IO
Imports System.Text.RegularExpressions

Public Partial Class CV247LogonControl
    Public Event LogonControlClosed As EventHandler
    ''' <summary>
    ''' Holds the saved server list loaded from or created at PrincipalsFileName; SavePrincipals
    ''' writes it back, so it must be loaded first.
    ''' </summary>
    Private _principals As XmlDocument
    ''' <summary>
    ''' A server name passes only if it is non-empty and contains none of the listed punctuation or
    ''' any whitespace.
    ''' </summary>
    Dim _serverRegex As Regex = New Regex("^[^\~\!\@\#\$\%\^\&\*\(\)\+\=\[\]\{\}\|\;\:\'\""\,\<\>\/\?\s]+$")
    ''' <summary>
    ''' A user name passes only if it is non-empty and avoids slashes, brackets, quotes, colon,
    ''' semicolon, pipe, angle brackets, plus, equals, comma, question mark and asterisk.
    ''' </summary>
    Dim _userNameRegex As Regex = New Regex("^[^\/\[\]\""\:\;\|\<\>\+\=\,\?\*]+$")
    Public Property Message() As String
        Get
            Return ErrorLabel.Text
        End Get
        Set(ByVal value As String)
            ErrorLabel.Text = value
        End Set
    End Property
    Public ReadOnly Property Server() As String
        Get
            Return ServersComboBox.Text
        End Get
    End Property

    Public ReadOnly Property User() As String
        Get
            Return UserTextBox.Text
        End Get
    End Property
    Public ReadOnly Property Password() As String
        Get
            Return PasswordTextBox.Text
        End Get
    End Property

    Public ReadOnly Property PrincipalsFileName() As String
        Get
            ' The file sits beside the executable, so every instance of this control reads and
            ' writes the same file.
            Return Application.ExecutablePath + ".principals"
        End Get
    End Property
    ''' <summary>
    ''' Set by ValidateInputs; true only when both the server and the user name match their
    ''' patterns.
    ''' </summary>
    Public Property IsValidDataEntered As Boolean
    Private _cvformid As Integer

    Public Property FormID() As Integer
        Get
            Return _cvformid
        End Get
        Set(ByVal value As Integer)
            ' The title shows the one-based device number, so FormID 0 gives "ElvaRia 24-7 -
            ' Device 1".
            _cvformid = value
            lblTitle.Text = "ElvaRia 24-7 - Device"
            lblTitle.Text += " " + (_cvformid + 1).ToString
        End Set
    End Property
    Public Sub New(ByVal frmid As Integer)

        _cvformid = -1

        InitializeComponent()

        ' FormID must be set before LoadPrincipals, which uses it to choose which saved principal
        ' to preselect.
        FormID = frmid
        Me.LoadPrincipals()
        ErrorLabel.Text = ""
    End Sub

    Private Sub ServersComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ServersComboBox.SelectedIndexChanged
        If Me.ServersComboBox.SelectedIndex <> -1 Then
            Dim id = CType(Me.ServersComboBox.SelectedItem, String).ToLower()
            ' Principals are keyed by the lower-cased server name, so lookups ignore case.
            Dim pelement As XmlElement = _principals.DocumentElement.SelectSingleNode(String.Format("principal[@id='{0}']", id))
            If Not (pelement Is Nothing) Then
                UserTextBox.Text = pelement.GetAttribute("user")
                Me.PasswordTextBox.Text = Decrpt(pelement.GetAttribute("password"))
                ' Setting Checked to a new value raises CheckedChanged, which may post a prompt to
                ' ErrorLabel.
                Me.saveLoginCheckBox.Checked = (Me.Password <> String.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Centers the error text between the title and the server box, or pins it 3 pixels above the
    ''' server box when it is too tall: with a title bottom of 20, a box top of 63 and a label
    ''' height of 13, the space is 37 and the new top is 23 + 12 = 35.
    ''' </summary>
    Private Sub ErrorLabel_SizeChanged(sender As Object, e As EventArgs) Handles ErrorLabel.SizeChanged
        Dim iTop = lblTitle.Bottom + 3
        Dim iServerLocY = ServersComboBox.Top - 3

        Dim iTotalHeight = iServerLocY - iTop
        Dim iNewTop As Integer

        If ErrorLabel.Height <= iTotalHeight Then
            iNewTop = CInt(iTop + ((iTotalHeight - ErrorLabel.Height) / 2))
        Else
            iNewTop = ServersComboBox.Location.Y - ErrorLabel.Height - 3
        End If

        Dim point As New Point(ErrorLabel.Left, iNewTop)
        ErrorLabel.Location = point
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs)
        RaiseEvent LogonControlClosed(Me, EventArgs.Empty)
    End Sub
    Private Sub btnRemoveDevice_Click(sender As Object, e As EventArgs) Handles btnRemoveDevice.Click
        RaiseEvent LogonControlClosed(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Converts with the system default encoding, inverts each byte and Base64-encodes the result;
    ''' Decrpt applies the same steps in reverse order.
    ''' </summary>
    Function Encrpt(text As String) As String
        Dim t = System.Text.Encoding.Default.GetBytes(text)
        Reverse(t)
        Return System.Convert.ToBase64String(t)
    End Function
    Function Decrpt(text As String) As String
        Dim t = System.Convert.FromBase64String(text)
        Reverse(t)
        Return System.Text.Encoding.Default.GetString(t)
    End Function
    ''' <summary>
    ''' Inverts every byte in place, so applying it twice restores the original bytes.
    ''' </summary>
    Private Sub Reverse(value() As Byte)
        For i As Integer = 0 To value.Length - 1
            value(i) = CType((Not value(i)), Byte)
        Next
    End Sub

    ''' <summary>
    ''' Clears the credential boxes, then fills the server list from the file, creating a one-entry
    ''' file when none exists.
    ''' </summary>
    Private Sub LoadPrincipals()
        UserTextBox.Text = String.Empty
        PasswordTextBox.Text = String.Empty

        _principals = New XmlDocument()

        If File.Exists(Me.PrincipalsFileName) Then
            _principals.Load(Me.PrincipalsFileName)
        Else
            ' The default server falls back from the configured address to the older address and
            ' then to the literal name.
            Dim defaultServer = CConfig.TalmeNex.IPAddress

            If (defaultServer = String.Empty) Then
                defaultServer = CConfig.TalmeNex.OldIPAddress
                If (defaultServer = String.Empty) Then
                    defaultServer = "TalmeNex"
                End If
            End If

            Dim xml As String = "<?xml version=""1.0"" encoding=""utf-8""?><principals last=""{0}""><principal server=""{1}"" id=""{0}"" /></principals>"
            ' Placeholder 0 is the lower-cased id, also written as the last-used id, and
            ' placeholder 1 keeps the original casing for display.
            xml = String.Format(xml, defaultServer.ToLower(), defaultServer)
            _principals.LoadXml(xml)
            _principals.Save(Me.PrincipalsFileName)
        End If

        If Not (_principals Is Nothing) Then
            Dim lastId = _principals.DocumentElement.GetAttribute("last")
            Dim xmlNodeList = _principals.DocumentElement.SelectNodes("principal")
            For i As Integer = 0 To xmlNodeList.Count - 1
                Dim pelement As XmlElement = CType(xmlNodeList.Item(i), XmlElement)
                Me.ServersComboBox.Items.Add(pelement.GetAttribute("server"))
                ' The principal whose position equals FormID is preselected, so the control for
                ' device N shows the Nth saved server.
                If (i = Me.FormID) Then
                    ServersComboBox.SelectedIndex = i
                    UserTextBox.Text = pelement.GetAttribute("user")
                    PasswordTextBox.Text = Me.Decrpt(pelement.GetAttribute("password"))
                    saveLoginCheckBox.Checked = (Me.Password <> String.Empty AndAlso Me.User <> String.Empty)
                End If
            Next
        End If

        ' Runs validation once so IsValidDataEntered reflects the loaded values before any text
        ' changes.
        ValidateInputs(ServersComboBox, EventArgs.Empty)
    End Sub

    Private Sub ValidateInputs(sender As Object, e As EventArgs) Handles ServersComboBox.TextChanged, UserTextBox.TextChanged
        Dim isValid As Boolean = _serverRegex.IsMatch(ServersComboBox.Text)
        ErrorLabel.Text = ""
        If (isValid) Then
            isValid = _userNameRegex.IsMatch(UserTextBox.Text)
            ' An empty user name fails the check but shows no message.
            If (Not isValid AndAlso Not String.IsNullOrEmpty(UserTextBox.Text)) Then
                ErrorLabel.Text = "User name is not allowed include \""[]:|<>+=;,?*"
            End If
        Else
            ' Server errors take precedence, so the user name is checked only after the server
            ' name passes.
            If (Not String.IsNullOrEmpty(ServersComboBox.Text)) Then
                ErrorLabel.Text = "Server name is not allowed include `~!@#$%^*()=+[]{}\|;:'"",<>/? " & vbCrLf & _
                    "and space"
            End If
        End If
        Me.IsValidDataEntered = isValid
    End Sub

    Public Sub SetRemoveButtonVisible(ByVal visible As Boolean)
        Me.btnRemoveDevice.Visible = visible
    End Sub

    Public Sub SetSeparatorLabelVisible(ByVal visible As Boolean)
        Me.lblSeparator.Visible = visible
    End Sub

    ''' <summary>
    ''' Finds or appends the principal for the current server, stores or strips the credentials
    ''' according to the save box, marks it last used and rewrites the whole file.
    ''' </summary>
    Public Sub SavePrincipals()
        Dim pelement As XmlElement = _principals.DocumentElement.SelectSingleNode(String.Format("principal[@id='{0}']", Me.Server.ToLower()))
        If (pelement Is Nothing) Then
            pelement = _principals.CreateElement("principal")
            pelement.SetAttribute("server", Me.Server)
            pelement.SetAttribute("id", Me.Server.ToLower())
            _principals.DocumentElement.AppendChild(pelement)
        End If
        If (Me.saveLoginCheckBox.Checked) Then
            pelement.SetAttribute("user", Me.User)
            pelement.SetAttribute("password", Me.Encrpt(Me.Password))
        Else
            pelement.RemoveAttribute("user")
            pelement.RemoveAttribute("password")
        End If

        ' CStr(True) stores the text "True".
        pelement.SetAttribute("authentication", CStr(True))
        _principals.DocumentElement.SetAttribute("last", Me.Server.ToLower())
        _principals.Save(Me.PrincipalsFileName)
    End Sub

    ''' <summary>
    ''' Two controls are equal when they share a FormID, whatever their entered values.
    ''' </summary>
    Public Overloads Overrides Function Equals(obj As Object) As Boolean
        If (obj Is Nothing OrElse Not (TypeOf (obj) Is CV247LogonControl)) Then
            Return False
        End If
        Return DirectCast(obj, CV247LogonControl).FormID = Me.FormID
    End Function

    ''' <summary>
    ''' Only posts a prompt when the user name or password is blank; it never unchecks the box or
    ''' blocks the save.
    ''' </summary>
    Private Sub savePasswordCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles saveLoginCheckBox.CheckedChanged
        If UserTextBox.Text.Trim.Equals(String.Empty) Then
            Message = "Please enter user name."
            Exit Sub
        End If
        If PasswordTextBox.Text.Trim.Equals(String.Empty) Then
            Message = "Please enter password."
            Exit Sub
        End If
    End Sub

End Class

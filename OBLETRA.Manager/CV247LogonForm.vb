Imports System.IO
Imports System.Xml
Imports ElvaRia.Components.Configuration


Partial Public Class CV247LogonForm
    Inherits CV247ManagerFormBase
    ''' <summary>
    ''' Runs LoadPrincipals after InitializeComponent and the text-box registrations, because it
    ''' fills the combo box and text boxes that those create. The empty Message is cleared before
    ''' loading; the closing ValidateInputs call in LoadPrincipals can overwrite it.
    ''' </summary>
    Public Sub New()
        MyBase.New()


        InitializeComponent()


        Message = String.Empty
        'set the AutoSelectText property to the TextBox Control
        ElvaRia.Components.MediaEditor.Controls.AutoSelectAllTextBox.Register(Me.UserTextBox)
        ElvaRia.Components.MediaEditor.Controls.AutoSelectAllTextBox.Register(Me.PasswordTextBox)
        LoadPrincipals()
    End Sub

#Region "        Properties#################################################################################################"
    ''' <summary>
    ''' Gets the server name of every principal read by LoadPrincipals, in file order. The capacity
    ''' of 3 is only an initial size, and the list grows as needed.
    ''' </summary>
    Public Property Connected247List As List(Of String) = New List(Of String)(3)

    ''' <summary>
    ''' Centres the error label vertically in the gap between PictureBox1 and ServersComboBox,
    ''' keeping a 3-pixel margin on each side. For example, with PictureBox1.Bottom 50 and
    ''' ServersComboBox.Top 100, the gap runs from 53 to 97 (44 pixels). A 20-pixel label gets Y =
    ''' 53 + 24/2 = 65. A 60-pixel label does not fit, so it is placed just above the combo box at
    ''' 100 - 60 - 3 = 37.
    ''' </summary>
    Private Sub ErrorLabel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ErrorLabel.SizeChanged
        Dim pictureBoxHeight As Integer = Me.PictureBox1.Bottom + 3
        Dim serversComboBoxHeight As Integer = Me.ServersComboBox.Top - 3

        Dim SpaceHeight As Integer = serversComboBoxHeight - pictureBoxHeight

        Dim Y As Integer
        If ErrorLabel.Height <= SpaceHeight Then
            Y = CInt(pictureBoxHeight + (SpaceHeight - Me.ErrorLabel.Height) / 2)
        Else
            Y = Me.ServersComboBox.Location.Y - Me.ErrorLabel.Height - 3
        End If

        Me.ErrorLabel.Location = New Point(Me.ErrorLabel.Left, Y)
    End Sub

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
            Return Me.ServersComboBox.Text
        End Get
    End Property

    Public ReadOnly Property User() As String
        Get
            Return Me.UserTextBox.Text
        End Get
    End Property
    Public ReadOnly Property Password() As String
        Get
            Return Me.PasswordTextBox.Text
        End Get
    End Property
    ''' <summary>
    ''' DropDown lets the user type a server name or pick a saved one. Simple shows an editable box
    ''' with a fixed list area instead of a drop-down.
    ''' </summary>
    Public Property MultipleServers() As Boolean
        Get
            Return Me.ServersComboBox.DropDownStyle = ComboBoxStyle.DropDown
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.ServersComboBox.DropDownStyle = ComboBoxStyle.DropDown
            Else
                Me.ServersComboBox.DropDownStyle = ComboBoxStyle.Simple
            End If
        End Set
    End Property
#End Region


#Region "        Encrpt/Decrpt#######################################################################################"
    ''' <summary>
    ''' Converts the text to bytes with the system default code page, inverts every bit and returns
    ''' the result as Base64. Decrpt applies the same steps in reverse order, so text only
    ''' round-trips under the same default encoding.
    ''' </summary>
    Public Function Encrpt(ByVal text As String) As String
        Dim source As Byte() = System.Text.Encoding.Default.GetBytes(text)

        Reverse(source)

        Return Convert.ToBase64String(source)
    End Function

    Public Function Decrpt(ByVal text As String) As String

        ' An empty string, which GetAttribute returns when no password attribute exists, decodes
        ' to an empty array and so gives an empty password.
        Dim source As Byte() = Convert.FromBase64String(text)

        Reverse(source)

        Return System.Text.Encoding.Default.GetString(source)
    End Function

    ''' <summary>
    ''' Applies Not to each byte in place, for example 0x41 becomes 0xBE. Doing this twice restores
    ''' the original, which is why Encrpt and Decrpt share it.
    ''' </summary>
    Private Sub Reverse(ByVal value As Byte())
        For i As Integer = 0 To value.Length - 1
            value(i) = Not value(i)
        Next
    End Sub
#End Region

    Private _principals As Xml.XmlDocument
    ''' <summary>
    ''' Finds or creates the principal whose id is the lower-cased server name. The server attribute
    ''' keeps the typed casing for display. It requires _principals, which the constructor loads.
    ''' The password is stored only while the save box is checked and is otherwise removed. The
    ''' authentication flag is written as "True" or "False", the form LoadPrincipals compares
    ''' against. "last" marks this server for preselection next time, and the file is rewritten on
    ''' every call.
    ''' </summary>
    Public Sub SavePrincipals()
        Dim principal As Xml.XmlElement = _
            _principals.DocumentElement.SelectSingleNode(String.Format("principal[@id='{0}']", Server.ToLower()))

        If principal Is Nothing Then
            principal = _principals.CreateElement("principal")
            principal.SetAttribute("server", Server)
            principal.SetAttribute("id", Server.ToLower())
            _principals.DocumentElement.AppendChild(principal)
        End If

        principal.SetAttribute("user", User)
        If savePasswordCheckBox.Checked Then
            principal.SetAttribute("password", Encrpt(Password))
        Else
            principal.RemoveAttribute("password")
        End If
        principal.SetAttribute("authentication", RequestAuthentication)
        _principals.DocumentElement.SetAttribute("last", Server.ToLower())

        _principals.Save(PrincipalsFileName)
    End Sub

    Private Sub ServersComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ServersComboBox.SelectedIndexChanged
        If ServersComboBox.SelectedIndex <> -1 Then

            Dim principal As Xml.XmlElement = _
                _principals.DocumentElement.SelectSingleNode(String.Format("principal[@id='{0}']", _
                            CStr(Me.ServersComboBox.SelectedItem).ToLower()))

            If principal IsNot Nothing Then
                UserTextBox.Text = principal.GetAttribute("user")
                PasswordTextBox.Text = Decrpt(principal.GetAttribute("password"))
                ' Ticks the save box only when a stored password was found.
                savePasswordCheckBox.Checked = Password <> String.Empty
            End If

        End If
    End Sub
    Private _serverRegex As New System.Text.RegularExpressions.Regex("^[^\~\!\@\#\$\%\^\&\*\(\)\+\=\[\]\{\}\|\;\:\'\""\,\<\>\/\?\s]+$")
    Private _userNameRegex As New System.Text.RegularExpressions.Regex("^[^\/\[\]\""\:\;\|\<\>\+\=\,\?\*]+$")
    ''' <summary>
    ''' Enables Button1 only when the server name passes _serverRegex and, if authentication is
    ''' requested, the user name passes _userNameRegex. When authentication is off, the user name is
    ''' ignored. Errors are shown only for non-empty text, so a blank field disables Button1 without
    ''' a message.
    ''' </summary>
    Private Sub ValidateInputs(ByVal sender As Object, ByVal e As EventArgs) Handles ServersComboBox.TextChanged, ReqAuthCheckBox.CheckedChanged, UserTextBox.TextChanged
        Dim isValid As Boolean = _serverRegex.IsMatch(ServersComboBox.Text)
        ErrorLabel.Text = ""
        If isValid Then
            If RequestAuthentication Then
                isValid = _userNameRegex.IsMatch(UserTextBox.Text)
                If Not isValid _
                    AndAlso Not String.IsNullOrEmpty(UserTextBox.Text) Then
                    ErrorLabel.Text = "User name is not allowed include \" & Chr(34) & "[]:|<>+=;,?*"
                End If
            End If
        Else
            If Not String.IsNullOrEmpty(ServersComboBox.Text) Then
                ErrorLabel.Text = "Server name is not allowed include `~!@#$%^*()=+[]{}\|;:'""," & _
                    "<>/? " & vbCr & vbLf & "and space"
            End If
        End If
        Button1.Enabled = isValid
    End Sub

    ''' <summary>
    ''' Removes the matching principal and saves at once, so a server deleted from the list is gone
    ''' from the file even if the form is cancelled.
    ''' </summary>
    Private Sub ServersComboBox_ItemRemoved(ByVal sender As Object, ByVal e As ElvaRia.Components.MediaEditor.Controls.ItemRemovedEventArgs) Handles ServersComboBox.ItemRemoved
        Dim principal As Xml.XmlElement = _
                _principals.DocumentElement.SelectSingleNode(String.Format("principal[@id='{0}']", _
                            CStr(e.Item).ToLower()))
        If principal IsNot Nothing Then
            principal.ParentNode.RemoveChild(principal)
            _principals.Save(PrincipalsFileName)
        End If
    End Sub

    Public ReadOnly Property PrincipalsFileName() As String
        Get
            ' The file sits beside the executable, for example app.exe gives app.exe.principals.
            Return Application.ExecutablePath + ".principals"
        End Get
    End Property
    Public ReadOnly Property RequestAuthentication() As Boolean
        Get
            Return ReqAuthCheckBox.Checked
        End Get
    End Property


    ''' <summary>
    ''' Reads saved principals or, with no file, builds a one-entry document. That entry uses the
    ''' configured IP address, then the old one, then the literal default. Because "last" equals the
    ''' id, that entry gets selected.
    ''' </summary>
    Private Sub LoadPrincipals()
        UserTextBox.Text = String.Empty
        PasswordTextBox.Text = String.Empty

        _principals = New Xml.XmlDocument
        ' Clearing the resolver keeps Load from fetching external resources such as DTDs named in
        ' the file.
        _principals.XmlResolver = Nothing
        If IO.File.Exists(PrincipalsFileName) Then
            _principals.Load(PrincipalsFileName)
        Else
            'if there has no OBLETRA principal file need to provide default Ipaddress from option.xml Instead  of "TalmeNex"
            Dim CVZeroIP As String = CConfig.TalmeNex.IPAddress
            If CVZeroIP = String.Empty Then
                'OBLETRA of there has old IPAdress value for case of Upgrade V3
                CVZeroIP = CConfig.TalmeNex.OldIPAddress
                If CVZeroIP = String.Empty Then
                    CVZeroIP = "TalmeNex"
                End If
            End If

            Dim principalTemplate As String = "<?xml version=""1.0"" encoding=""utf-8""?>" + _
                        "<principals last=""{0}"">" + _
                            "<principal id=""{0}"" server=""{1}"" />" + _
                        "</principals>"
            principalTemplate = String.Format(principalTemplate, CVZeroIP.ToLower(), CVZeroIP)
            _principals.LoadXml(principalTemplate)
        End If
        If Not _principals Is Nothing Then

            Dim last As String = _principals.DocumentElement.GetAttribute("last")

            For Each principal As Xml.XmlElement In _principals.DocumentElement.SelectNodes("principal")
                Me.ServersComboBox.Items.Add(principal.GetAttribute("server"))
                Connected247List.Add(principal.GetAttribute("server"))
                If (principal.GetAttribute("id") = last) Then
                    ' The item was just added, so Count - 1 selects it. This raises
                    ' SelectedIndexChanged, which also fills the user and password. The lines
                    ' below set them again and add the authentication flag, which that handler
                    ' does not restore.
                    Me.ServersComboBox.SelectedIndex = Me.ServersComboBox.Items.Count - 1

                    UserTextBox.Text = principal.GetAttribute("user")
                    PasswordTextBox.Text = Decrpt(principal.GetAttribute("password"))
                    savePasswordCheckBox.Checked = Password <> String.Empty
                    ReqAuthCheckBox.Checked = IIf(principal.GetAttribute("authentication") = "True", True, False)
                End If
            Next
        End If

        ' Sets Button1 and the error text even when loading raised no TextChanged event, for
        ' example when the text boxes stayed empty.
        ValidateInputs(Me.ServersComboBox, EventArgs.Empty)
    End Sub

    Private Sub ReqAuthCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReqAuthCheckBox.CheckedChanged
        ' d is the height of the block from the user text box to the save-password box, plus a
        ' margin. For example, Top 120 and Bottom 190 give d = 73. The height change is relative,
        ' so each toggle reverses the previous one.
        Dim d As Integer = savePasswordCheckBox.Bottom - UserTextBox.Top + 3

        Dim controls() As Control = New Control() {nameLabel, UserTextBox, passwordLabel, PasswordTextBox, savePasswordCheckBox}
        Dim ctrl As Control
        For Each ctrl In controls
            ctrl.Visible = ReqAuthCheckBox.Checked
        Next
        Me.Height += IIf(ReqAuthCheckBox.Checked, 1, -1) * d

    End Sub

    Private Sub ServersComboBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ServersComboBox.KeyDown
        ' The mask keeps the key code and Alt but drops Shift and Control. Shift+Enter therefore
        ' counts as Enter, but Alt+Enter matches neither case.
        Select Case (e.KeyData And (Windows.Forms.Keys.Alt Or Windows.Forms.Keys.KeyCode))
            Case Keys.Enter
                Button1.PerformClick()
            Case Keys.Escape
                Button2.PerformClick()
        End Select
    End Sub
End Class

Option Strict On
Option Explicit On 

Partial Public Class AccessManagerForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AccessManagerForm))
        Dim ListViewItem5 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"     E"}, 0, System.Drawing.Color.Empty, System.Drawing.Color.White, Nothing)
        Dim ListViewItem6 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("     G", 1)
        Dim ListViewItem7 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("     PG", 4)
        Dim ListViewItem8 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("     M", 2)
        Dim ListViewItem9 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("     MA", 3)
        Dim ListViewItem10 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("     R", 5)
        Dim ListViewItem11 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("     Unrated")
        Me.refreshButton = New System.Windows.Forms.Button()
        Me.elvaRiaGroupsTreeView = New TreeViewMS.TreeViewMS()
        Me.RenvoVelIconsList = New System.Windows.Forms.ImageList(Me.components)
        Me.ldapGroupsTreeView = New TreeViewMS.TreeViewMS()
        Me.ldapServerLabel = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.EditHostButton = New System.Windows.Forms.Button()
        Me.RemoveHostButton = New System.Windows.Forms.Button()
        Me.HostComboBox = New System.Windows.Forms.ComboBox()
        Me.AddHostButton = New System.Windows.Forms.Button()
        Me.passwordTextBox = New System.Windows.Forms.TextBox()
        Me.ldapFilterTextBox = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.userNameTextBox = New System.Windows.Forms.TextBox()
        Me.LDAPEnableBtn = New System.Windows.Forms.Button()
        Me.currentProfileUsedLabel = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.saveButton = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ldapGroupLabel = New ElvaRia.CvControls.GradientLabel()
        Me.elvariaGroupLabel = New ElvaRia.CvControls.GradientLabel()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.tabControl = New System.Windows.Forms.TabControl()
        Me.LDAPConfiguration = New System.Windows.Forms.TabPage()
        Me.eDirectoryRadioBtn = New System.Windows.Forms.RadioButton()
        Me.ActiveDirectoryRadioBtn = New System.Windows.Forms.RadioButton()
        Me.ElvaRiaGroupConfiguration = New System.Windows.Forms.TabPage()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.No = New System.Windows.Forms.Label()
        Me.accessDeniedListView = New System.Windows.Forms.ListView()
        Me.ElvaRiaGroupIconList = New System.Windows.Forms.ImageList(Me.components)
        Me.accessAllowedListView = New System.Windows.Forms.ListView()
        Me.Yes = New System.Windows.Forms.Label()
        Me.GradientLabel2 = New ElvaRia.CvControls.GradientLabel()
        Me.GradientLabel1 = New ElvaRia.CvControls.GradientLabel()
        Me.elvariaCategoriesView = New System.Windows.Forms.TreeView()
        Me.LessonConfiguration = New System.Windows.Forms.TabPage()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.lessonAccessDeniedListView = New System.Windows.Forms.ListView()
        Me.lessonAccessAllowedListView = New System.Windows.Forms.ListView()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.GradientLabel6 = New ElvaRia.CvControls.GradientLabel()
        Me.GradientLabel5 = New ElvaRia.CvControls.GradientLabel()
        Me.LessonTreeView = New System.Windows.Forms.TreeView()
        Me.LessonIconList = New System.Windows.Forms.ImageList(Me.components)
        Me.VideoRatingConfiguration = New System.Windows.Forms.TabPage()
        Me.GradientLabel4 = New ElvaRia.CvControls.GradientLabel()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.ratingListView = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.RatingIconList = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.videoRatingAccessDeniedListView = New System.Windows.Forms.ListView()
        Me.videoRatingAccessAllowedListView = New System.Windows.Forms.ListView()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.GradientLabel3 = New ElvaRia.CvControls.GradientLabel()
        Me.LDAPTools = New System.Windows.Forms.TabPage()
        Me.diagnosticsBox = New System.Windows.Forms.GroupBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.HostResultListView = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.diagnoseButton = New System.Windows.Forms.Button()
        Me.sAMAccountNameAttributeResult = New System.Windows.Forms.Label()
        Me.cnAttributeResult = New System.Windows.Forms.Label()
        Me.memberOfAttributeResult = New System.Windows.Forms.Label()
        Me.memberAttributeResult = New System.Windows.Forms.Label()
        Me.userFilterResult = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cancelProfileButton = New System.Windows.Forms.Button()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.userFilterStringLabel = New System.Windows.Forms.Label()
        Me.groupFilterStringTextBox = New System.Windows.Forms.TextBox()
        Me.userFilterStringBox = New System.Windows.Forms.TextBox()
        Me.groupFilterStringLabel = New System.Windows.Forms.Label()
        Me.setDefaultButton = New System.Windows.Forms.Button()
        Me.deleteButton = New System.Windows.Forms.Button()
        Me.editButton = New System.Windows.Forms.Button()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.profileTextBox = New System.Windows.Forms.TextBox()
        Me.newProfileButton = New System.Windows.Forms.Button()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.profileBox = New System.Windows.Forms.ComboBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.memberOf_mapped_textbox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cn_mapped_textbox = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.member_mapped_textbox = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.samAccountName_mapped_textbox = New System.Windows.Forms.TextBox()
        Me.saveProfileButton = New System.Windows.Forms.Button()
        Me.UKRatingIconList = New System.Windows.Forms.ImageList(Me.components)
        Me.NZRatingIconList = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.tabControl.SuspendLayout()
        Me.LDAPConfiguration.SuspendLayout()
        Me.ElvaRiaGroupConfiguration.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.LessonConfiguration.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.VideoRatingConfiguration.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.LDAPTools.SuspendLayout()
        Me.diagnosticsBox.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'refreshButton
        '
        Me.refreshButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.refreshButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.refreshButton.Location = New System.Drawing.Point(608, 88)
        Me.refreshButton.Name = "refreshButton"
        Me.refreshButton.Size = New System.Drawing.Size(128, 24)
        Me.refreshButton.TabIndex = 9
        Me.refreshButton.Text = "Refresh"
        '
        'elvaRiaGroupsTreeView
        '
        Me.elvaRiaGroupsTreeView.AllowDrop = True
        Me.elvaRiaGroupsTreeView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.elvaRiaGroupsTreeView.BackColor = System.Drawing.Color.White
        Me.elvaRiaGroupsTreeView.HideSelection = False
        Me.elvaRiaGroupsTreeView.ImageIndex = 0
        Me.elvaRiaGroupsTreeView.ImageList = Me.RenvoVelIconsList
        Me.elvaRiaGroupsTreeView.Location = New System.Drawing.Point(8, 40)
        Me.elvaRiaGroupsTreeView.Name = "elvaRiaGroupsTreeView"
        Me.elvaRiaGroupsTreeView.SelectedImageIndex = 0
        Me.elvaRiaGroupsTreeView.SelectedNodes = CType(resources.GetObject("elvaRiaGroupsTreeView.SelectedNodes"), System.Collections.ArrayList)
        Me.elvaRiaGroupsTreeView.ShowRootLines = False
        Me.elvaRiaGroupsTreeView.Size = New System.Drawing.Size(364, 320)
        Me.elvaRiaGroupsTreeView.Sorted = True
        Me.elvaRiaGroupsTreeView.TabIndex = 10
        '
        'RenvoVelIconsList
        '
        Me.RenvoVelIconsList.ImageStream = CType(resources.GetObject("RenvoVelIconsList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.RenvoVelIconsList.TransparentColor = System.Drawing.Color.Transparent
        Me.RenvoVelIconsList.Images.SetKeyName(0, "LDAP-group-icon32x32.png")
        Me.RenvoVelIconsList.Images.SetKeyName(1, "LDAP-icon32x32.png")
        Me.RenvoVelIconsList.Images.SetKeyName(2, "")
        Me.RenvoVelIconsList.Images.SetKeyName(3, "closed-folder-icon32x32.png")
        Me.RenvoVelIconsList.Images.SetKeyName(4, "library-icon32x32.png")
        Me.RenvoVelIconsList.Images.SetKeyName(5, "image-icon32x32.png")
        Me.RenvoVelIconsList.Images.SetKeyName(6, "video-icon32x32.png")
        Me.RenvoVelIconsList.Images.SetKeyName(7, "learning-object-icon32x32.png")
        Me.RenvoVelIconsList.Images.SetKeyName(8, "podcast-icon32x32.png")
        Me.RenvoVelIconsList.Images.SetKeyName(9, "audio-icon32x32.png")
        Me.RenvoVelIconsList.Images.SetKeyName(10, "chapter-icon32x32.png")
        Me.RenvoVelIconsList.Images.SetKeyName(11, "default-resource-icon.png")
        Me.RenvoVelIconsList.Images.SetKeyName(12, "open-folder-icon32x32.png")
        Me.RenvoVelIconsList.Images.SetKeyName(13, "shared-folder-icon32x32.png")
        '
        'ldapGroupsTreeView
        '
        Me.ldapGroupsTreeView.AllowDrop = True
        Me.ldapGroupsTreeView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ldapGroupsTreeView.BackColor = System.Drawing.Color.White
        Me.ldapGroupsTreeView.ImageIndex = 0
        Me.ldapGroupsTreeView.ImageList = Me.RenvoVelIconsList
        Me.ldapGroupsTreeView.Location = New System.Drawing.Point(376, 40)
        Me.ldapGroupsTreeView.Name = "ldapGroupsTreeView"
        Me.ldapGroupsTreeView.SelectedImageIndex = 0
        Me.ldapGroupsTreeView.SelectedNodes = CType(resources.GetObject("ldapGroupsTreeView.SelectedNodes"), System.Collections.ArrayList)
        Me.ldapGroupsTreeView.Size = New System.Drawing.Size(364, 320)
        Me.ldapGroupsTreeView.Sorted = True
        Me.ldapGroupsTreeView.TabIndex = 11
        '
        'ldapServerLabel
        '
        Me.ldapServerLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ldapServerLabel.Location = New System.Drawing.Point(8, 24)
        Me.ldapServerLabel.Name = "ldapServerLabel"
        Me.ldapServerLabel.Size = New System.Drawing.Size(72, 16)
        Me.ldapServerLabel.TabIndex = 7
        Me.ldapServerLabel.Text = "LDAP Hosts :"
        Me.ldapServerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(8, 72)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 18)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Filter :"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.EditHostButton)
        Me.GroupBox1.Controls.Add(Me.RemoveHostButton)
        Me.GroupBox1.Controls.Add(Me.HostComboBox)
        Me.GroupBox1.Controls.Add(Me.AddHostButton)
        Me.GroupBox1.Controls.Add(Me.passwordTextBox)
        Me.GroupBox1.Controls.Add(Me.ldapFilterTextBox)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.userNameTextBox)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.ldapServerLabel)
        Me.GroupBox1.Controls.Add(Me.refreshButton)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(752, 120)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "LDAP Server Management"
        '
        'EditHostButton
        '
        Me.EditHostButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.EditHostButton.Location = New System.Drawing.Point(608, 40)
        Me.EditHostButton.Name = "EditHostButton"
        Me.EditHostButton.Size = New System.Drawing.Size(128, 23)
        Me.EditHostButton.TabIndex = 7
        Me.EditHostButton.Text = "Edit Host"
        '
        'RemoveHostButton
        '
        Me.RemoveHostButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RemoveHostButton.Location = New System.Drawing.Point(608, 64)
        Me.RemoveHostButton.Name = "RemoveHostButton"
        Me.RemoveHostButton.Size = New System.Drawing.Size(128, 24)
        Me.RemoveHostButton.TabIndex = 8
        Me.RemoveHostButton.Text = "Remove Host"
        '
        'HostComboBox
        '
        Me.HostComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HostComboBox.Location = New System.Drawing.Point(8, 40)
        Me.HostComboBox.Name = "HostComboBox"
        Me.HostComboBox.Size = New System.Drawing.Size(288, 21)
        Me.HostComboBox.TabIndex = 2
        '
        'AddHostButton
        '
        Me.AddHostButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.AddHostButton.Location = New System.Drawing.Point(608, 16)
        Me.AddHostButton.Name = "AddHostButton"
        Me.AddHostButton.Size = New System.Drawing.Size(128, 24)
        Me.AddHostButton.TabIndex = 6
        Me.AddHostButton.Text = "Add LDAP Host"
        '
        'passwordTextBox
        '
        Me.passwordTextBox.Enabled = False
        Me.passwordTextBox.Location = New System.Drawing.Point(312, 88)
        Me.passwordTextBox.Name = "passwordTextBox"
        Me.passwordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.passwordTextBox.Size = New System.Drawing.Size(280, 20)
        Me.passwordTextBox.TabIndex = 5
        '
        'ldapFilterTextBox
        '
        Me.ldapFilterTextBox.BackColor = System.Drawing.Color.White
        Me.ldapFilterTextBox.Enabled = False
        Me.ldapFilterTextBox.Location = New System.Drawing.Point(8, 88)
        Me.ldapFilterTextBox.Name = "ldapFilterTextBox"
        Me.ldapFilterTextBox.Size = New System.Drawing.Size(288, 20)
        Me.ldapFilterTextBox.TabIndex = 3
        '
        'Label7
        '
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(312, 72)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(64, 20)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Password :"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(312, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 16)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "User DN :"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'userNameTextBox
        '
        Me.userNameTextBox.Enabled = False
        Me.userNameTextBox.Location = New System.Drawing.Point(312, 40)
        Me.userNameTextBox.Name = "userNameTextBox"
        Me.userNameTextBox.Size = New System.Drawing.Size(280, 20)
        Me.userNameTextBox.TabIndex = 4
        '
        'LDAPEnableBtn
        '
        Me.LDAPEnableBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LDAPEnableBtn.Location = New System.Drawing.Point(496, 536)
        Me.LDAPEnableBtn.Name = "LDAPEnableBtn"
        Me.LDAPEnableBtn.Size = New System.Drawing.Size(128, 24)
        Me.LDAPEnableBtn.TabIndex = 15
        Me.LDAPEnableBtn.Text = "Enable Access Manager"
        '
        'currentProfileUsedLabel
        '
        Me.currentProfileUsedLabel.Location = New System.Drawing.Point(96, 540)
        Me.currentProfileUsedLabel.Name = "currentProfileUsedLabel"
        Me.currentProfileUsedLabel.Size = New System.Drawing.Size(56, 16)
        Me.currentProfileUsedLabel.TabIndex = 16
        Me.currentProfileUsedLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(10, 542)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(78, 16)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "LDAP Profile :"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'saveButton
        '
        Me.saveButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.saveButton.Location = New System.Drawing.Point(632, 536)
        Me.saveButton.Name = "saveButton"
        Me.saveButton.Size = New System.Drawing.Size(128, 23)
        Me.saveButton.TabIndex = 16
        Me.saveButton.Text = "Apply"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.GroupBox2.Controls.Add(Me.ldapGroupLabel)
        Me.GroupBox2.Controls.Add(Me.elvariaGroupLabel)
        Me.GroupBox2.Controls.Add(Me.elvaRiaGroupsTreeView)
        Me.GroupBox2.Controls.Add(Me.ldapGroupsTreeView)
        Me.GroupBox2.Controls.Add(Me.ProgressBar1)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(8, 128)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(752, 408)
        Me.GroupBox2.TabIndex = 12
        Me.GroupBox2.TabStop = False
        '
        'ldapGroupLabel
        '
        Me.ldapGroupLabel.BeginColor = System.Drawing.Color.DodgerBlue
        Me.ldapGroupLabel.CornerRadius = 0
        Me.ldapGroupLabel.EndColor = System.Drawing.Color.DarkBlue
        Me.ldapGroupLabel.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.ldapGroupLabel.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ldapGroupLabel.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.ldapGroupLabel.Location = New System.Drawing.Point(376, 16)
        Me.ldapGroupLabel.Name = "ldapGroupLabel"
        Me.ldapGroupLabel.Size = New System.Drawing.Size(364, 24)
        Me.ldapGroupLabel.TabIndex = 15
        Me.ldapGroupLabel.Text = "LDAP Groups"
        Me.ldapGroupLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'elvariaGroupLabel
        '
        Me.elvariaGroupLabel.BeginColor = System.Drawing.Color.DodgerBlue
        Me.elvariaGroupLabel.CornerRadius = 0
        Me.elvariaGroupLabel.EndColor = System.Drawing.Color.DarkBlue
        Me.elvariaGroupLabel.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.elvariaGroupLabel.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.elvariaGroupLabel.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.elvariaGroupLabel.Location = New System.Drawing.Point(8, 16)
        Me.elvariaGroupLabel.Name = "elvariaGroupLabel"
        Me.elvariaGroupLabel.Size = New System.Drawing.Size(364, 24)
        Me.elvariaGroupLabel.TabIndex = 14
        Me.elvariaGroupLabel.Text = "ElvaRia Groups"
        Me.elvariaGroupLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 376)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(736, 23)
        Me.ProgressBar1.TabIndex = 12
        '
        'tabControl
        '
        Me.tabControl.Controls.Add(Me.LDAPConfiguration)
        Me.tabControl.Controls.Add(Me.ElvaRiaGroupConfiguration)
        Me.tabControl.Controls.Add(Me.LessonConfiguration)
        Me.tabControl.Controls.Add(Me.VideoRatingConfiguration)
        Me.tabControl.Controls.Add(Me.LDAPTools)
        Me.tabControl.Location = New System.Drawing.Point(8, 8)
        Me.tabControl.Name = "tabControl"
        Me.tabControl.SelectedIndex = 0
        Me.tabControl.Size = New System.Drawing.Size(776, 592)
        Me.tabControl.TabIndex = 1
        '
        'LDAPConfiguration
        '
        Me.LDAPConfiguration.Controls.Add(Me.eDirectoryRadioBtn)
        Me.LDAPConfiguration.Controls.Add(Me.ActiveDirectoryRadioBtn)
        Me.LDAPConfiguration.Controls.Add(Me.GroupBox2)
        Me.LDAPConfiguration.Controls.Add(Me.GroupBox1)
        Me.LDAPConfiguration.Controls.Add(Me.saveButton)
        Me.LDAPConfiguration.Controls.Add(Me.Label8)
        Me.LDAPConfiguration.Controls.Add(Me.currentProfileUsedLabel)
        Me.LDAPConfiguration.Controls.Add(Me.LDAPEnableBtn)
        Me.LDAPConfiguration.Location = New System.Drawing.Point(4, 22)
        Me.LDAPConfiguration.Name = "LDAPConfiguration"
        Me.LDAPConfiguration.Size = New System.Drawing.Size(768, 566)
        Me.LDAPConfiguration.TabIndex = 0
        Me.LDAPConfiguration.Text = "LDAP Configuration"
        '
        'eDirectoryRadioBtn
        '
        Me.eDirectoryRadioBtn.Location = New System.Drawing.Point(208, 539)
        Me.eDirectoryRadioBtn.Name = "eDirectoryRadioBtn"
        Me.eDirectoryRadioBtn.Size = New System.Drawing.Size(128, 24)
        Me.eDirectoryRadioBtn.TabIndex = 14
        Me.eDirectoryRadioBtn.Text = "Novell eDirectory"
        '
        'ActiveDirectoryRadioBtn
        '
        Me.ActiveDirectoryRadioBtn.Location = New System.Drawing.Point(96, 539)
        Me.ActiveDirectoryRadioBtn.Name = "ActiveDirectoryRadioBtn"
        Me.ActiveDirectoryRadioBtn.Size = New System.Drawing.Size(104, 24)
        Me.ActiveDirectoryRadioBtn.TabIndex = 13
        Me.ActiveDirectoryRadioBtn.Text = "Active Directory"
        '
        'ElvaRiaGroupConfiguration
        '
        Me.ElvaRiaGroupConfiguration.Controls.Add(Me.GroupBox5)
        Me.ElvaRiaGroupConfiguration.Controls.Add(Me.GradientLabel2)
        Me.ElvaRiaGroupConfiguration.Controls.Add(Me.GradientLabel1)
        Me.ElvaRiaGroupConfiguration.Controls.Add(Me.elvariaCategoriesView)
        Me.ElvaRiaGroupConfiguration.Location = New System.Drawing.Point(4, 22)
        Me.ElvaRiaGroupConfiguration.Name = "ElvaRiaGroupConfiguration"
        Me.ElvaRiaGroupConfiguration.Size = New System.Drawing.Size(768, 566)
        Me.ElvaRiaGroupConfiguration.TabIndex = 1
        Me.ElvaRiaGroupConfiguration.Text = "Library Content Access"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.No)
        Me.GroupBox5.Controls.Add(Me.accessDeniedListView)
        Me.GroupBox5.Controls.Add(Me.accessAllowedListView)
        Me.GroupBox5.Controls.Add(Me.Yes)
        Me.GroupBox5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox5.Location = New System.Drawing.Point(392, 32)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(368, 528)
        Me.GroupBox5.TabIndex = 19
        Me.GroupBox5.TabStop = False
        '
        'No
        '
        Me.No.Location = New System.Drawing.Point(10, 274)
        Me.No.Name = "No"
        Me.No.Size = New System.Drawing.Size(102, 16)
        Me.No.TabIndex = 16
        Me.No.Text = "ElvaRia Groups"
        '
        'accessDeniedListView
        '
        Me.accessDeniedListView.AllowDrop = True
        Me.accessDeniedListView.BackColor = System.Drawing.Color.White
        Me.accessDeniedListView.LargeImageList = Me.ElvaRiaGroupIconList
        Me.accessDeniedListView.Location = New System.Drawing.Point(8, 296)
        Me.accessDeniedListView.Name = "accessDeniedListView"
        Me.accessDeniedListView.Size = New System.Drawing.Size(352, 226)
        Me.accessDeniedListView.TabIndex = 14
        Me.accessDeniedListView.UseCompatibleStateImageBehavior = False
        '
        'ElvaRiaGroupIconList
        '
        Me.ElvaRiaGroupIconList.ImageStream = CType(resources.GetObject("ElvaRiaGroupIconList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ElvaRiaGroupIconList.TransparentColor = System.Drawing.Color.Transparent
        Me.ElvaRiaGroupIconList.Images.SetKeyName(0, "LDAP-group-icon32x32.png")
        Me.ElvaRiaGroupIconList.Images.SetKeyName(1, "LDAP-icon32x32.png")
        Me.ElvaRiaGroupIconList.Images.SetKeyName(2, "")
        Me.ElvaRiaGroupIconList.Images.SetKeyName(3, "shared-folder-icon32x32.png")
        Me.ElvaRiaGroupIconList.Images.SetKeyName(4, "library-icon32x32.png")
        Me.ElvaRiaGroupIconList.Images.SetKeyName(5, "closed-folder-icon-disabled32x32.png")
        '
        'accessAllowedListView
        '
        Me.accessAllowedListView.AllowDrop = True
        Me.accessAllowedListView.BackColor = System.Drawing.Color.White
        Me.accessAllowedListView.LargeImageList = Me.ElvaRiaGroupIconList
        Me.accessAllowedListView.Location = New System.Drawing.Point(8, 40)
        Me.accessAllowedListView.Name = "accessAllowedListView"
        Me.accessAllowedListView.Size = New System.Drawing.Size(352, 226)
        Me.accessAllowedListView.TabIndex = 13
        Me.accessAllowedListView.UseCompatibleStateImageBehavior = False
        '
        'Yes
        '
        Me.Yes.Location = New System.Drawing.Point(10, 16)
        Me.Yes.Name = "Yes"
        Me.Yes.Size = New System.Drawing.Size(214, 16)
        Me.Yes.TabIndex = 15
        Me.Yes.Text = "Allow access to these ElvaRia Groups :"
        '
        'GradientLabel2
        '
        Me.GradientLabel2.BeginColor = System.Drawing.Color.DodgerBlue
        Me.GradientLabel2.CornerRadius = 0
        Me.GradientLabel2.EndColor = System.Drawing.Color.DarkBlue
        Me.GradientLabel2.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.GradientLabel2.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.GradientLabel2.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.GradientLabel2.Location = New System.Drawing.Point(392, 8)
        Me.GradientLabel2.Name = "GradientLabel2"
        Me.GradientLabel2.Size = New System.Drawing.Size(368, 24)
        Me.GradientLabel2.TabIndex = 18
        Me.GradientLabel2.Text = "Access Control"
        Me.GradientLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GradientLabel1
        '
        Me.GradientLabel1.BeginColor = System.Drawing.Color.DodgerBlue
        Me.GradientLabel1.CornerRadius = 0
        Me.GradientLabel1.EndColor = System.Drawing.Color.DarkBlue
        Me.GradientLabel1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.GradientLabel1.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.GradientLabel1.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.GradientLabel1.Location = New System.Drawing.Point(8, 8)
        Me.GradientLabel1.Name = "GradientLabel1"
        Me.GradientLabel1.Size = New System.Drawing.Size(376, 24)
        Me.GradientLabel1.TabIndex = 17
        Me.GradientLabel1.Text = "ElvaRia Publisher"
        Me.GradientLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'elvariaCategoriesView
        '
        Me.elvariaCategoriesView.AllowDrop = True
        Me.elvariaCategoriesView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.elvariaCategoriesView.HideSelection = False
        Me.elvariaCategoriesView.ImageIndex = 0
        Me.elvariaCategoriesView.ImageList = Me.RenvoVelIconsList
        Me.elvariaCategoriesView.Location = New System.Drawing.Point(8, 32)
        Me.elvariaCategoriesView.Name = "elvariaCategoriesView"
        Me.elvariaCategoriesView.SelectedImageIndex = 0
        Me.elvariaCategoriesView.ShowRootLines = False
        Me.elvariaCategoriesView.Size = New System.Drawing.Size(376, 528)
        Me.elvariaCategoriesView.TabIndex = 12
        '
        'LessonConfiguration
        '
        Me.LessonConfiguration.Controls.Add(Me.GroupBox9)
        Me.LessonConfiguration.Controls.Add(Me.GradientLabel6)
        Me.LessonConfiguration.Controls.Add(Me.GradientLabel5)
        Me.LessonConfiguration.Controls.Add(Me.LessonTreeView)
        Me.LessonConfiguration.Location = New System.Drawing.Point(4, 22)
        Me.LessonConfiguration.Name = "LessonConfiguration"
        Me.LessonConfiguration.Size = New System.Drawing.Size(768, 566)
        Me.LessonConfiguration.TabIndex = 4
        Me.LessonConfiguration.Text = "Lesson Access"
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.Label24)
        Me.GroupBox9.Controls.Add(Me.lessonAccessDeniedListView)
        Me.GroupBox9.Controls.Add(Me.lessonAccessAllowedListView)
        Me.GroupBox9.Controls.Add(Me.Label25)
        Me.GroupBox9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox9.Location = New System.Drawing.Point(392, 32)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(368, 528)
        Me.GroupBox9.TabIndex = 28
        Me.GroupBox9.TabStop = False
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(10, 16)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(214, 16)
        Me.Label24.TabIndex = 16
        Me.Label24.Text = "Allow access to these ElvaRia Groups :"
        '
        'lessonAccessDeniedListView
        '
        Me.lessonAccessDeniedListView.AllowDrop = True
        Me.lessonAccessDeniedListView.BackColor = System.Drawing.Color.White
        Me.lessonAccessDeniedListView.LargeImageList = Me.ElvaRiaGroupIconList
        Me.lessonAccessDeniedListView.Location = New System.Drawing.Point(8, 296)
        Me.lessonAccessDeniedListView.Name = "lessonAccessDeniedListView"
        Me.lessonAccessDeniedListView.Size = New System.Drawing.Size(352, 226)
        Me.lessonAccessDeniedListView.TabIndex = 17
        Me.lessonAccessDeniedListView.UseCompatibleStateImageBehavior = False
        '
        'lessonAccessAllowedListView
        '
        Me.lessonAccessAllowedListView.AllowDrop = True
        Me.lessonAccessAllowedListView.BackColor = System.Drawing.Color.White
        Me.lessonAccessAllowedListView.LargeImageList = Me.ElvaRiaGroupIconList
        Me.lessonAccessAllowedListView.Location = New System.Drawing.Point(8, 40)
        Me.lessonAccessAllowedListView.Name = "lessonAccessAllowedListView"
        Me.lessonAccessAllowedListView.Size = New System.Drawing.Size(352, 226)
        Me.lessonAccessAllowedListView.TabIndex = 16
        Me.lessonAccessAllowedListView.UseCompatibleStateImageBehavior = False
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(10, 274)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(152, 16)
        Me.Label25.TabIndex = 15
        Me.Label25.Text = "ElvaRia Groups"
        '
        'GradientLabel6
        '
        Me.GradientLabel6.BeginColor = System.Drawing.Color.DodgerBlue
        Me.GradientLabel6.CornerRadius = 0
        Me.GradientLabel6.EndColor = System.Drawing.Color.DarkBlue
        Me.GradientLabel6.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.GradientLabel6.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.GradientLabel6.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.GradientLabel6.Location = New System.Drawing.Point(392, 8)
        Me.GradientLabel6.Name = "GradientLabel6"
        Me.GradientLabel6.Size = New System.Drawing.Size(368, 24)
        Me.GradientLabel6.TabIndex = 27
        Me.GradientLabel6.Text = "Access Control"
        Me.GradientLabel6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GradientLabel5
        '
        Me.GradientLabel5.BeginColor = System.Drawing.Color.DodgerBlue
        Me.GradientLabel5.CornerRadius = 0
        Me.GradientLabel5.EndColor = System.Drawing.Color.DarkBlue
        Me.GradientLabel5.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.GradientLabel5.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.GradientLabel5.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.GradientLabel5.Location = New System.Drawing.Point(8, 8)
        Me.GradientLabel5.Name = "GradientLabel5"
        Me.GradientLabel5.Size = New System.Drawing.Size(376, 24)
        Me.GradientLabel5.TabIndex = 26
        Me.GradientLabel5.Text = "ElvaRia Lessons"
        Me.GradientLabel5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LessonTreeView
        '
        Me.LessonTreeView.HideSelection = False
        Me.LessonTreeView.ImageIndex = 0
        Me.LessonTreeView.ImageList = Me.LessonIconList
        Me.LessonTreeView.Location = New System.Drawing.Point(8, 32)
        Me.LessonTreeView.Name = "LessonTreeView"
        Me.LessonTreeView.SelectedImageIndex = 0
        Me.LessonTreeView.ShowRootLines = False
        Me.LessonTreeView.Size = New System.Drawing.Size(376, 528)
        Me.LessonTreeView.TabIndex = 15
        '
        'LessonIconList
        '
        Me.LessonIconList.ImageStream = CType(resources.GetObject("LessonIconList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.LessonIconList.TransparentColor = System.Drawing.Color.Transparent
        Me.LessonIconList.Images.SetKeyName(0, "closed-folder-icon32x32.png")
        Me.LessonIconList.Images.SetKeyName(1, "lesson-icon32x32.png")
        Me.LessonIconList.Images.SetKeyName(2, "library-icon32x32.png")
        Me.LessonIconList.Images.SetKeyName(3, "open-folder-icon32x32.png")
        '
        'VideoRatingConfiguration
        '
        Me.VideoRatingConfiguration.Controls.Add(Me.GradientLabel4)
        Me.VideoRatingConfiguration.Controls.Add(Me.GroupBox8)
        Me.VideoRatingConfiguration.Controls.Add(Me.GroupBox7)
        Me.VideoRatingConfiguration.Controls.Add(Me.GradientLabel3)
        Me.VideoRatingConfiguration.Location = New System.Drawing.Point(4, 22)
        Me.VideoRatingConfiguration.Name = "VideoRatingConfiguration"
        Me.VideoRatingConfiguration.Size = New System.Drawing.Size(768, 566)
        Me.VideoRatingConfiguration.TabIndex = 3
        Me.VideoRatingConfiguration.Text = "Video Rating Access"
        '
        'GradientLabel4
        '
        Me.GradientLabel4.BeginColor = System.Drawing.Color.DodgerBlue
        Me.GradientLabel4.CornerRadius = 0
        Me.GradientLabel4.EndColor = System.Drawing.Color.DarkBlue
        Me.GradientLabel4.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.GradientLabel4.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.GradientLabel4.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.GradientLabel4.Location = New System.Drawing.Point(8, 8)
        Me.GradientLabel4.Name = "GradientLabel4"
        Me.GradientLabel4.Size = New System.Drawing.Size(376, 24)
        Me.GradientLabel4.TabIndex = 25
        Me.GradientLabel4.Text = "Video Ratings"
        Me.GradientLabel4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.Label23)
        Me.GroupBox8.Controls.Add(Me.ratingListView)
        Me.GroupBox8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox8.Location = New System.Drawing.Point(8, 32)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(376, 528)
        Me.GroupBox8.TabIndex = 26
        Me.GroupBox8.TabStop = False
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(10, 16)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(100, 16)
        Me.Label23.TabIndex = 25
        Me.Label23.Text = "Video Ratings"
        '
        'ratingListView
        '
        Me.ratingListView.BackColor = System.Drawing.Color.White
        Me.ratingListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.ratingListView.FullRowSelect = True
        Me.ratingListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ratingListView.HideSelection = False
        Me.ratingListView.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem5, ListViewItem6, ListViewItem7, ListViewItem8, ListViewItem9, ListViewItem10, ListViewItem11})
        Me.ratingListView.Location = New System.Drawing.Point(8, 40)
        Me.ratingListView.MultiSelect = False
        Me.ratingListView.Name = "ratingListView"
        Me.ratingListView.Scrollable = False
        Me.ratingListView.Size = New System.Drawing.Size(360, 480)
        Me.ratingListView.SmallImageList = Me.RatingIconList
        Me.ratingListView.TabIndex = 18
        Me.ratingListView.UseCompatibleStateImageBehavior = False
        Me.ratingListView.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 340
        '
        'RatingIconList
        '
        Me.RatingIconList.ImageStream = CType(resources.GetObject("RatingIconList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.RatingIconList.TransparentColor = System.Drawing.Color.Transparent
        Me.RatingIconList.Images.SetKeyName(0, "")
        Me.RatingIconList.Images.SetKeyName(1, "")
        Me.RatingIconList.Images.SetKeyName(2, "")
        Me.RatingIconList.Images.SetKeyName(3, "")
        Me.RatingIconList.Images.SetKeyName(4, "")
        Me.RatingIconList.Images.SetKeyName(5, "")
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Label19)
        Me.GroupBox7.Controls.Add(Me.videoRatingAccessDeniedListView)
        Me.GroupBox7.Controls.Add(Me.videoRatingAccessAllowedListView)
        Me.GroupBox7.Controls.Add(Me.Label20)
        Me.GroupBox7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox7.Location = New System.Drawing.Point(392, 32)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(368, 528)
        Me.GroupBox7.TabIndex = 21
        Me.GroupBox7.TabStop = False
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(10, 16)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(214, 16)
        Me.Label19.TabIndex = 16
        Me.Label19.Text = "Deny access to these ElvaRia Groups :"
        '
        'videoRatingAccessDeniedListView
        '
        Me.videoRatingAccessDeniedListView.AllowDrop = True
        Me.videoRatingAccessDeniedListView.BackColor = System.Drawing.Color.White
        Me.videoRatingAccessDeniedListView.LargeImageList = Me.ElvaRiaGroupIconList
        Me.videoRatingAccessDeniedListView.Location = New System.Drawing.Point(8, 40)
        Me.videoRatingAccessDeniedListView.Name = "videoRatingAccessDeniedListView"
        Me.videoRatingAccessDeniedListView.Size = New System.Drawing.Size(352, 226)
        Me.videoRatingAccessDeniedListView.TabIndex = 19
        Me.videoRatingAccessDeniedListView.UseCompatibleStateImageBehavior = False
        '
        'videoRatingAccessAllowedListView
        '
        Me.videoRatingAccessAllowedListView.AllowDrop = True
        Me.videoRatingAccessAllowedListView.BackColor = System.Drawing.Color.White
        Me.videoRatingAccessAllowedListView.LargeImageList = Me.ElvaRiaGroupIconList
        Me.videoRatingAccessAllowedListView.Location = New System.Drawing.Point(8, 296)
        Me.videoRatingAccessAllowedListView.Name = "videoRatingAccessAllowedListView"
        Me.videoRatingAccessAllowedListView.Size = New System.Drawing.Size(352, 226)
        Me.videoRatingAccessAllowedListView.TabIndex = 20
        Me.videoRatingAccessAllowedListView.UseCompatibleStateImageBehavior = False
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(10, 272)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(102, 16)
        Me.Label20.TabIndex = 15
        Me.Label20.Text = "ElvaRia Groups"
        '
        'GradientLabel3
        '
        Me.GradientLabel3.BeginColor = System.Drawing.Color.DodgerBlue
        Me.GradientLabel3.CornerRadius = 0
        Me.GradientLabel3.EndColor = System.Drawing.Color.DarkBlue
        Me.GradientLabel3.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.GradientLabel3.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.GradientLabel3.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.GradientLabel3.Location = New System.Drawing.Point(392, 8)
        Me.GradientLabel3.Name = "GradientLabel3"
        Me.GradientLabel3.Size = New System.Drawing.Size(368, 24)
        Me.GradientLabel3.TabIndex = 20
        Me.GradientLabel3.Text = "Access Control"
        Me.GradientLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LDAPTools
        '
        Me.LDAPTools.Controls.Add(Me.diagnosticsBox)
        Me.LDAPTools.Controls.Add(Me.GroupBox3)
        Me.LDAPTools.Location = New System.Drawing.Point(4, 22)
        Me.LDAPTools.Name = "LDAPTools"
        Me.LDAPTools.Size = New System.Drawing.Size(768, 566)
        Me.LDAPTools.TabIndex = 2
        Me.LDAPTools.Text = "LDAP Tools"
        '
        'diagnosticsBox
        '
        Me.diagnosticsBox.Controls.Add(Me.TextBox2)
        Me.diagnosticsBox.Controls.Add(Me.TextBox1)
        Me.diagnosticsBox.Controls.Add(Me.HostResultListView)
        Me.diagnosticsBox.Controls.Add(Me.Button1)
        Me.diagnosticsBox.Controls.Add(Me.diagnoseButton)
        Me.diagnosticsBox.Controls.Add(Me.sAMAccountNameAttributeResult)
        Me.diagnosticsBox.Controls.Add(Me.cnAttributeResult)
        Me.diagnosticsBox.Controls.Add(Me.memberOfAttributeResult)
        Me.diagnosticsBox.Controls.Add(Me.memberAttributeResult)
        Me.diagnosticsBox.Controls.Add(Me.userFilterResult)
        Me.diagnosticsBox.Controls.Add(Me.Label31)
        Me.diagnosticsBox.Controls.Add(Me.Label30)
        Me.diagnosticsBox.Controls.Add(Me.Label29)
        Me.diagnosticsBox.Controls.Add(Me.Label28)
        Me.diagnosticsBox.Controls.Add(Me.Label26)
        Me.diagnosticsBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.diagnosticsBox.Location = New System.Drawing.Point(8, 328)
        Me.diagnosticsBox.Name = "diagnosticsBox"
        Me.diagnosticsBox.Size = New System.Drawing.Size(752, 232)
        Me.diagnosticsBox.TabIndex = 13
        Me.diagnosticsBox.TabStop = False
        Me.diagnosticsBox.Text = "Test Results"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(192, 192)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(48, 20)
        Me.TextBox2.TabIndex = 21
        Me.TextBox2.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(24, 192)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(152, 20)
        Me.TextBox1.TabIndex = 20
        Me.TextBox1.Visible = False
        '
        'HostResultListView
        '
        Me.HostResultListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
        Me.HostResultListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.HostResultListView.Location = New System.Drawing.Point(16, 24)
        Me.HostResultListView.Name = "HostResultListView"
        Me.HostResultListView.Size = New System.Drawing.Size(632, 160)
        Me.HostResultListView.TabIndex = 18
        Me.HostResultListView.UseCompatibleStateImageBehavior = False
        Me.HostResultListView.View = System.Windows.Forms.View.SmallIcon
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Width = 600
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(256, 192)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(136, 23)
        Me.Button1.TabIndex = 17
        Me.Button1.Text = "Check Permission"
        Me.Button1.Visible = False
        '
        'diagnoseButton
        '
        Me.diagnoseButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.diagnoseButton.Location = New System.Drawing.Point(672, 200)
        Me.diagnoseButton.Name = "diagnoseButton"
        Me.diagnoseButton.Size = New System.Drawing.Size(75, 23)
        Me.diagnoseButton.TabIndex = 16
        Me.diagnoseButton.Text = "Test Profile"
        '
        'sAMAccountNameAttributeResult
        '
        Me.sAMAccountNameAttributeResult.Location = New System.Drawing.Point(136, 160)
        Me.sAMAccountNameAttributeResult.Name = "sAMAccountNameAttributeResult"
        Me.sAMAccountNameAttributeResult.Size = New System.Drawing.Size(240, 23)
        Me.sAMAccountNameAttributeResult.TabIndex = 11
        '
        'cnAttributeResult
        '
        Me.cnAttributeResult.Location = New System.Drawing.Point(136, 128)
        Me.cnAttributeResult.Name = "cnAttributeResult"
        Me.cnAttributeResult.Size = New System.Drawing.Size(248, 23)
        Me.cnAttributeResult.TabIndex = 10
        '
        'memberOfAttributeResult
        '
        Me.memberOfAttributeResult.Location = New System.Drawing.Point(136, 96)
        Me.memberOfAttributeResult.Name = "memberOfAttributeResult"
        Me.memberOfAttributeResult.Size = New System.Drawing.Size(248, 23)
        Me.memberOfAttributeResult.TabIndex = 9
        '
        'memberAttributeResult
        '
        Me.memberAttributeResult.Location = New System.Drawing.Point(136, 64)
        Me.memberAttributeResult.Name = "memberAttributeResult"
        Me.memberAttributeResult.Size = New System.Drawing.Size(256, 23)
        Me.memberAttributeResult.TabIndex = 8
        '
        'userFilterResult
        '
        Me.userFilterResult.Location = New System.Drawing.Point(136, 32)
        Me.userFilterResult.Name = "userFilterResult"
        Me.userFilterResult.Size = New System.Drawing.Size(248, 23)
        Me.userFilterResult.TabIndex = 6
        '
        'Label31
        '
        Me.Label31.Location = New System.Drawing.Point(16, 160)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(112, 23)
        Me.Label31.TabIndex = 5
        Me.Label31.Text = "sAMAccountName :"
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(16, 128)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(112, 23)
        Me.Label30.TabIndex = 4
        Me.Label30.Text = "cn  : "
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(16, 96)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(112, 23)
        Me.Label29.TabIndex = 3
        Me.Label29.Text = "memberOf Attribute : "
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(16, 64)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(112, 23)
        Me.Label28.TabIndex = 2
        Me.Label28.Text = "member Attribute : "
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(16, 32)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(112, 23)
        Me.Label26.TabIndex = 0
        Me.Label26.Text = "User Filter String :"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cancelProfileButton)
        Me.GroupBox3.Controls.Add(Me.GroupBox6)
        Me.GroupBox3.Controls.Add(Me.setDefaultButton)
        Me.GroupBox3.Controls.Add(Me.deleteButton)
        Me.GroupBox3.Controls.Add(Me.editButton)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.profileTextBox)
        Me.GroupBox3.Controls.Add(Me.newProfileButton)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.profileBox)
        Me.GroupBox3.Controls.Add(Me.GroupBox4)
        Me.GroupBox3.Controls.Add(Me.saveProfileButton)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox3.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(752, 312)
        Me.GroupBox3.TabIndex = 12
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Profile Editor"
        '
        'cancelProfileButton
        '
        Me.cancelProfileButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cancelProfileButton.Location = New System.Drawing.Point(232, 272)
        Me.cancelProfileButton.Name = "cancelProfileButton"
        Me.cancelProfileButton.Size = New System.Drawing.Size(75, 23)
        Me.cancelProfileButton.TabIndex = 9
        Me.cancelProfileButton.Text = "Cancel"
        Me.cancelProfileButton.Visible = False
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label22)
        Me.GroupBox6.Controls.Add(Me.Label21)
        Me.GroupBox6.Controls.Add(Me.userFilterStringLabel)
        Me.GroupBox6.Controls.Add(Me.groupFilterStringTextBox)
        Me.GroupBox6.Controls.Add(Me.userFilterStringBox)
        Me.GroupBox6.Controls.Add(Me.groupFilterStringLabel)
        Me.GroupBox6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox6.Location = New System.Drawing.Point(328, 192)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(416, 104)
        Me.GroupBox6.TabIndex = 32
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Filter Mapping"
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(120, 64)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(32, 16)
        Me.Label22.TabIndex = 33
        Me.Label22.Text = "----->"
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(120, 36)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(32, 16)
        Me.Label21.TabIndex = 32
        Me.Label21.Text = "----->"
        '
        'userFilterStringLabel
        '
        Me.userFilterStringLabel.Location = New System.Drawing.Point(16, 64)
        Me.userFilterStringLabel.Name = "userFilterStringLabel"
        Me.userFilterStringLabel.Size = New System.Drawing.Size(100, 16)
        Me.userFilterStringLabel.TabIndex = 30
        Me.userFilterStringLabel.Text = "User Filter String"
        '
        'groupFilterStringTextBox
        '
        Me.groupFilterStringTextBox.Location = New System.Drawing.Point(160, 32)
        Me.groupFilterStringTextBox.Name = "groupFilterStringTextBox"
        Me.groupFilterStringTextBox.ReadOnly = True
        Me.groupFilterStringTextBox.Size = New System.Drawing.Size(248, 20)
        Me.groupFilterStringTextBox.TabIndex = 14
        '
        'userFilterStringBox
        '
        Me.userFilterStringBox.Location = New System.Drawing.Point(160, 64)
        Me.userFilterStringBox.Name = "userFilterStringBox"
        Me.userFilterStringBox.ReadOnly = True
        Me.userFilterStringBox.Size = New System.Drawing.Size(248, 20)
        Me.userFilterStringBox.TabIndex = 15
        '
        'groupFilterStringLabel
        '
        Me.groupFilterStringLabel.Location = New System.Drawing.Point(16, 36)
        Me.groupFilterStringLabel.Name = "groupFilterStringLabel"
        Me.groupFilterStringLabel.Size = New System.Drawing.Size(104, 16)
        Me.groupFilterStringLabel.TabIndex = 28
        Me.groupFilterStringLabel.Text = "Group Filter String"
        '
        'setDefaultButton
        '
        Me.setDefaultButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.setDefaultButton.Location = New System.Drawing.Point(224, 56)
        Me.setDefaultButton.Name = "setDefaultButton"
        Me.setDefaultButton.Size = New System.Drawing.Size(88, 23)
        Me.setDefaultButton.TabIndex = 5
        Me.setDefaultButton.Text = "Set as Default"
        '
        'deleteButton
        '
        Me.deleteButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.deleteButton.Location = New System.Drawing.Point(152, 272)
        Me.deleteButton.Name = "deleteButton"
        Me.deleteButton.Size = New System.Drawing.Size(75, 23)
        Me.deleteButton.TabIndex = 6
        Me.deleteButton.Text = "Delete"
        '
        'editButton
        '
        Me.editButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.editButton.Location = New System.Drawing.Point(232, 272)
        Me.editButton.Name = "editButton"
        Me.editButton.Size = New System.Drawing.Size(75, 23)
        Me.editButton.TabIndex = 7
        Me.editButton.Text = "Edit"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(8, 58)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(80, 16)
        Me.Label17.TabIndex = 22
        Me.Label17.Text = "Profile Name:"
        '
        'profileTextBox
        '
        Me.profileTextBox.Location = New System.Drawing.Point(96, 56)
        Me.profileTextBox.Name = "profileTextBox"
        Me.profileTextBox.ReadOnly = True
        Me.profileTextBox.Size = New System.Drawing.Size(120, 20)
        Me.profileTextBox.TabIndex = 3
        '
        'newProfileButton
        '
        Me.newProfileButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.newProfileButton.Location = New System.Drawing.Point(224, 24)
        Me.newProfileButton.Name = "newProfileButton"
        Me.newProfileButton.Size = New System.Drawing.Size(88, 23)
        Me.newProfileButton.TabIndex = 4
        Me.newProfileButton.Text = "New Profile"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(8, 28)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(80, 16)
        Me.Label16.TabIndex = 19
        Me.Label16.Text = "Select Profile"
        '
        'profileBox
        '
        Me.profileBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.profileBox.Location = New System.Drawing.Point(96, 24)
        Me.profileBox.Name = "profileBox"
        Me.profileBox.Size = New System.Drawing.Size(121, 21)
        Me.profileBox.TabIndex = 2
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.memberOf_mapped_textbox)
        Me.GroupBox4.Controls.Add(Me.Label3)
        Me.GroupBox4.Controls.Add(Me.Label9)
        Me.GroupBox4.Controls.Add(Me.Label10)
        Me.GroupBox4.Controls.Add(Me.Label15)
        Me.GroupBox4.Controls.Add(Me.Label14)
        Me.GroupBox4.Controls.Add(Me.Label11)
        Me.GroupBox4.Controls.Add(Me.Label4)
        Me.GroupBox4.Controls.Add(Me.Label5)
        Me.GroupBox4.Controls.Add(Me.cn_mapped_textbox)
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.member_mapped_textbox)
        Me.GroupBox4.Controls.Add(Me.Label12)
        Me.GroupBox4.Controls.Add(Me.samAccountName_mapped_textbox)
        Me.GroupBox4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox4.Location = New System.Drawing.Point(328, 8)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(416, 176)
        Me.GroupBox4.TabIndex = 13
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Attribute Mapping"
        '
        'memberOf_mapped_textbox
        '
        Me.memberOf_mapped_textbox.Location = New System.Drawing.Point(160, 72)
        Me.memberOf_mapped_textbox.Name = "memberOf_mapped_textbox"
        Me.memberOf_mapped_textbox.ReadOnly = True
        Me.memberOf_mapped_textbox.Size = New System.Drawing.Size(248, 20)
        Me.memberOf_mapped_textbox.TabIndex = 11
        Me.memberOf_mapped_textbox.Text = "Disabled"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(16, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(120, 16)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Attribute"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(16, 104)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(80, 16)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "cn"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(16, 136)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(104, 16)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "sAMAccountName"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(120, 136)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(32, 16)
        Me.Label15.TabIndex = 16
        Me.Label15.Text = "----->"
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(120, 104)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(32, 16)
        Me.Label14.TabIndex = 15
        Me.Label14.Text = "----->"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(120, 40)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(32, 16)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "----->"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(160, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(152, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Corresponding Attribute"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(16, 40)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 16)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "member"
        '
        'cn_mapped_textbox
        '
        Me.cn_mapped_textbox.Location = New System.Drawing.Point(160, 104)
        Me.cn_mapped_textbox.Name = "cn_mapped_textbox"
        Me.cn_mapped_textbox.ReadOnly = True
        Me.cn_mapped_textbox.Size = New System.Drawing.Size(248, 20)
        Me.cn_mapped_textbox.TabIndex = 12
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(16, 72)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(80, 16)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "memberOf"
        '
        'member_mapped_textbox
        '
        Me.member_mapped_textbox.Location = New System.Drawing.Point(160, 40)
        Me.member_mapped_textbox.Name = "member_mapped_textbox"
        Me.member_mapped_textbox.ReadOnly = True
        Me.member_mapped_textbox.Size = New System.Drawing.Size(248, 20)
        Me.member_mapped_textbox.TabIndex = 10
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(120, 72)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(32, 16)
        Me.Label12.TabIndex = 13
        Me.Label12.Text = "----->"
        '
        'samAccountName_mapped_textbox
        '
        Me.samAccountName_mapped_textbox.Location = New System.Drawing.Point(160, 136)
        Me.samAccountName_mapped_textbox.Name = "samAccountName_mapped_textbox"
        Me.samAccountName_mapped_textbox.ReadOnly = True
        Me.samAccountName_mapped_textbox.Size = New System.Drawing.Size(248, 20)
        Me.samAccountName_mapped_textbox.TabIndex = 13
        '
        'saveProfileButton
        '
        Me.saveProfileButton.Enabled = False
        Me.saveProfileButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.saveProfileButton.Location = New System.Drawing.Point(232, 272)
        Me.saveProfileButton.Name = "saveProfileButton"
        Me.saveProfileButton.Size = New System.Drawing.Size(75, 23)
        Me.saveProfileButton.TabIndex = 8
        Me.saveProfileButton.Text = "Save"
        Me.saveProfileButton.Visible = False
        '
        'UKRatingIconList
        '
        Me.UKRatingIconList.ImageStream = CType(resources.GetObject("UKRatingIconList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.UKRatingIconList.TransparentColor = System.Drawing.Color.Transparent
        Me.UKRatingIconList.Images.SetKeyName(0, "")
        Me.UKRatingIconList.Images.SetKeyName(1, "")
        Me.UKRatingIconList.Images.SetKeyName(2, "")
        Me.UKRatingIconList.Images.SetKeyName(3, "")
        Me.UKRatingIconList.Images.SetKeyName(4, "")
        Me.UKRatingIconList.Images.SetKeyName(5, "")
        '
        'NZRatingIconList
        '
        Me.NZRatingIconList.ImageStream = CType(resources.GetObject("NZRatingIconList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.NZRatingIconList.TransparentColor = System.Drawing.Color.Transparent
        Me.NZRatingIconList.Images.SetKeyName(0, "")
        Me.NZRatingIconList.Images.SetKeyName(1, "")
        Me.NZRatingIconList.Images.SetKeyName(2, "")
        Me.NZRatingIconList.Images.SetKeyName(3, "")
        Me.NZRatingIconList.Images.SetKeyName(4, "")
        Me.NZRatingIconList.Images.SetKeyName(5, "")
        '
        'AccessManagerForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(794, 608)
        Me.Controls.Add(Me.tabControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(800, 600)
        Me.Name = "AccessManagerForm"
        Me.Text = "ElvaRia Access Manager"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.tabControl.ResumeLayout(False)
        Me.LDAPConfiguration.ResumeLayout(False)
        Me.ElvaRiaGroupConfiguration.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.LessonConfiguration.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        Me.VideoRatingConfiguration.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.LDAPTools.ResumeLayout(False)
        Me.diagnosticsBox.ResumeLayout(False)
        Me.diagnosticsBox.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class

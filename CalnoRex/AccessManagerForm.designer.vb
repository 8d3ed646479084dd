Partial Class AccessManagerForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

            Try
                If Not dbConn Is Nothing Then
                    dbConn.Dispose()
                End If
            Catch
            End Try
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents refreshButton As System.Windows.Forms.Button
    Private WithEvents ldapServerLabel As System.Windows.Forms.Label
    Private WithEvents elvaRiaGroupsTreeView As TreeViewMS.TreeViewMS
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Private WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents passwordTextBox As System.Windows.Forms.TextBox
    Private WithEvents elvariaCategoriesView As System.Windows.Forms.TreeView
    Private WithEvents Yes As System.Windows.Forms.Label
    Private WithEvents No As System.Windows.Forms.Label
    Private WithEvents accessDeniedListView As System.Windows.Forms.ListView
    Private WithEvents accessAllowedListView As System.Windows.Forms.ListView
    Private WithEvents elvariaGroupLabel As ElvaRia.CvControls.GradientLabel
    Private WithEvents ldapGroupLabel As ElvaRia.CvControls.GradientLabel
    Private WithEvents GradientLabel1 As ElvaRia.CvControls.GradientLabel
    Private WithEvents GradientLabel2 As ElvaRia.CvControls.GradientLabel
    Private WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Private WithEvents LDAPConfiguration As System.Windows.Forms.TabPage
    Private WithEvents ElvaRiaGroupConfiguration As System.Windows.Forms.TabPage
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents Label10 As System.Windows.Forms.Label
    Private WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Private WithEvents Label11 As System.Windows.Forms.Label
    Private WithEvents Label12 As System.Windows.Forms.Label
    Private WithEvents Label14 As System.Windows.Forms.Label
    Private WithEvents Label15 As System.Windows.Forms.Label
    Private WithEvents Label16 As System.Windows.Forms.Label
    Private WithEvents Label17 As System.Windows.Forms.Label
    Private WithEvents cn_mapped_textbox As System.Windows.Forms.TextBox
    Private WithEvents member_mapped_textbox As System.Windows.Forms.TextBox
    Private WithEvents memberOf_mapped_textbox As System.Windows.Forms.TextBox
    Private WithEvents samAccountName_mapped_textbox As System.Windows.Forms.TextBox
    Private WithEvents profileBox As System.Windows.Forms.ComboBox
    Private WithEvents saveProfileButton As System.Windows.Forms.Button
    Private WithEvents newProfileButton As System.Windows.Forms.Button
    Private WithEvents tabControl As System.Windows.Forms.TabControl
    Private WithEvents profileTextBox As System.Windows.Forms.TextBox
    Private WithEvents editButton As System.Windows.Forms.Button
    Private WithEvents Label8 As System.Windows.Forms.Label
    Private WithEvents LDAPTools As System.Windows.Forms.TabPage
    Private WithEvents deleteButton As System.Windows.Forms.Button
    Private WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Private WithEvents setDefaultButton As System.Windows.Forms.Button
    Private WithEvents currentProfileUsedLabel As System.Windows.Forms.Label
    Private WithEvents saveButton As System.Windows.Forms.Button
    Private WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Private WithEvents Label21 As System.Windows.Forms.Label
    Private WithEvents Label22 As System.Windows.Forms.Label
    Private WithEvents userFilterStringLabel As System.Windows.Forms.Label
    Private WithEvents groupFilterStringTextBox As System.Windows.Forms.TextBox
    Private WithEvents userFilterStringBox As System.Windows.Forms.TextBox
    Private WithEvents groupFilterStringLabel As System.Windows.Forms.Label
    Private WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Private WithEvents Label19 As System.Windows.Forms.Label
    Private WithEvents Label20 As System.Windows.Forms.Label
    Private WithEvents GradientLabel3 As ElvaRia.CvControls.GradientLabel
    Private WithEvents GradientLabel4 As ElvaRia.CvControls.GradientLabel
    Private WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Private WithEvents Label23 As System.Windows.Forms.Label
    Private WithEvents VideoRatingConfiguration As System.Windows.Forms.TabPage
    Private WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Private WithEvents videoRatingAccessDeniedListView As System.Windows.Forms.ListView
    Private WithEvents videoRatingAccessAllowedListView As System.Windows.Forms.ListView
    Private WithEvents ratingListView As System.Windows.Forms.ListView
    Private WithEvents LessonConfiguration As System.Windows.Forms.TabPage
    Private WithEvents GradientLabel5 As ElvaRia.CvControls.GradientLabel
    Private WithEvents GradientLabel6 As ElvaRia.CvControls.GradientLabel
    Private WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Private WithEvents Label24 As System.Windows.Forms.Label
    Private WithEvents Label25 As System.Windows.Forms.Label
    Private WithEvents lessonAccessAllowedListView As System.Windows.Forms.ListView
    Private WithEvents lessonAccessDeniedListView As System.Windows.Forms.ListView
    Private WithEvents LessonTreeView As System.Windows.Forms.TreeView
    Private WithEvents Label26 As System.Windows.Forms.Label
    Private WithEvents Label28 As System.Windows.Forms.Label
    Private WithEvents RenvoVelIconsList As System.Windows.Forms.ImageList
    Private WithEvents ElvaRiaGroupIconList As System.Windows.Forms.ImageList
    Private WithEvents RatingIconList As System.Windows.Forms.ImageList
    Private WithEvents LessonIconList As System.Windows.Forms.ImageList
    Private WithEvents Label29 As System.Windows.Forms.Label
    Private WithEvents Label30 As System.Windows.Forms.Label
    Private WithEvents Label31 As System.Windows.Forms.Label
    Private WithEvents diagnoseButton As System.Windows.Forms.Button
    Private WithEvents userFilterResult As System.Windows.Forms.Label
    Private WithEvents sAMAccountNameAttributeResult As System.Windows.Forms.Label
    Private WithEvents cnAttributeResult As System.Windows.Forms.Label
    Private WithEvents memberOfAttributeResult As System.Windows.Forms.Label
    Private WithEvents memberAttributeResult As System.Windows.Forms.Label
    Private WithEvents diagnosticsBox As System.Windows.Forms.GroupBox
    Private WithEvents ldapFilterTextBox As System.Windows.Forms.TextBox
    Private WithEvents cancelProfileButton As System.Windows.Forms.Button
    Private WithEvents userNameTextBox As System.Windows.Forms.TextBox
    Private WithEvents HostComboBox As System.Windows.Forms.ComboBox
    Private WithEvents AddHostButton As System.Windows.Forms.Button
    Private WithEvents EditHostButton As System.Windows.Forms.Button
    Private WithEvents RemoveHostButton As System.Windows.Forms.Button
    Private WithEvents HostResultListView As System.Windows.Forms.ListView
    Private WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Private WithEvents ldapGroupsTreeView As TreeViewMS.TreeViewMS
    Private WithEvents LDAPEnableBtn As System.Windows.Forms.Button
    Private WithEvents eDirectoryRadioBtn As System.Windows.Forms.RadioButton
    Private WithEvents ActiveDirectoryRadioBtn As System.Windows.Forms.RadioButton
    Private WithEvents TextBox1 As System.Windows.Forms.TextBox
    Private WithEvents TextBox2 As System.Windows.Forms.TextBox
    Private WithEvents Button1 As System.Windows.Forms.Button
    Private WithEvents UKRatingIconList As System.Windows.Forms.ImageList
    Private WithEvents NZRatingIconList As System.Windows.Forms.ImageList

    Private Const LIBRARY_SERIVCE_NAME As String = "ElvaRia Library Server"
    Private dbConn As FenviNor.Database
    Private refreshTreeMarshall As RefreshTree
    Private oRoot As System.DirectoryServices.DirectoryEntry
    Private getLDAPGroupThread As System.Threading.Thread
    Private addGroupMenuItem As MenuItem
    Private editGroupMenuItem As MenuItem
    Private removeGroupMenuItem As MenuItem
    Private existingGroups As ArrayList
    Private memberOf_mapped As String
    Private member_mapped As String
    Private cn_mapped As String
    Private sAMAccountName_mapped As String
    Private mappingDataset As DataSet
    Private isEditingProfile As Boolean
    Private refreshCategoryThread As System.Threading.Thread
    Private refreshLessonThread As System.Threading.Thread
    Private selectedAccessNode As AccessGroupNode
    Private ldapServerTextCheck As String
    Private userNameTextCheck As String
    Private passwordTextCheck As String
    Private editExisting As Boolean
    Private editExistingLabel As String
    Private groupFilter As String
    Private m_CurrentLdapHostInfo As LdapHostInfo
    Private HoveredItem As TreeNode
End Class

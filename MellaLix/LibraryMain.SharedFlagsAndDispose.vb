' Holds the process-wide settings flags of the main library window, its shared proxy state, the
' designer's control references and the form's dispose override. The flags are Shared, so one
' value serves every LibraryMain instance and any code that reads them through the class name.
' Each keeps its initializer value until other code assigns it. The control fields are declared
' WithEvents so handler methods elsewhere in the class can attach to them with Handles clauses.
Imports System.ComponentModel
Imports System.IO
Imports System.Data.Odbc
Imports System.Threading
Imports System.Management
Imports System.ServiceProcess
Imports System.Data.SqlClient

Imports ElvaRia.CvControls.Interfaces

Imports MellaLix.common
Imports MellaLix.LocalManagerFunctions
Imports ElvaRia.CvIO
Imports ElvaRia.CvTypes
Imports ElvaRia.CvTypes.Utility
Imports ElvaRia.CvTypes.UserPreferences
Imports ElvaRia.Library.Entities
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.au.com.elvaria.home
Imports ElvaRia.Cache.Manager
Imports ElvaRia.Components.CommonFolder

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ILibraryTreeView
    Implements IServiceProvider

#Region " Static Members "

    ' The path to the local cache.
    Public Shared LocalCachePath As String = Nothing

    ' True if this server is a local manager.
    Public Shared isLocalManager As Boolean = False

    ''' <summary>
    ''' Starts True, unlike most flags here, so code that reads it before anything has checked the
    ''' data source treats the source as valid.
    ''' </summary>
    Public Shared hasValidDataSource As Boolean = True

    ' The index of the selected network card.
    Public Shared NICindex As Integer = 0

    ''' <summary>
    ''' Four feature switches, all off until other code enables them; being Shared, turning one on
    ''' applies to the whole process rather than to one window.
    ''' </summary>
    Public Shared supportAudio As Boolean = False
    Public Shared supportImageCollections As Boolean = False
    Public Shared supportLearningObjects As Boolean = False
    Public Shared supportPodcasts As Boolean = False

    Public Shared supportLDAP As Boolean = False

    ''' <summary>
    ''' Off by default, so anything gated on it stays unavailable unless code explicitly sets it to
    ''' True.
    ''' </summary>
    Public Shared AllowBinaryDataRemoval As Boolean = False

    ''' <summary>
    ''' Defaults to on, the opposite of the feature switches above.
    ''' </summary>
    Public Shared LocalCacheEnabled As Boolean = True

#End Region

    ''' <summary>
    ''' Declared WithEvents so a Handles clause can receive its Tick events; a Windows Forms timer
    ''' raises Tick on the UI thread, so its handler may touch controls directly.
    ''' </summary>
    Private WithEvents closeTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Shared, so one value is held for the whole process, and it stays Nothing until assigned.
    ''' </summary>
    Private Shared customerInfo As CustomerInfo = Nothing

#Region "Proxy Settings"

    ''' <summary>
    ''' Shared proxy that stays Nothing until assigned; it is paired with _locker, which is created
    ''' once with the type so every instance sees the same object.
    ''' </summary>
    Private Shared _currentProxy As System.Net.IWebProxy = Nothing
    Private Shared _locker As New Object

#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The older MainMenu, MenuItem and StatusBar classes are used here rather than their
    ''' strip-based successors, so menu and status code must use their APIs.
    ''' </summary>
    Private WithEvents libraryMainMenu As System.Windows.Forms.MainMenu
    Private WithEvents libraryStatusBar As System.Windows.Forms.StatusBar
    Private WithEvents aboutElvaRiaMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents registerElvaRiaMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents serverStatusBarPanel As System.Windows.Forms.StatusBarPanel
    Private WithEvents centreStatusBarPanel As System.Windows.Forms.StatusBarPanel
    Private WithEvents availableVideosStatusBarPanel As System.Windows.Forms.StatusBarPanel
    Private WithEvents stopServerMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents startServerMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents separator3MenuItem As System.Windows.Forms.MenuItem
    Private WithEvents separator1MenuItem As System.Windows.Forms.MenuItem
    Private WithEvents separator4MenuItem As System.Windows.Forms.MenuItem
    Private WithEvents fileMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents viewMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents toolsMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents helpMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents libraryHelpMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents serverDetailsMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents exitMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents normalViewMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents hiddenViewMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents dataManagementMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents binaryContentDeletionMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents lessonManagerMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents usageMonitorMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents staffAccessMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents databaseRepairMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents AutoUpdateMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Private WithEvents bulkImportMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents cvManualMenuItem As System.Windows.Forms.MenuItem
    Private WithEvents videoLibraryGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents moveItemButton As System.Windows.Forms.Button
    Private WithEvents addFolderButton As System.Windows.Forms.Button
    Private WithEvents removeItemButton As System.Windows.Forms.Button
    Private WithEvents addVideoButton As System.Windows.Forms.Button
    Private WithEvents libraryTreeView As System.Windows.Forms.TreeView
    Private WithEvents videoDetailsGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents descriptionTextBox As System.Windows.Forms.TextBox
    Private WithEvents itemCodeTextBox As System.Windows.Forms.TextBox
    Private WithEvents producerTextBox As System.Windows.Forms.TextBox
    Private WithEvents yearTextBox As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Runs with disposing True from an explicit Dispose call and with False from finalization; the
    ''' managed components are released only in the True case, since during finalization those
    ''' objects may already have been finalized themselves.
    ''' </summary>
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        ' The base call must run in both cases, because Form releases its own window handle and
        ' child controls there.
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class

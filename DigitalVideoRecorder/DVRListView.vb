Imports CalbeVex

''' <summary>
''' List view with grid lines which holds tuner optimise items and wraps a few native windows API calls.
''' </summary>
''' <remarks></remarks>
Public Class DVRListView

    ''' <summary>
    ''' Field order must match the native list view item structure, because it is passed by
    ''' reference to SendMessage.
    ''' </summary>
    Public Structure LV_ITEM
        Public mask As UInteger
        Public iItem As Integer
        Public iSubItem As Integer
        Public state As UInteger
        Public stateMask As UInteger
        Public pszText As String
        Public cchTextMax As Integer
        Public iImage As Integer
        Public lParam As IntPtr
    End Structure

#Region "Window and message loop constants"
    ''' <summary>
    ''' Message IDs count up from LVM_FIRST. For example, LVM_SETITEM is &amp;H1000 + 6 =
    ''' &amp;H1006.
    ''' </summary>
    Public Const LVM_FIRST = &H1000
    Public Const LVM_GETITEM = LVM_FIRST + 5
    Public Const LVM_SETITEM = LVM_FIRST + 6
    Public Const LVIF_TEXT = &H1
    Public Const LVIF_IMAGE = &H2

    Public Const LVW_FIRST = &H1000
    ''' <summary>
    ''' &amp;H1000 + 54 = &amp;H1036.
    ''' </summary>
    Public Const LVM_GETEXTENDEDLISTVIEWSTYLE = (LVW_FIRST + 54)
    Public Const LVS_EX_GRIDLINES = &H1
    Public Const LVS_EX_SUBITEMIMAGES = &H2
    Public Const LVS_EX_CHECKBOXES = &H4
    Public Const LVS_EX_TRACKSELECT = &H8
    Public Const LVS_EX_HEADERDRAGDROP = &H10
    Public Const LVS_EX_FULLROWSELECT = &H20
    Public Const LVS_EX_ONECLICKACTIVATE = &H40
#End Region

#Region "Scrollbar parameters"

    ' Show parameter
    Private Const SB_HORZ As UInteger = &H0 '00000000  used for EnableScrollBar
    Private Const SB_VERT As UInteger = &H1 '00000001  used for EnableScrollBar
    Private Const ESB_DISABLE_BOTH As UInteger = &H3 '00000011  used for EnableScrollBar
    Private Const ESB_ENABLE_BOTH As UInteger = &H0 '00000000
#End Region

#Region "Send Messages"
    ' Sending messages to list view
    Public Declare Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    Public Declare Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByRef lParam As LV_ITEM) As Boolean
#End Region

    ''' <summary>
    ''' Sets the extended list view styles once the handle is created
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        InitializeComponent()
        ' A message to the list view needs a window handle. HandleCreated also fires again
        ' whenever the handle is recreated.
        AddHandler HandleCreated, New EventHandler(AddressOf OAKListView_HandleCreated)
    End Sub


#Region "Component Level"


#Region "Windows Form"

    Private Sub OAKListView_HandleCreated(ByVal sender As Object, ByVal e As EventArgs)

        ' The message goes straight to WndProc, not through the message queue.
        Dim GridsMsg As New Message()
        GridsMsg.HWnd = MyBase.Handle
        GridsMsg.Msg = LVM_GETEXTENDEDLISTVIEWSTYLE
        'Include the CheckBoxes bitflag along with grid lines and full row select
        GridsMsg.LParam = CType(LVS_EX_FULLROWSELECT Or LVS_EX_GRIDLINES Or LVS_EX_CHECKBOXES Or LVS_EX_TRACKSELECT Or LVS_EX_SUBITEMIMAGES, IntPtr)
        GridsMsg.WParam = IntPtr.Zero
        Me.WndProc(GridsMsg)
    End Sub

#End Region

    ''' <summary>
    ''' Every Tag must be a TunerOptimiseItem. Each returned item has Aborted set to False, and
    ''' an empty list gives an empty result.
    ''' </summary>
    Public Function GetStep3VideoIDList_All() As IList(Of TunerOptimiseItem)
        Dim fromList As New List(Of TunerOptimiseItem)
        Dim tOpt As TunerOptimiseItem
        For Each itm As System.Windows.Forms.ListViewItem In Items
            tOpt = DirectCast(itm.Tag, TunerOptimiseItem)
            tOpt.Aborted = False
            fromList.Add(tOpt)
        Next
        Return fromList
    End Function

    ''' <summary>
    ''' Same as GetStep3VideoIDList_All, limited to the selected items.
    ''' </summary>
    Public Function GetStep3VideoIDList_Selected() As IList(Of TunerOptimiseItem)
        Dim fromList As New List(Of TunerOptimiseItem)
        Dim tOpt As TunerOptimiseItem
        For Each itm As System.Windows.Forms.ListViewItem In Me.SelectedItems
            tOpt = DirectCast(itm.Tag, TunerOptimiseItem)
            tOpt.Aborted = False
            fromList.Add(tOpt)
        Next
        Return fromList
    End Function
    Public Function GetStep3VideoID_Selected() As TunerOptimiseItem
        ' Needs at least one selected item. With none, SelectedItems(0) throws.
        Dim tOpt As TunerOptimiseItem = CType(Me.SelectedItems(0).Tag, TunerOptimiseItem) 'sort function applied
        tOpt.Aborted = False
        Return tOpt
    End Function
#End Region

    ''' <summary>
    '''  Checks to see if the list view contains any items in itself.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsEmpty() As Boolean
        Return (Me.Items.Count = 0)
    End Function


    ''' <summary>
    ''' Sets the context menu unless the list is empty or a transcoding error occurred
    ''' </summary>
    ''' <param name="m_contextMenu"></param>
    ''' <remarks></remarks>
    Public Sub SetContextMenu(ByVal m_contextMenu As ContextMenu, Optional ByVal transcodingError As Boolean = False)
        ' The menu is removed when a transcoding error occurred or the list has no items.
        Me.ContextMenu = If(transcodingError OrElse IsEmpty(),
                            Nothing,
                            m_contextMenu)
    End Sub

    ''' <summary>
    ''' Utility method for setting list view strings
    ''' </summary>
    ''' <param name="lviHandle"></param>
    ''' <param name="lviItemIndex"></param>
    ''' <param name="subItemIndex"></param>
    ''' <param name="txt"></param>
    ''' <param name="mask"></param>
    ''' <param name="imgIndex"></param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal lviHandle As IntPtr, ByVal lviItemIndex As Integer, ByVal subItemIndex As Integer, ByVal txt As String,
                   ByVal mask As UInteger, ByVal imgIndex As Integer)
        ' The mask picks which fields apply: LVIF_TEXT &H1, LVIF_IMAGE &H2, or &H3 for both.
        ' The return value of SendMessage is ignored.
        Dim lvitem As New LV_ITEM()
        lvitem.iItem = lviItemIndex
        lvitem.iSubItem = subItemIndex
        lvitem.pszText = txt
        lvitem.mask = mask
        lvitem.iImage = imgIndex
        SendMessage(lviHandle, LVM_SETITEM, 0, lvitem)
    End Sub

    Public Sub SetButtonColors()
        MyBase.ForeColor = If(Me.Enabled, CalbeVex.Instance().GetGUIForeColorEnabled, CalbeVex.Instance().GetGUIForeColorDisabled)
        ' A disabled list uses the RGB242 background, and an enabled one uses white.
        MyBase.BackColor = If(Me.Enabled, Color.White, CalbeVex.Instance().GetDVRBackColorRGB242)
    End Sub


    ''' <summary>
    ''' Shows either vertical (default) scroll bar
    ''' </summary>
    ''' <param name="bShow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function ShowScrollBar Lib "user32.dll" ( _
                                ByVal hWnd As IntPtr, ByVal wBar As Integer, ByVal bShow As Boolean) As Boolean


    ''' <summary>
    ''' Shows either vertical (default) scroll bar
    ''' </summary>
    ''' <param name="bShow">Whether to show the bar.</param>
    ''' <returns>A value indicating success or failure.</returns>
    ''' <remarks></remarks>
    Public Function ShowVerticalScrollBar(ByVal bShow As Boolean) As Boolean
        ' SB_VERT (1) selects the vertical bar. The return value is ShowScrollBar's success
        ' flag.
        Return ShowScrollBar(Me.Handle, DVRListView.SB_VERT, bShow)
    End Function


End Class

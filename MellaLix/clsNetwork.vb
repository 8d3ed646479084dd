Imports System.Runtime.InteropServices

''' <summary>
''' Walks the disk resources of the global network with the WNet functions, recording the domain
''' name, computers and shares. It then lists that domain's servers with NetServerEnum. Initialise
''' runs both passes in that order, because GetServerList needs the domain name the walk records,
''' and then raises NetworkSearchComplete.
''' </summary>
Public Class clsNetwork

    Private Const REG_SZ As Integer = 1
    Private Const ERROR_SUCCESS As Long = 0
    Private Const FORMAT_MESSAGE_ALLOCATE_BUFFER As Short = 256
    Private Const FORMAT_MESSAGE_FROM_SYSTEM As Short = 4096
    Private Const LANG_NEUTRAL As Short = 0
    Private Const SUBLANG_DEFAULT As Short = 1
    Private Const GMEM_FIXED As Short = 0
    Private Const GMEM_ZEROINIT As Short = 64
    Private Const GPTR As Short = 64
    Private Const LEVEL_NETWORK As Short = 1
    Private Const LEVEL_DOMAIN As Short = 2
    Private Const LEVEL_SERVER As Short = 3
    Private Const LEVEL_SHARE As Short = 4
    Private Const LEVEL_DIRECTORY As Short = 5
    Private Const LEVEL_FILE As Short = 6
    ''' <summary>
    ''' Server type bit flags for NetServerEnum's filter; only SV_TYPE_SERVER is passed here.
    ''' </summary>
    Private Const SV_TYPE_WORKSTATION As Integer = 1
    Private Const SV_TYPE_SERVER As Integer = 2
    Private Const SV_TYPE_SQLSERVER As Integer = 4
    Private Const SV_TYPE_DOMAIN_CTRL As Integer = 8
    Private Const SV_TYPE_DOMAIN_BAKCTRL As Integer = 16
    Private Const SV_TYPE_TIME_SOURCE As Integer = 32
    Private Const SV_TYPE_AFP As Integer = 64
    Private Const SV_TYPE_NOVELL As Integer = 128
    Private Const SV_TYPE_DOMAIN_MEMBER As Integer = 256
    Private Const SV_TYPE_PRINTQ_SERVER As Integer = 512
    Private Const SV_TYPE_DIALIN_SERVER As Integer = 1024
    Private Const SV_TYPE_XENIX_SERVER As Integer = 2048
    Private Const SV_TYPE_SERVER_UNIX As Integer = 2048
    Private Const SV_TYPE_NT As Integer = 4096
    Private Const SV_TYPE_WFW As Integer = 8192
    Private Const SV_TYPE_SERVER_MFPN As Integer = 16384
    Private Const SV_TYPE_SERVER_NT As Integer = 32768
    Private Const SV_TYPE_POTENTIAL_BROWSER As Integer = 65536
    Private Const SV_TYPE_BACKUP_BROWSER As Integer = 131072
    Private Const SV_TYPE_MASTER_BROWSER As Integer = 262144
    Private Const SV_TYPE_DOMAIN_MASTER As Integer = 524288
    Private Const SV_TYPE_SERVER_OSF As Integer = 1048576
    Private Const SV_TYPE_SERVER_VMS As Integer = 2097152
    Private Const SV_TYPE_WINDOWS As Integer = 4194304
    Private Const SV_TYPE_DFS As Integer = 8388608
    Private Const SV_TYPE_CLUSTER_NT As Integer = 16777216
    Private Const SV_TYPE_DCE As Integer = 268435456
    Private Const SV_TYPE_ALL As Integer = -1
    ''' <summary>
    ''' Scope, type and usage values for WNetOpenEnum. Every handle is opened with
    ''' RESOURCE_GLOBALNET and RESOURCETYPE_DISK, and RESOURCEUSAGE_CONTAINER marks the entries the
    ''' walk descends into.
    ''' </summary>
    Private Const RESOURCE_CONNECTED As Short = 1
    Private Const RESOURCE_GLOBALNET As Short = 2
    Private Const RESOURCE_REMEMBERED As Short = 3
    Private Const RESOURCETYPE_ANY As Short = 0
    Private Const RESOURCETYPE_DISK As Short = 1
    Private Const RESOURCETYPE_PRINT As Short = 2
    Private Const RESOURCETYPE_UNKNOWN As Short = -1
    Private Const RESOURCEUSAGE_CONNECTABLE As Short = 1
    Private Const RESOURCEUSAGE_CONTAINER As Short = 2
    Private Const RESOURCEUSAGE_RESERVED As Integer = &H80000000
    ''' <summary>
    ''' Display types that ProcessEntry sorts entries by and strType turns into labels.
    ''' </summary>
    Private Const RESOURCEDISPLAYTYPE_GENERIC As Short = 0
    Private Const RESOURCEDISPLAYTYPE_DOMAIN As Short = 1
    Private Const RESOURCEDISPLAYTYPE_SERVER As Short = 2
    Private Const RESOURCEDISPLAYTYPE_SHARE As Short = 3
    Private Const RESOURCEDISPLAYTYPE_FILE As Short = 4
    Private Const RESOURCEDISPLAYTYPE_GROUP As Short = 5
    Private Const RESOURCEDISPLAYTYPE_NETWORK As Short = 6
    Private Const RESOURCEDISPLAYTYPE_ROOT As Short = 7
    Private Const RESOURCEDISPLAYTYPE_ADMINSHARE As Short = 8
    Private Const RESOURCEDISPLAYTYPE_DIRECTORY As Short = 9

    ''' <summary>
    ''' Computers and shares are created once with the object and only ever added to, so calling
    ''' StartEnum again appends to the earlier results.
    ''' </summary>
    Private m_arlComputers As New ArrayList
    Private m_arlShares As New ArrayList
    ''' <summary>
    ''' Nothing until GetServerList runs. Each call replaces it with a new list, which stays empty
    ''' if NetServerEnum fails.
    ''' </summary>
    Private m_arlServers As ArrayList
    ''' <summary>
    ''' Remote name of the last domain entry met during the walk; GetServerList passes it as the
    ''' domain filter.
    ''' </summary>
    Private m_strNetworkName As String
    ''' <summary>
    ''' When True, RecurseNetworkLevels returns at once without enumerating.
    ''' </summary>
    Private fStop As Boolean

    Public Event Found247Server(ByVal sender As Object)
    ''' <summary>
    ''' Raised once per server entry during the walk, with the remote name as the second argument,
    ''' before the entry is added to ComputerNames.
    ''' </summary>
    Public Event FoundNetworkMachine(ByVal sender As Object, ByVal EventArgs As Object)
    Public Event NetworkSearchComplete(ByVal sender As Object)

    ''' <summary>
    ''' Mirrors the native resource record as it sits in the enumeration buffer: four integers and
    ''' four string pointers, all held as 32-bit Integers. Len therefore gives 32 bytes, the stride
    ''' used when copying records out.
    ''' </summary>
    Private Structure NETRESOURCE
        Public dwScope As Integer
        Public dwType As Integer
        Public dwDisplayType As Integer
        Public dwUsage As Integer
        Public lpLocalName As Integer
        Public lpRemoteName As Integer
        Public lpComment As Integer
        Public lpProvider As Integer
    End Structure

    ''' <summary>
    ''' Read with Marshal.PtrToStructure from NetServerEnum's level 101 buffer. The LPWStr fields
    ''' turn native wide-string pointers into Strings, and Marshal.SizeOf gives the record stride.
    ''' </summary>
    Public Structure Server_info_101
        Public Platform_ID As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public Name As String
        Public Version_Major As Integer
        Public Version_Minor As Integer
        Public [Type] As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public Comment As String
    End Structure

    Private Declare Function GetLastError Lib "kernel32" () As Integer
    ''' <summary>
    ''' The WNet and string-copy imports use the ANSI entry points, so names from the walk are read
    ''' as ANSI text. NetServerEnum is declared Unicode to match the LPWStr fields of
    ''' Server_info_101.
    ''' </summary>
    Private Declare Function FormatMessage Lib "kernel32" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByRef lpSource As Object, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByRef Arguments As Integer) As Integer
    Private Declare Function CopyString2Pointer Lib "kernel32" Alias "lstrcpyA" (ByVal NewString As Integer, ByVal OldString As String) As Integer
    ''' <summary>
    ''' One of two CopyMemory overloads that differ only in destination type, so a raw buffer
    ''' address can be copied straight into a structure.
    ''' </summary>
    Private Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef hpvDest As NETRESOURCE, ByVal hpvSource As Integer, ByVal cbCopy As Integer)
    Public Declare Unicode Function NetServerEnum Lib "Netapi32.dll" (ByVal Servername As Integer, ByVal level As Integer, ByRef buffer As Integer, ByVal PrefMaxLen As Integer, ByRef EntriesRead As Integer, ByRef TotalEntries As Integer, ByVal ServerType As Integer, ByVal DomainName As String, ByRef ResumeHandle As Integer) As Integer
    Public Declare Function NetApiBufferFree Lib "Netapi32.dll" (ByVal lpBuffer As Integer) As Integer
    Private Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef hpvDest As Server_info_101, ByVal hpvSource As Integer, ByVal cbCopy As Integer)
    Private Declare Function GlobalAlloc Lib "kernel32" (ByVal wFlags As Integer, ByVal dwBytes As Integer) As Integer
    Private Declare Function GlobalFree Lib "kernel32" (ByVal hMem As Integer) As Integer
    Private Declare Function WNetGetLastError Lib "mpr.dll" Alias "WNetGetLastErrorA" (ByRef lpError As Integer, ByVal lpErrorBuf As String, ByVal nErrorBufSize As Integer, ByVal lpNameBuf As String, ByVal nNameBufSize As Integer) As Integer
    Private Declare Function WNetOpenEnum Lib "mpr.dll" Alias "WNetOpenEnumA" (ByVal dwScope As Integer, ByVal dwType As Integer, ByVal dwUsage As Integer, ByRef lpNetResource As NETRESOURCE, ByRef lphEnum As Integer) As Integer
    Private Declare Function WNetEnumResource Lib "mpr.dll" Alias "WNetEnumResourceA" (ByVal hEnum As Integer, ByRef lpcCount As Integer, ByVal lpBuffer As Integer, ByRef lpBufferSize As Integer) As Integer
    Private Declare Function WNetCloseEnum Lib "mpr.dll" (ByVal hEnum As Integer) As Integer
    Private Declare Function CopyPointer2String Lib "kernel32" Alias "lstrcpyA" (ByVal NewString As String, ByVal OldString As Integer) As Integer

    ''' <summary>
    ''' Runs the resource walk, then the server listing that depends on the domain name the walk
    ''' found, then signals completion. All of it is synchronous, so handlers run on the caller's
    ''' thread.
    ''' </summary>
    Public Sub Initialise()
        StartEnum()
        GetServerList()
        RaiseEvent NetworkSearchComplete(Me)
    End Sub

    Public ReadOnly Property NetworkName() As String
        Get
            Return m_strNetworkName
        End Get
    End Property

    Public ReadOnly Property NetworkShares() As ArrayList
        Get
            Return m_arlShares
        End Get
    End Property

    Public ReadOnly Property ComputerNames() As ArrayList
        Get
            Return m_arlComputers
        End Get
    End Property

    Public ReadOnly Property ServerNames() As ArrayList
        Get
            Return m_arlServers
        End Get
    End Property

    ''' <summary>
    ''' Opens the top-level enumeration and walks it. If no handle can be opened, the user is told
    ''' there is no network and nothing is collected.
    ''' </summary>
    Public Sub StartEnum()
        Dim hEnum As Integer
        Dim nr As NETRESOURCE
        hEnum = GetNetworkHandle(nr, True)
        If hEnum = 0 Then
            MessageBox.Show("No network.")
            Exit Sub
        End If
        RecurseNetworkLevels(hEnum)
        WNetCloseEnum(hEnum)
    End Sub

    ''' <summary>
    ''' Reads one batch of entries from the handle, processes each one and descends into containers,
    ''' then calls itself on the same handle to get the next batch. The chain ends on an empty
    ''' batch, or when WNetEnumResource returns anything but 0 or 234; in that case the buffer is
    ''' freed before returning.
    ''' </summary>
    Private Sub RecurseNetworkLevels(ByVal lngEnumHandle As Integer)
        Dim nr As NETRESOURCE
        ' Starts with room for 1023 records: 1023 × 32 = 32736 bytes.
        Dim lngBufferSize As Integer = 1023 * Len(nr)
        ' A count of -1 asks for as many entries as fit; on return it holds the number actually
        ' written.
        Dim lngCount As Integer = -1
        ' Saved because lngEnumHandle is reused below for child handles, and the final call must
        ' continue the parent's enumeration.
        Dim lngParentHandle As Integer = lngEnumHandle
        If fStop Then Exit Sub

        Dim i As Integer
        Dim lngResult As Integer
        Dim lngBuffer As Integer
        Do
            lngBuffer = GlobalAlloc(GPTR, lngBufferSize)
            lngResult = WNetEnumResource(lngEnumHandle, lngCount, lngBuffer, lngBufferSize)
            ' A result of 234 frees the buffer and doubles its size before trying again, e.g.
            ' 32736, then 65472 bytes.
            If lngResult = 234 Then
                If lngBuffer <> 0 Then
                    GlobalFree(lngBuffer)
                End If
                lngBufferSize = lngBufferSize * 2
            End If
        Loop While lngResult = 234

        Dim arrResources() As NETRESOURCE
        Dim lngPtr As Integer
        Dim strError As String
        If lngResult = 0 Then
            lngPtr = lngBuffer
            ReDim arrResources(lngCount - 1)
            ' Copies each 32-byte record into the array. The string pointers inside still point
            ' into the buffer, which stays allocated until every entry has been processed.
            For i = 1 To lngCount
                CopyMemory(nr, lngPtr, Len(nr))
                arrResources(i - 1) = nr
                lngPtr = lngPtr + Len(nr)
            Next
        Else
            strError = Space(255)
            FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, 0, lngResult, 0, strError, 255, 0)
            If lngBuffer <> 0 Then
                GlobalFree(lngBuffer)
            End If
            Exit Sub
        End If

        ' An empty batch ends this level without another call.
        If lngCount <= 0 Then Exit Sub

        For i = 0 To lngCount - 1
            ProcessEntry(arrResources(i))
            ' A container entry gets its own handle, is walked depth-first, and is closed before
            ' the next entry is handled.
            If RESOURCEUSAGE_CONTAINER = (arrResources(i).dwUsage And RESOURCEUSAGE_CONTAINER) Then
                lngEnumHandle = GetNetworkHandle(arrResources(i), False)
                If lngEnumHandle <> 0 Then
                    RecurseNetworkLevels(lngEnumHandle)
                    WNetCloseEnum(lngEnumHandle)
                End If
            End If
        Next

        If lngBuffer <> 0 Then
            GlobalFree(lngBuffer)
        End If
        RecurseNetworkLevels(lngParentHandle)
    End Sub

    ''' <summary>
    ''' Sorts one entry by display type. A domain sets the network name; a server raises
    ''' FoundNetworkMachine and is stored as a computer; a share is stored as a share. Other types
    ''' are not stored.
    ''' </summary>
    Private Sub ProcessEntry(ByRef nr As NETRESOURCE)
        Dim strComment As String
        Dim strRemoteName As String = PointerToString(nr.lpRemoteName)
        strComment = PointerToString(nr.lpComment)
        Dim strLine As String
        Dim objComputer As clsComputerName
        Dim objShare As clsShare

        Select Case nr.dwDisplayType
            Case RESOURCEDISPLAYTYPE_DOMAIN
                m_strNetworkName = PointerToString(nr.lpRemoteName)
            Case RESOURCEDISPLAYTYPE_SERVER
                RaiseEvent FoundNetworkMachine(Me, strRemoteName)
                objComputer = New clsComputerName(strRemoteName, strComment)
                m_arlComputers.Add(objComputer)
            Case RESOURCEDISPLAYTYPE_SHARE
                objShare = New clsShare(strRemoteName, strComment)
                m_arlShares.Add(objShare)
        End Select

        strLine = strType(nr.dwDisplayType)
        strLine &= " - "
        strLine &= PointerToString(nr.lpRemoteName)
        strLine &= " - "
        strLine &= PointerToString(nr.lpComment)
    End Sub

    ''' <summary>
    ''' Copies the ANSI string at p into a 255-character buffer of nulls, then trims the trailing
    ''' nulls.
    ''' </summary>
    Private Function PointerToString(ByRef p As Integer) As String
        Dim strTemp As String = New String(Chr(0), 255)
        CopyPointer2String(strTemp, p)
        PointerToString = strTemp.TrimEnd(Chr(0))
    End Function

    ''' <summary>
    ''' Group, root and unrecognised types all read as "Generic", the same as generic itself.
    ''' </summary>
    Private Function strType(ByRef lngType As Integer) As String
        Select Case lngType
            Case RESOURCEDISPLAYTYPE_GENERIC
                Return "Generic"
            Case RESOURCEDISPLAYTYPE_DOMAIN
                Return "Domain"
            Case RESOURCEDISPLAYTYPE_SERVER
                Return "Server"
            Case RESOURCEDISPLAYTYPE_SHARE
                Return "Share"
            Case RESOURCEDISPLAYTYPE_FILE
                Return "File"
            Case RESOURCEDISPLAYTYPE_GROUP
                Return "Generic"
            Case RESOURCEDISPLAYTYPE_NETWORK
                Return "Network"
            Case RESOURCEDISPLAYTYPE_ROOT
                Return "Generic"
            Case RESOURCEDISPLAYTYPE_ADMINSHARE
                Return "AdminShare"
            Case RESOURCEDISPLAYTYPE_DIRECTORY
                Return "Directory"
            Case Else
                Return "Generic"
        End Select
    End Function

    ''' <summary>
    ''' Opens a global-network disk enumeration below nrInit, or with a new default structure when
    ''' fInit is True. Returns the handle, or 0 on any failure, which callers treat as nothing to
    ''' walk.
    ''' </summary>
    Private Function GetNetworkHandle(ByRef nrInit As NETRESOURCE, Optional ByRef fInit As Boolean = False) As Integer
        Dim hEnum As Integer
        Dim lngResult As Integer
        Dim strErrorBuf As String
        Dim strNameBuf As String
        Dim strProvider As String
        Dim strError As String
        Dim nrEmpty As NETRESOURCE

        If fInit Then
            lngResult = WNetOpenEnum(RESOURCE_GLOBALNET, RESOURCETYPE_DISK, 0, nrEmpty, hEnum)
        Else
            lngResult = WNetOpenEnum(RESOURCE_GLOBALNET, RESOURCETYPE_DISK, 0, nrInit, hEnum)
        End If

        If lngResult = 0 Then
            Return hEnum
        End If

        ' For result 1208 the provider's own error text is fetched with WNetGetLastError; other
        ' codes are formatted with FormatMessage.
        Select Case lngResult
            Case 1208
                strErrorBuf = New String(" "c, 255)
                strNameBuf = New String(" "c, 255)
                strProvider = New String(" "c, 255)
                WNetGetLastError(lngResult, strErrorBuf, 255, strNameBuf, 255)
            Case Else
                strError = New String(" "c, 255)
                strError = Space(255)
                FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, 0, lngResult, 0, strError, 255, 0)
        End Select

        Return 0
    End Function

    ''' <summary>
    ''' Lists servers of type SV_TYPE_SERVER in the domain named by m_strNetworkName as clsServer
    ''' objects, read from level 101 records.
    ''' </summary>
    Public Sub GetServerList()
        m_arlServers = New ArrayList
        Dim lngBuffer As Integer
        Dim lngEntriesRead As Integer
        Dim i As Integer
        Dim lngLevel As Integer
        ' A preferred length of -1 lets NetServerEnum allocate a buffer large enough for every
        ' entry in one call.
        Dim lngPrefMaxLen As Integer = -1
        lngLevel = 101
        Dim lngResumeHandle As Integer
        Dim lngResult As Integer
        Dim si101 As Server_info_101
        Dim lngTotalEntries As Integer

        lngResult = NetServerEnum(0, lngLevel, lngBuffer, lngPrefMaxLen, lngEntriesRead, lngTotalEntries, SV_TYPE_SERVER, m_strNetworkName, lngResumeHandle)
        If lngResult <> 0 Then
            Exit Sub
        End If

        ' Kept because lngBuffer moves forward record by record, and NetApiBufferFree needs the
        ' address the call returned.
        Dim lngBufferStart As Integer = lngBuffer
        Dim objServer As clsServer
        Dim ptr As IntPtr
        ' Each pass reads one record, then moves the address on by Marshal.SizeOf of the
        ' structure.
        For i = 0 To lngEntriesRead - 1
            objServer = New clsServer
            ptr = New IntPtr(lngBuffer)
            si101 = CType(Marshal.PtrToStructure(ptr, GetType(Server_info_101)), Server_info_101)
            lngBuffer = lngBuffer + Marshal.SizeOf(GetType(Server_info_101))
            With objServer
                .Name = si101.Name
                .Comment = si101.Comment
                .PlatformID = si101.Platform_ID
                .Type = si101.Type
                .Version_Major = si101.Version_Major
                .Version_Minor = si101.Version_Minor
            End With
            m_arlServers.Add(objServer)
        Next

        NetApiBufferFree(lngBufferStart)
    End Sub
End Class

''' <summary>
''' An EventArgs type that carries no data of its own.
''' </summary>
Public Class StartEventArgs
    Inherits System.EventArgs

    Public Sub New()
    End Sub
End Class

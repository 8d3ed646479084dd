' Progress window for copying or importing files, whose bar is an image scaled up to 334 pixels
' wide. The totals are set first, by the constructor or the three-argument UpdateText, and
' UpdateFileLengthDone then adds the megabytes done against them. Overloads taking Object repost
' themselves to the UI thread through BeginInvoke when they are called from another thread. Free
' disk space comes from GetDiskSpace, read through WMI locally or from a SyncSocket reply
' otherwise.
Imports FenviNor
Imports System.IO

Partial Public Class VideoProgressBar : Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Divisor for the count-based bar; only the second constructor sets it, so it is zero
    ''' otherwise.
    ''' </summary>
    Dim ttlNumOfFiles As Integer
    ''' <summary>
    ''' Total size in whole megabytes, set by the three-argument UpdateText; zero until then.
    ''' </summary>
    Dim ttlFileLengthInMb As Long
    ''' <summary>
    ''' Running megabytes done; it only grows, is capped at the total and is never reset.
    ''' </summary>
    Dim ttlFileLengthDoneInMb As Long

    Public Sub New(ByVal filename As String, ByVal vidId As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        loadingVideoLabel.Text = "Loading - " + filename + " ..."
        Me.Cursor = Windows.Forms.Cursors.WaitCursor
    End Sub

    Public Sub New(ByVal intTtlNumOfFiles As Integer, ByVal intCntFileNum As Integer)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ttlNumOfFiles = intTtlNumOfFiles
        loadingVideoLabel.Text = "Copying Files ... " + CStr(intCntFileNum) + " of " + CStr(ttlNumOfFiles)
        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Delegate Sub UpdateDetailsWithOneParaDelegate(ByVal lpPara2 As Object)
    Private Delegate Sub UpdateDetailsWithTwoParaDelegate(ByVal lpPara2 As Object, ByVal lpPara3 As Object)
    Private Delegate Sub UpdateDetailsWithThreeParaDelegate(ByVal lpPara2 As Object, ByVal lpPara3 As Object, ByVal lpPara4 As Object)

    'The below part of code is used by the cross domain access system
    Public Sub UpdateText(ByVal lpObjCntFileNum As Object)
        Try
            ' BeginInvoke queues this same method on the UI thread and returns at once, so the
            ' label changes after the caller has moved on.
            If (Me.InvokeRequired = True) Then
                Dim args() = {lpObjCntFileNum}
                Me.BeginInvoke(New UpdateDetailsWithOneParaDelegate(AddressOf UpdateText), args)
            Else
                Dim intCntFileNum As Integer = 0
                intCntFileNum = CLng(lpObjCntFileNum)
                loadingVideoLabel.Text = "Copying Files ... " + CStr(intCntFileNum) + " of " + CStr(ttlNumOfFiles)
                ' A zero total would divide by zero, so the bar is left alone once the label is
                ' set.
                If ttlNumOfFiles = 0 Then Exit Sub
                ' Width scales to 334 pixels: 3 of 10 files gives 100.2, which rounds to 100.
                progressBarImage.Size = New System.Drawing.Size(CInt(intCntFileNum / ttlNumOfFiles * 334), 46)
            End If
        Catch ex As Exception
            Console.WriteLine("Error occurs while updating the file number progress." + ex.ToString)
        End Try
    End Sub
    Public Sub UpdateText(ByVal lpObjCntFileNum As Object, ByVal lpObjTtlNumOfFiles As Object, ByVal lpObjTtlFileSize As Object)
        Try
            If (Me.InvokeRequired = True) Then
                Dim args() = {lpObjCntFileNum, lpObjTtlNumOfFiles, lpObjTtlFileSize}
                Me.BeginInvoke(New UpdateDetailsWithThreeParaDelegate(AddressOf UpdateText), args)
            Else
                Dim intCntFileNum As Integer = 0
                Dim intTtlNumOfFiles As Integer = 0
                Dim intTtlFileSize As Long = 0

                intCntFileNum = lpObjCntFileNum
                intTtlNumOfFiles = lpObjTtlNumOfFiles
                intTtlFileSize = lpObjTtlFileSize
                loadingVideoLabel.Text = "Copying Files ... " + CStr(intCntFileNum) + " of " + CStr(intTtlNumOfFiles)
                ' Bytes to megabytes, rounded: 52,428,800 bytes gives 50.
                ttlFileLengthInMb = Math.Round(intTtlFileSize / 1024 / 1024)
            End If
        Catch ex As Exception
            Console.WriteLine("Error occurs while updating display details." + vbCrLf + ex.ToString)
        End Try
    End Sub
    Public Sub UpdateFileLengthDone(ByVal intDataDone As Long)

        Try
            ' The Double quotient is rounded back into the Long field, so 2 MB done plus 1.6 MB
            ' becomes 4.
            ttlFileLengthDoneInMb += intDataDone / 1024 / 1024
            ' Capping keeps the bar within 334 pixels and the title at most 100%.
            If ttlFileLengthDoneInMb > ttlFileLengthInMb Then ttlFileLengthDoneInMb = ttlFileLengthInMb

            ' With no total set, 0/0 makes CInt fail, and the Catch only logs it.
            progressBarImage.Size = New System.Drawing.Size(CInt(ttlFileLengthDoneInMb / ttlFileLengthInMb * 334), 46)
            fileLengthLabel.Text = ttlFileLengthDoneInMb.ToString("F") + " MB / " + ttlFileLengthInMb.ToString("F") + " MB -- " + (Convert.ToInt64(GetDiskSpace) / 1024 / 1024 / 1024).ToString("F") + "GB disk space remaining"
            Me.Text = " Importing - " + CInt(ttlFileLengthDoneInMb / ttlFileLengthInMb * 100).ToString + "% Complete"
            ' This overload has no InvokeRequired check, so it must be called on the UI thread;
            ' Refresh repaints at once.
            Me.Refresh()
        Catch ex As Exception
            Console.WriteLine(ex.ToString + " @ UpdateFileLengthDone(ByVal additionalLength As Long)")
        End Try

    End Sub
    ''' <summary>
    ''' Same accumulation as the Long overload, but marshalled to the UI thread, and it takes free
    ''' space from the caller instead of querying it.
    ''' </summary>
    Public Sub UpdateFileLengthDone(ByVal lpObjDataDone As Object, ByVal lpObjEmptySpace As Object)
        Try
            If (Me.InvokeRequired = True) Then
                Dim args() = {lpObjDataDone, lpObjEmptySpace}
                Me.BeginInvoke(New UpdateDetailsWithTwoParaDelegate(AddressOf UpdateFileLengthDone), args)
            Else
                Dim intDataDone As Long = 0
                Dim intEmptySpace As Long = 0
                intDataDone = lpObjDataDone
                intEmptySpace = lpObjEmptySpace
                ttlFileLengthDoneInMb += intDataDone / 1024 / 1024
                If ttlFileLengthDoneInMb > ttlFileLengthInMb Then ttlFileLengthDoneInMb = ttlFileLengthInMb

                progressBarImage.Size = New System.Drawing.Size(CInt(ttlFileLengthDoneInMb / ttlFileLengthInMb * 334), 46)
                fileLengthLabel.Text = ttlFileLengthDoneInMb.ToString("F") + " MB / " + ttlFileLengthInMb.ToString("F") + " MB -- " + (intEmptySpace / 1024 / 1024 / 1024).ToString("F") + "GB disk space remaining"
                Me.Text = " Importing - " + CInt(ttlFileLengthDoneInMb / ttlFileLengthInMb * 100).ToString + "% Complete"
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString + " @ UpdateFileLengthDone(ByVal additionalLength As Long)")
        End Try

    End Sub

    ''' <summary>
    ''' Queries free space on the calling thread, then passes it to the Object overload so the label
    ''' update is marshalled.
    ''' </summary>
    Public Sub UpdateDiskSpaceRemaining()
        Dim intEmptySpace As Long = 0
        Try
            intEmptySpace = Convert.ToInt64(GetDiskSpace)
            UpdateDiskSpaceRemaining(intEmptySpace)
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub
    Public Sub UpdateDiskSpaceRemaining(ByVal lpObjEmptySpace As Object)
        Try
            If (Me.InvokeRequired = True) Then
                Dim args() = {lpObjEmptySpace}
                Me.BeginInvoke(New UpdateDetailsWithOneParaDelegate(AddressOf UpdateDiskSpaceRemaining), args)
            Else
                Dim intEmptySpace As Long = 0
                intEmptySpace = lpObjEmptySpace
                fileLengthLabel.Text = (intEmptySpace / 1024 / 1024 / 1024).ToString("F") + "GB disk space remaining"
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub
    'ref: http://www.codeproject.com/dotnet/wmi.asp
    'WMI: Win32_LogicalDisk
    Private Shared stopGettingDiskInfo As Boolean = False
    ''' <summary>
    ''' Returns free bytes, or 0 when a lookup fails, because the outer Catch swallows the error and
    ''' the function's default value is returned.
    ''' </summary>
    Public Function GetDiskSpace() As ULong
        Try
            If LibraryMain.isLocalManager Then
                ' Once a not-found error sets this shared flag, WMI is skipped for every instance
                ' for the rest of the process.
                If stopGettingDiskInfo Then Return 0
                ' The first two characters of DataPath, such as a drive letter and colon, name the
                ' Win32_LogicalDisk to read.
                Using disk As New System.Management.ManagementObject("win32_logicaldisk.deviceid=""" + LibraryMain.DataPath.Substring(0, 2) + """")
                Try
                    disk.Get()
                Catch ex As System.Management.ManagementException
                    If ex.Message.Trim.ToLower = "not found" Then stopGettingDiskInfo = True
                    Return 0
                End Try
                Return disk("FreeSpace")
                End Using
            Else
                ' Otherwise the free space arrives as text; null or empty text yields 0, and
                ' unparsable text falls to the outer Catch.
                Dim syncsocket As New SyncSocket
                Dim strSpace As String = syncsocket.StartConnection20
                Dim result As ULong = 0
                If String.IsNullOrEmpty(strSpace) = False Then
                    result = Convert.ToUInt64(strSpace)
                End If
                Return result
            End If
        Catch ex As Exception

        End Try
    End Function
End Class

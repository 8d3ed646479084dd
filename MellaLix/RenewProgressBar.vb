' Shows a progress window for renewing or importing videos, drawing progress by resizing
' progressBarImage up to a full width of 334 pixels at a height of 46. There are two separate
' modes. In the first, the count constructor and UpdateText(current) draw progress from a file
' count. In the second, the three-argument UpdateText sets a byte total, which
' UpdateFileLengthDone then fills in chunk by chunk. Sizes are kept in megabytes, and free disk
' space from GetDiskSpace is shown in gigabytes.
Imports System.Windows.Forms

Public Class RenewProgressBar

    ''' <summary>
    ''' The total count, kept as text by the count constructor and parsed back by
    ''' UpdateText(current).
    ''' </summary>
    Private totalNum As String

    ''' <summary>
    '''  The total file length in the database
    ''' </summary>
    Private totalFileLength As Double

    ''' <summary>
    ''' The file length that has been imported.
    ''' </summary>
    Private fileLengthDone As Double

#Region "Various Constructors"
    Public Sub New(ByVal filename As String, ByVal vidId As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.loadingVideoLabel.Text = "Loading - " + filename + " ..."
        ' Only this constructor sets the wait cursor.
        Me.Cursor = Cursors.WaitCursor
    End Sub

    Public Sub New(ByVal total As Integer, ByVal current As Integer)
        MyBase.New()

        Me.InitializeComponent()

        Me.totalNum = CStr(total)
        Me.loadingVideoLabel.Text = "Renewing Videos... " + CStr(current) + " of " + Me.totalNum
    End Sub
#End Region

#Region "Various Public Methods"
    ''' <summary>
    ''' Updates the on-screen text and the progress-bar.
    ''' </summary>
    ''' <remarks>Should not be called before the Form Shows.</remarks>
    Public Sub UpdateText(ByVal current As Integer)
        Me.loadingVideoLabel.Text = "Renewing Videos ... " + CStr(current) + " of " + Me.totalNum
        ' A zero total skips the resize so there is no division by zero. For example, current 5 of
        ' total 20 gives 5 / 20 * 334 = 83.5, which the Integer conversion rounds to 84 pixels.
        If CDbl(Me.totalNum) <> 0 Then
            Me.progressBarImage.Size = New Size(CType(((current / CDbl(Me.totalNum)) * 334), Integer), 46)
        End If
        Me.Refresh()
    End Sub

    Public Sub UpdateText(ByVal currentFileNum As Integer, ByVal totalNumOfFiles As Integer, ByVal totalFileLength As Integer)
        Me.loadingVideoLabel.Text = "Renewing Videos ... " + CStr(currentFileNum) + " of " + CStr(totalNumOfFiles)
        ' Converts bytes to megabytes, so 10485760 becomes 10.0; this does not reset
        ' fileLengthDone or totalNum.
        Me.totalFileLength = totalFileLength / 1024.0 / 1024.0
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' It updates the progress bar and the percentage.
    ''' </summary>
    ''' <param name="additionalLength">The length of file to be added to FileLengthDone</param>
    Public Sub UpdateFileLengthDone(ByVal additionalLength As Long)
        Try
            'Original size is 334
            Me.fileLengthDone += (additionalLength / 1024.0 / 1024.0)

            ' Clamping keeps the bar at no more than 334 pixels and the caption at no more than
            ' 100 percent.
            If Me.fileLengthDone > Me.totalFileLength Then
                Me.fileLengthDone = Me.totalFileLength
            End If

            ' For example, 25 MB done of 100 MB gives 83.5, rounded to 84 pixels, and 25 percent
            ' in the caption. With a zero total, the division gives NaN or Infinity, the Integer
            ' conversion throws, and the catch writes the error to the console.
            Me.progressBarImage.Size = New Size(CType(((Me.fileLengthDone / Me.totalFileLength) * 334), Integer), 46)
            ' 1073741824 is the number of bytes in a gigabyte, which is 1024 cubed.
            Me.fileLengthLabel.Text = Me.fileLengthDone.ToString("F") + " MB / " + Me.totalFileLength.ToString("F") _
                    + " MB -- " + (Convert.ToInt64(Me.GetDiskSpace()) / 1073741824.0).ToString("F") + "GB disk space remaining"

            Me.Text = " Importing - " & CType(((Me.fileLengthDone / Me.totalFileLength) * 100), Integer).ToString + "% Complete"
            Me.Refresh()
        Catch e As Exception
            Console.WriteLine(e.ToString + " @ UpdateFileLengthDone(ByVal additionalLength As Long)")
        End Try
    End Sub

    Public Sub UpdateDiskSpaceRemaining()
        Try
            Me.fileLengthLabel.Text = (Convert.ToInt64(Me.GetDiskSpace()) / 1073741824.0).ToString("F") + "GB disk space remaining"
            Me.fileLengthLabel.Refresh()
            Me.Refresh()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Function GetDiskSpace() As UInt64
        Try
            If (LibraryMain.isLocalManager) Then
                ' The first two characters of DataPath, such as C:, select the Win32_LogicalDisk
                ' instance whose FreeSpace is read in bytes.
                Using disk As New Management.ManagementObject("win32_logicaldisk.deviceid=""" & LibraryMain.DataPath.Substring(0, 2) & """")
                    disk.Get()
                    Return CULng(disk("FreeSpace"))
                End Using
            Else
                Dim sc As New SyncSocket
                ' In this branch the free space is the SyncSocket call's result converted to
                ' UInt64.
                Return Convert.ToUInt64(sc.StartConnection20())
            End If
        Catch ex As Exception
        End Try
        ' Any exception in either branch is swallowed, so callers see 0 free bytes on failure.
        Return 0UL
    End Function
#End Region

#Region "Event Handling Methods"

    ''' <summary>
    ''' Clicks on the background bar do nothing.
    ''' </summary>
    Private Sub backgroundProgressBar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles backgroundProgressBar.Click

    End Sub

#End Region

End Class

' Shows a download progress form and streams a file from a URL to disk. Callers set the item total
' through a constructor, then feed progress through UpdateText, UpdateTextSchoolBag or
' UpdateFileLength, or call DownloadVideo to fetch one file. DownloadVideo and the one-second
' TimerFired handler share the byte counters, the current episode index and the fractional
' progress. The cancel button signals the download loop through continueDownload, and
' Application.DoEvents in that loop lets the click get through. The progress image is sized
' against a full width of 334 pixels.
Imports System.Timers
Imports System.Net
Imports Microsoft.Win32
Imports System.IO

Public Class VideoDownloadProgressBar

    ''' <summary>
    ''' Declared as String but given integers; the comparisons and divisions below rely on Visual
    ''' Basic converting it back to a number.
    ''' </summary>
    Dim totalNum As String
    Public isCancelled As Boolean = False

    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(ByVal filename As String, ByVal vidId As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        loadingVideoLabel.Text = filename & " ..."
        ' A single named file counts as one item, so the bar arithmetic divides by 1.
        totalNum = 1
    End Sub

    Public Sub New(ByVal total As Integer, ByVal current As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        totalNum = total
        loadingVideoLabel.Text = "Downloading  ...1/" & totalNum

    End Sub

    ''' <summary>
    ''' Ignores counts past the total. Otherwise the bar width is the item fraction of 334, so item
    ''' 2 of 4 gives 167 pixels.
    ''' </summary>
    Public Sub UpdateText(ByVal current As Integer)
        If current > totalNum Then
            Exit Sub
        End If

        loadingVideoLabel.Text = "Downloading Lesson Files ..." & current & "/" & totalNum
        If (totalNum <> 0) Then
            progressBarImage.Size = New Drawing.Size(current / totalNum * 334, 46)

        End If
        Me.Refresh()
    End Sub
    Dim currentEpisodeIndex As Integer
    ''' <summary>
    ''' Sets only the label and the episode index. TimerFired reads that index to offset the bar, so
    ''' this should be called before each DownloadVideo. A zero total or index is raised to 1 to
    ''' avoid dividing by zero.
    ''' </summary>
    Public Sub UpdateTextSchoolBag(ByVal current As Integer)
        If current > totalNum Then
            Exit Sub
        End If
        If totalNum = 0 Then totalNum = 1
        If current = 0 Then current = 1
        loadingVideoLabel.Text = "Downloading To School Bag ... " & current & "/" & totalNum
        Me.Refresh()
        currentEpisodeIndex = current
    End Sub
    Private Sub DownloadProgress_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Size = New Size(358, 182)
        Me.Refresh()
        Me.BringToFront()
        Me.Focus()
        Me.TopMost = True
    End Sub
    ''' <summary>
    ''' Takes an absolute pixel width and keeps the current height.
    ''' </summary>
    Public Sub UpdateProgressBarImage(ByVal value As Integer)

        progressBarImage.Size = New Drawing.Size(value, progressBarImage.Size.Height)

    End Sub
    ''' <summary>
    ''' Clamps the read amount to the file length and raises zeros to 1, so the percentage never
    ''' exceeds 100 or divides by zero. For example, 512 of 2048 KB sets the title to 25% Complete.
    ''' </summary>
    Public Sub UpdateFileLength(ByVal value As Integer, ByVal filelength As Integer)

        If (value >= filelength) Then
            value = filelength
        End If

        If value = 0 Then
            value = 1
        End If
        If filelength = 0 Then
            filelength = 1
        End If

        fileLengthLabel.Text = value & "KB" & " / " & filelength & "KB"
        Me.Text = " Loading - " & CInt(value / filelength * 100).ToString & "% Complete"

    End Sub
    Dim continueDownload As Boolean
    ''' <summary>
    ''' Sets the flag that DownloadVideo checks after each chunk it writes. The download stops at
    ''' the next chunk, not immediately.
    ''' </summary>
    Private Sub cancelDownloadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelDownloadButton.Click
        isCancelled = True
        continueDownload = False

    End Sub
    Dim lastBytesRead As Integer
    Dim totalBytesRead As Integer
    Dim secondsPassed As Integer
    Dim retryCount As Integer
    Dim lastTransferRate As Integer
    Dim length As Integer

    ''' <summary>
    ''' The fraction of the current file already written, from 0 to 1, which TimerFired turns into
    ''' bar width.
    ''' </summary>
    Private currentDownloadEpisodeProgress As Double
    ''' <summary>
    ''' Returns False if the request cannot be created, the file cannot be created, the length is
    ''' unknown, the read fails, or the user cancels.
    ''' It throws if the server gives no response.
    ''' </summary>
    Public Function DownloadVideo(ByVal URL As String, ByVal saveLocation As String) As Boolean

        continueDownload = True
        Dim wr As HttpWebRequest
        Dim webProxy As System.Net.WebProxy
        Dim webResponse As WebResponse
        Dim objRegKey As Microsoft.Win32.RegistryKey
        Dim useProxy As String
        Dim useLibraryProxy As String
        Dim proxyAddress As String
        '---data structure for reading from server---
        Dim numBytesRead As Integer
        Dim readBuffer() As Byte

        Dim filename As String
        Dim file As FileStream
        Dim stream As Stream

        '---split the URL and get the file name to save---
        Dim numSplitItems As Integer
        Dim userName As String
        Dim password As String
        Dim domainName As String

        Dim timer As System.Timers.Timer

        ' SynchronizingObject makes Elapsed run on this form's thread, so TimerFired can touch the
        ' controls directly.
        timer = New System.Timers.Timer(1000)
        timer.SynchronizingObject = Me
        AddHandler timer.Elapsed, AddressOf TimerFired

        Me.Show()

        Try
            numSplitItems = Split(URL, "/").Length
            ' Takes the last path segment of the URL and drops any query, so a/b/c.mp4?x=1 yields
            ' c.mp4.
            filename = Split(Split(URL, "/").GetValue(numSplitItems - 1), "?").GetValue(0)

        Catch ex As Exception

            MsgBox("ElvaRia Player encountered a problem while creating a downloading a podcast. " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Player")


        End Try
        '---create memory to hold the downloaded file---
        readBuffer = New Byte(256) {}
        '---Initialize the web request object
        Try
            wr = WebRequest.Create(URL)
            wr.Timeout = 10000

        Catch ex As Exception
            MsgBox("ElvaRia Player encountered a problem while creating a web request. " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Player")
            Return False
        End Try

        '---its possible that a proxy is needed to access the web---
        webProxy = New System.Net.WebProxy()

        Try

            ' Reads the current user's system proxy settings. Any failure, such as a missing key,
            ' is swallowed and leaves the proxy values unset.
            objRegKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Microsoft\\windows\\CurrentVersion\\Internet Settings")
            useProxy = CStr(objRegKey.GetValue("ProxyEnable"))

            If useProxy = 1 Then
                proxyAddress = CStr(objRegKey.GetValue("ProxyServer"))
            End If
        Catch ex As Exception

        End Try

        Try
            objRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia\\ElvaRia Library")
            useLibraryProxy = CStr(objRegKey.GetValue("useProxyServer"))
            If useLibraryProxy = 1 Then
                proxyAddress = CStr(objRegKey.GetValue("proxyAddress") & ":" & objRegKey.GetValue("proxyPort"))
                userName = CStr(objRegKey.GetValue("proxyUserName"))
                password = CStr(objRegKey.GetValue("proxyPassword"))

                If userName.Split("\").Length = 2 Then
                    domainName = userName.Split("\").GetValue(0)
                    userName = userName.Split("\").GetValue(1)
                End If
            End If
        Catch ex As Exception

        End Try

        Try

            ' The second argument bypasses the proxy for local addresses. The proxy is attached
            ' only when either registry flag is 1, and library credentials are added only for the
            ' library setting.
            webProxy = New WebProxy(proxyAddress, True)
            If useProxy = 1 Or useLibraryProxy = 1 Then
                If useLibraryProxy = 1 Then

                    If domainName Is Nothing Then
                        webProxy.Credentials = _
                          New NetworkCredential(userName.Trim(), password.Trim())
                    Else
                        webProxy.Credentials = New NetworkCredential(userName.Trim(), password.Trim(), domainName.Trim())
                    End If

                End If

                wr.Proxy = webProxy
            Else


                objRegKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Microsoft\\windows\\CurrentVersion\\Internet Settings")
                proxyAddress = CStr(objRegKey.GetValue("AutoConfigURL"))

            End If
        Catch ex As Exception

        End Try

        Try
            '---send the request to the server and retrieve the response---
            webResponse = wr.GetResponse()
        Catch ex As Exception

            MsgBox("ElvaRia Player encountered a problem while waiting for a response from the server. " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Player")
            ' Unlike the other failures, this one throws instead of returning False, so callers
            ' must catch it.
            Throw New Exception
        End Try

        '---create the file---
        Try
            file = New FileStream(saveLocation, FileMode.Create)


            '---get a reference to the stream object---
            stream = webResponse.GetResponseStream()
        Catch ex As Exception

            MsgBox("ElvaRia Player encountered a problem while waiting for a response from the server. " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Player")
            If file IsNot Nothing Then file.Close()
            webResponse.Close()
            Return False
        End Try

        '---loop through the buffer until the buffer is empty---
        lastBytesRead = 0
        totalBytesRead = 0

        Try
            ' A negative ContentLength means the server sent no length. The method returns False
            ' because the progress fraction needs a divisor.
            If Convert.ToInt32(webResponse.ContentLength) < 0 Then
                file.Close()
                webResponse.Close()
                If continueDownload = False Then
                    continueDownload = True
                End If
                Return (False)

            Else

                length = CInt(webResponse.ContentLength)

            End If

        Catch ex As Exception


            MsgBox("ElvaRia Player encountered a problem while waiting for a response from the server. " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Player")
        End Try

        Try

            secondsPassed = 0
            lastTransferRate = 0
            timer.Enabled = True

            Do

                ' Pumps the message queue so the cancel click and repaints are handled during this
                ' blocking loop.
                Application.DoEvents()
                numBytesRead = stream.Read(readBuffer, 0, 256)
                file.Write(readBuffer, 0, numBytesRead)
                ' Computed before adding the new chunk, so the fraction lags one read behind. The
                ' loop ends when Read returns 0 at the end of the stream.
                currentDownloadEpisodeProgress = totalBytesRead / Convert.ToInt32(length)
                totalBytesRead += numBytesRead

                If continueDownload = False Then

                    file.Close()
                    retryCount = 0
                    Try
                        wr.Abort()

                    Catch
                        'Throw away
                    End Try
                    ' A cancelled download deletes the partial file. The flag is reset so the
                    ' form's state is ready for another call.
                    System.IO.File.Delete(saveLocation)
                    continueDownload = True

                    timer.Enabled = False
                    Return (False)

                End If
            Loop While numBytesRead <> 0

        Catch ex As Exception

            MsgBox("ElvaRia Player encountered a problem while waiting for a response from the server. " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Player")
            timer.Enabled = False
            Return False
        Finally

            ' Runs on every exit from the Try, including the early Returns, so the file and
            ' response are always closed.
            file.Close()
            webResponse.Close()

        End Try

        timer.Enabled = False
        Try
            file.Close()
        Catch ex As Exception

            MsgBox("ElvaRia Player encountered a problem while waiting for a response from the server. " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Player")
        End Try

        Return (True)
    End Function
    Private Sub TimerFired(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

        ' Adds the kilobytes read in the last second, rounded into the Integer total. The label
        ' shows the average since the start; for example, 2048 bytes in the first tick gives 2.0
        ' KB/s.
        lastTransferRate += Format((totalBytesRead - lastBytesRead) / 1024, "0.0")
        secondsPassed += 1
        lastBytesRead = totalBytesRead
        fileLengthLabel.Text = Format(lastTransferRate / secondsPassed, "0.0") & " KB/s"

        If currentEpisodeIndex = 0 Then
            currentEpisodeIndex = 1
        End If

        Try
            Dim backgroundProgressBarPosition As Integer
            ' Earlier episodes fill a fixed part of the bar, and the current file's fraction fills
            ' its own share. For episode 2 of 4 at half progress, that is 84 + 42 = 126 pixels.
            backgroundProgressBarPosition = CInt((currentEpisodeIndex - 1) / totalNum * 334)
            progressBarImage.Size = New Drawing.Size(CInt(1 * currentDownloadEpisodeProgress / totalNum * 334) + backgroundProgressBarPosition, 46)
        Catch ex As Exception
            Trace.WriteLine(ex.Message & ex.StackTrace)
        End Try

        Application.DoEvents()
    End Sub

    Private Sub loadingVideoLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles loadingVideoLabel.Click

    End Sub
End Class

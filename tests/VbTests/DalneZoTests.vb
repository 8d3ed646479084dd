Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports DalneZo
Imports ElvaRia.Components.Packages
Imports Xunit

Public Class DalneZoTests

    Private Const Episode As String = "episode audio"

    ''' <summary>
    ''' Serves /feed.xml (one mp3 episode and one pdf item) and /ep1.mp3 on a loopback port.
    ''' </summary>
    Private Shared Function ServeFeed(ByRef baseUrl As String) As HttpListener
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        baseUrl = String.Format("http://127.0.0.1:{0}/", port)
        Dim feed As String = String.Format("<rss version=""2.0""><channel><title>Science Hour</title><link>{0}</link><description>Weekly</description>" &
            "<item><title>Episode One</title><enclosure url=""{0}ep1.mp3"" length=""{1}"" type=""audio/mpeg""/></item>" &
            "<item><title>Slides</title><enclosure url=""{0}slides.pdf"" length=""3"" type=""application/pdf""/></item></channel></rss>", baseUrl, Episode.Length)
        Dim listener As New HttpListener()
        listener.Prefixes.Add(baseUrl)
        listener.Start()
        Dim server As New Thread(
            Sub()
                Try
                    While listener.IsListening
                        Dim context As HttpListenerContext = listener.GetContext()
                        Dim body As Byte() = Encoding.UTF8.GetBytes(If(context.Request.Url.AbsolutePath = "/feed.xml", feed, Episode))
                        context.Response.ContentLength64 = body.Length
                        context.Response.OutputStream.Write(body, 0, body.Length)
                        context.Response.Close()
                    End While
                Catch
                End Try
            End Sub)
        server.IsBackground = True
        server.Start()
        Return listener
    End Function

    Private Shared Function Control(Of T)(ByVal form As Object, ByVal name As String) As T
        Return CType(form.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), T)
    End Function

    Private Shared Sub Run(ByVal form As Object, ByVal name As String, ParamArray args As Object())
        form.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, args)
    End Sub

    <Fact>
    Public Sub FeedIsSubscribedItsMp3EpisodesListedAndOneDownloaded()
        Dim baseUrl As String = Nothing
        Dim root As String = Path.Combine(Path.GetTempPath(), "DalneZoTests" & Guid.NewGuid().ToString("N"))
        Dim cacheDir As String = Path.Combine(root, "cache")
        Directory.CreateDirectory(cacheDir)
        ' The lists PodCast_Load would create.
        File.WriteAllText(cacheDir & "\Channels.xml", "<Channels />")
        File.WriteAllText(cacheDir & "\Downloadedepisodes.xml", "<downloadedEpisodesList />")

        Using listener As HttpListener = ServeFeed(baseUrl), form As New PodCastForm(root, Path.Combine(root, "CVDB.mdb"), cacheDir)
            Dim feedUrl As String = baseUrl & "feed.xml"
            Control(Of TextBox)(form, "txtFeedUrl").Text = feedUrl
            Run(form, "addFeed_Click", Nothing, EventArgs.Empty)

            Dim channelView As ListView = Control(Of ListView)(form, "channelView")
            Assert.Equal("Science Hour", channelView.Items(0).Text)
            Assert.Equal(feedUrl, channelView.Items(0).SubItems(1).Text)
            Assert.Contains(feedUrl, File.ReadAllText(cacheDir & "\Channels.xml"))

            ' Selecting the channel lists its mp3 episodes only (selection needs the list's window).
            Assert.NotEqual(IntPtr.Zero, channelView.Handle)
            channelView.Items(0).Selected = True
            Run(form, "refreshEpisodeView2")
            Dim episodeView As ListView = Control(Of ListView)(form, "episodeView")
            Assert.NotEqual(IntPtr.Zero, episodeView.Handle)
            Assert.Equal(1, episodeView.Items.Count)
            Dim episodeItem As ListViewItem = episodeView.Items(0)
            Assert.Equal("Episode One", episodeItem.Text)
            Assert.Equal(baseUrl & "ep1.mp3", episodeItem.SubItems(2).Text)

            ' Download queues it; the queue's worker saves it under the MD5 of its link.
            episodeItem.Selected = True
            Run(form, "download_Click", Nothing, EventArgs.Empty)
            Assert.Equal(1, Control(Of ListView)(form, "queueView").Items.Count)
            Run(form, "downloadPodCast", episodeItem)
            Assert.Equal("Downloaded", episodeItem.SubItems(4).Text)
            Assert.Equal(Episode, File.ReadAllText(cacheDir & "\" & Encryption.MD5Encrypt(baseUrl & "ep1.mp3") & ".mp3"))
            listener.Stop()
        End Using
        Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub EpisodeDownloadedOnItsThirdAttemptIsRecordedAsDownloaded()
        Dim baseUrl As String = Nothing
        Dim root As String = Path.Combine(Path.GetTempPath(), "DalneZoTests" & Guid.NewGuid().ToString("N"))
        Dim cacheDir As String = Path.Combine(root, "cache")
        Directory.CreateDirectory(cacheDir)
        File.WriteAllText(cacheDir & "\Channels.xml", "<Channels />")
        File.WriteAllText(cacheDir & "\Downloadedepisodes.xml", "<downloadedEpisodesList />")

        Using listener As HttpListener = ServeFeed(baseUrl), form As New PodCastForm(root, Path.Combine(root, "CVDB.mdb"), cacheDir)
            Control(Of TextBox)(form, "txtFeedUrl").Text = baseUrl & "feed.xml"
            Run(form, "addFeed_Click", Nothing, EventArgs.Empty)
            Dim channelView As ListView = Control(Of ListView)(form, "channelView")
            Assert.NotEqual(IntPtr.Zero, channelView.Handle)
            channelView.Items(0).Selected = True
            Run(form, "refreshEpisodeView2")
            Dim episodeView As ListView = Control(Of ListView)(form, "episodeView")
            Assert.NotEqual(IntPtr.Zero, episodeView.Handle)
            episodeView.Items(0).Selected = True
            Run(form, "download_Click", Nothing, EventArgs.Empty)

            ' Two attempts at this episode have failed; the queue's worker makes the third.
            form.GetType().GetField("retryCount", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, 2)
            Assert.NotEqual(IntPtr.Zero, form.Handle)
            Dim worker As New Thread(Sub() Run(form, "downloadQueue"))
            worker.IsBackground = True
            worker.Start()
            Dim listFile As String = cacheDir & "\Downloadedepisodes.xml"
            Dim deadline As Date = Date.Now.AddSeconds(15)
            While Not File.ReadAllText(listFile).Contains(baseUrl & "ep1.mp3") AndAlso Date.Now < deadline
                Application.DoEvents()
                Thread.Sleep(20)
            End While
            ' The worker ends at its next wait; what it left for the form's thread runs before the form goes.
            worker.Interrupt()
            While worker.IsAlive AndAlso Date.Now < deadline.AddSeconds(5)
                Application.DoEvents()
                Thread.Sleep(20)
            End While
            Application.DoEvents()

            Assert.Equal(0, Control(Of ListView)(form, "queueView").Items.Count)
            Assert.Contains(baseUrl & "ep1.mp3", File.ReadAllText(listFile))
            listener.Stop()
        End Using
        Directory.Delete(root, True)
    End Sub

End Class

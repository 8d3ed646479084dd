Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports ElvaRia.Exchange.Client.Component
Imports ElvaRia.Exchange.Client.Component.Models
Imports ElvaRiaExchangeServer
Imports Xunit

''' <summary>
''' CyveTix against the loopback exchange stand-in: sign-in, master lists, contribution.
''' </summary>
Public Class CyveTixTests

    Private Shared ReadOnly Server As ExchangeServer = StartServer()

    Private Shared Function StartServer() As ExchangeServer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim url = String.Format("http://localhost:{0}/", CType(probe.LocalEndpoint, IPEndPoint).Port)
        probe.Stop()
        Dim stand As New ExchangeServer(url)
        stand.AddAccount("teacher", "secret")
        stand.Categories.AddRange({New NewHomeCategory With {.Id = 1, .Name = "Science"}, New NewHomeCategory With {.Id = 2, .ParentId = 1, .Name = "Biology"}})
        stand.Channels.Add(New MediaChannel With {.Id = 10, .Name = "ABC"})
        stand.Ratings.Add(New VideoRating With {.Id = 20, .Name = "General", .Code = "G"})
        stand.Start()
        Dim client = ExchangeServiceProvider.Instance
        client.AuthorizationManager.ServiceUrl = url
        client.ExchangeVideoManager.ServiceUrl = url & "api/"
        client.AuthorizationManager.UserName = "teacher"
        client.AuthorizationManager.Password = "secret"
        client.AuthorizationManager.ObtainAuthorizationTokenByPassword()
        Return stand
    End Function

    Private Shared Function Member(Of T)(ByVal target As Object, ByVal name As String) As T
        Return CType(target.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target), T)
    End Function

    ''' <summary>
    ''' Runs action while message boxes it opens are answered; returns their texts.
    ''' </summary>
    Friend Shared Function AnsweringDialogs(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
                                           texts.Add(String.Join(" ", box.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(box))))
                                           box.Close()
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return texts
    End Function

    ''' <summary>
    ''' The main window as it stands once the proxy check passed and the online lists are loaded.
    ''' </summary>
    Private Shared Function MainWindowWithLists() As CyveTix.MainForm
        Dim main As New CyveTix.MainForm()
        GetType(CyveTix.MainForm).GetMethod("InitialiseOnlineResources", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main, Nothing)
        Dim until = Date.Now.AddSeconds(10)
        While (main.MasterExchangeCategories.Count < 2 OrElse main.MasterBroadcastChannels.Count < 1 OrElse main.MasterVideoRatings.Count < 1) AndAlso Date.Now < until
            Threading.Thread.Sleep(50)
        End While
        Return main
    End Function

    Private Shared Function DetailsOf(ByVal main As CyveTix.MainForm) As CyveTix.UploadVideoDetails
        Dim video As New CyveTix.LibraryVideo With {.VideoId = 7, .Title = "Cells", .Description = "How cells divide.", .TrackingCode = "TC7", .TotalFileSize = 3145728, .Duration = 200000}
        Dim details As New CyveTix.UploadVideoDetails(video, main)
        details.Show()
        Return details
    End Function

    <Fact>
    Public Sub MasterListsFromServerFillTheDetailsForm()
        Using details = DetailsOf(MainWindowWithLists())
            Dim categories = Member(Of CheckedListBox)(details, "lstCategory").Items.Cast(Of NewHomeCategory).Select(Function(c) c.Name)
            Assert.Equal({"Science", "Science - Biology"}, categories.ToArray())
            Assert.Equal("ABC", CType(Member(Of ComboBox)(details, "cmbChannel").Items(1), MediaChannel).Name)
            Assert.Equal("General (G)", CType(Member(Of ComboBox)(details, "cmbRating").Items(1), CyveTix.MasterRatingItem).DisplayName)
        End Using
    End Sub

    <Fact>
    Public Sub ContributionWithEnteredDetailsReachesTheServer()
        Using details = DetailsOf(MainWindowWithLists())
            Member(Of TextBox)(details, "txtVideoTitle").Text = "Cell division"
            Member(Of CheckedListBox)(details, "lstCategory").SetItemChecked(1, True)
            Member(Of ComboBox)(details, "cmbRating").SelectedIndex = 1
            Member(Of ComboBox)(details, "cmbChannel").SelectedIndex = 1
            Member(Of CheckBox)(details, "chkTvBroadcast").Checked = False
            Member(Of TextBox)(details, "txtSeries").Text = "Life Up Close"
            Dim messages = AnsweringDialogs(Sub() Member(Of Button)(details, "btnOk").PerformClick())

            Dim sent = Server.Videos.Single(Function(v) v.Name = "Cell division")
            Assert.Equal({"How cells divide.", "TC7"}, {sent.Description, sent.TrackingCode})
            Assert.Equal(New ULong() {2UL}, sent.Categories.ToArray())
            Assert.Equal(20UL, sent.Rating)
            Assert.Equal(200000UL, sent.Duration)
            Assert.Equal(3145728UL, sent.Metadata.FileSize)
            Assert.Null(sent.Channel)
            Assert.Equal(Server.Series.Single(Function(s) s.Name = "Life Up Close").Id, sent.Series.Value)
            Assert.Contains(messages, Function(m) m.Contains("successfully been submitted"))
        End Using
    End Sub

    <Fact>
    Public Sub SubmitWithoutDescriptionIsRefusedByTheForm()
        Using details = DetailsOf(MainWindowWithLists())
            Member(Of TextBox)(details, "txtVideoTitle").Text = "No description"
            Member(Of TextBox)(details, "txtDescription").Text = ""
            Dim messages = AnsweringDialogs(Sub() Member(Of Button)(details, "btnOk").PerformClick())
            Assert.Contains(messages, Function(m) m.Contains("describe the content"))
            Assert.DoesNotContain(Server.Videos, Function(v) v.Name = "No description")
        End Using
    End Sub

    <Fact>
    Public Sub ContributingWithoutTheLibraryDatabaseSaysTheVideoHasNoSizeOrDuration()
        Dim main As New CyveTix.MainForm()
        GetType(CyveTix.MainForm).GetField("_dbPath", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, IO.Path.Combine(IO.Path.GetTempPath(), "no-such-CVDB.mdb"))
        Dim list = Member(Of ListView)(main, "localVideoListView")
        list.Items.Add("").Tag = New CyveTix.LibraryVideo With {.VideoId = 9, .Title = "Atoms", .TrackingCode = "TC9"}
        Dim handle = list.Handle
        list.Items(0).Selected = True
        Dim messages = AnsweringDialogs(Sub() GetType(CyveTix.MainForm).GetMethod("localVideoListView_DoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main, {list, EventArgs.Empty}))
        Assert.Contains(messages, Function(m) m.Contains("zero video duration"))
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefusedWithTheServersReason()
        Dim auth As New AuthorizationManager With {.ServiceUrl = ExchangeServiceProvider.Instance.AuthorizationManager.ServiceUrl, .UserName = "teacher", .Password = "wrong"}
        Dim response = auth.ObtainAuthorizationTokenByPassword()
        Assert.Equal("invalid_grant", response.error)
        Assert.Equal(String.Empty, auth.GetAccessToken())
    End Sub

    <Fact>
    Public Sub BrowserSignInHandsTheAuthorizationCodeOn()
        Dim client = ExchangeServiceProvider.Instance.AuthorizationManager
        Using form As New CyveTix.OnlineLoginForm()
            GetType(CyveTix.OnlineLoginForm).GetMethod("ProcessAuthorizationResponse", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {"http://localhost/oauth/callback?code=c0de%2B1&id_token=x"})
            Assert.Equal("c0de+1", client.AuthorizationCode)
            Assert.Equal(DialogResult.OK, form.DialogResult)
        End Using
        client.AuthorizationCode = Nothing
    End Sub

End Class

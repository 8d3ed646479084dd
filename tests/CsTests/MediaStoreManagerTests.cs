using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using ElvaRia.Components.CommonFolder;
using ElvaRia.Components.CommonFolder.Controllers;
using ElvaRia.Components.Configuration;
using ElvaRia.MediaStore.Components.DownloadManager;
using ElvaRia.MediaStore.Manager;
using ElvaRia.MediaStore.Manager.Helpers;
using ElvaRia.MediaStore.Manager.StoreService;
using ElvaRia.MediaStoreServer;
using FenviNor;
using Xunit;

namespace CsTests
{
    // The Media Store Manager's jobs against a loopback store: file downloads honour "seek", SOAP calls get the user given.
    public class MediaStoreManagerTests : IDisposable
    {
        private static readonly byte[] Video = Enumerable.Range(0, 300000).Select(i => (byte)(i * 7)).ToArray();
        private readonly HttpListener store = new HttpListener();
        private readonly string prefix;
        private string soapUser;
        private long lastSeek = -1;

        public MediaStoreManagerTests()
        {
            prefix = FreePrefix();
            store.Prefixes.Add(prefix);
            store.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        private void Serve()
        {
            while (store.IsListening)
            {
                HttpListenerContext context;
                try { context = store.GetContext(); } catch (Exception) { return; }
                byte[] body = new byte[0];
                if (context.Request.HttpMethod == "POST")
                {
                    context.Response.ContentType = "text/xml; charset=utf-8";
                    body = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>" +
                        "<ValidateUserResponse xmlns=\"http://storeservices.elvaria.com.au\"><ValidateUserResult>" + soapUser + "</ValidateUserResult></ValidateUserResponse></soap:Body></soap:Envelope>");
                }
                else if (context.Request.QueryString["seek"] != null)
                {
                    lastSeek = long.Parse(context.Request.QueryString["seek"]);
                    body = Video.Skip((int)lastSeek).ToArray();
                }
                context.Response.ContentLength64 = body.Length;
                context.Response.OutputStream.Write(body, 0, body.Length);
                context.Response.Close();
            }
        }

        public void Dispose()
        {
            store.Close();
        }

        private static string FreePrefix()
        {
            TcpListener free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            string freePrefix = "http://127.0.0.1:" + ((IPEndPoint)free.LocalEndpoint).Port + "/";
            free.Stop();
            return freePrefix;
        }

        // Starts the download and waits for its end: complete, or failed with the reason.
        private static void Download(DownloadItem item, Action start)
        {
            DownloadItemStateChangedEventArgs end = null;
            ManualResetEvent ended = new ManualResetEvent(false);
            item.StateChanged += (sender, e) =>
            {
                if (end == null && (e.State == DownloadItemState.DownloadComplete || e.State == DownloadItemState.Failed))
                {
                    end = e;
                    ended.Set();
                }
            };
            start();
            Assert.True(ended.WaitOne(20000));
            Assert.Null(end.Error);
            Assert.Equal(DownloadItemState.DownloadComplete, end.State);
        }

        [Fact]
        public void DownloadEngineFetchesTheVideoFromTheStore()
        {
            DownloadItem item = new DownloadItem(prefix + "download/asset") { Id = "T1", AssetId = "A1" };
            Download(item, item.BeginDownload);

            Assert.Equal(0, lastSeek);
            Assert.Equal(Video, File.ReadAllBytes(item.FilenamePath));
            item.DeleteFile();
        }

        [Fact]
        public void UnfinishedDownloadIsSavedAndResumesFromItsFileNextRun()
        {
            string partial = Path.GetTempFileName();
            File.WriteAllBytes(partial, Video.Take(100000).ToArray());
            string listPath = Path.Combine(Path.GetTempPath(), "MediaStoreManagerTests.xml");
            DownloadItem unfinished = new DownloadItem { Id = "T2", AssetId = "A2", Title = "Rivers", FilenamePath = partial };
            new XmlDownloadController(listPath).SaveDownloads(new[] { unfinished });

            DownloadItem[] restored = new XmlDownloadController(listPath).GetDownloads();
            DownloadManager manager = new DownloadManager(prefix + "download/asset");
            Download(restored[0], () => manager.AddDownload(restored));

            Assert.Equal("Rivers", restored[0].Title);
            Assert.Equal(100000 - 8192, lastSeek);
            Assert.Equal(Video, File.ReadAllBytes(partial));
            File.Delete(partial);
        }

        [Fact]
        public void UserAgentParametersAreOneJsonObject()
        {
            // As the manager builds them for the store's user agent; an empty value is left out.
            Dictionary<string, string> parameters = new Dictionary<string, string> { { "msmv", "4.1" }, { "si", "" }, { "ci", "42" } };

            Assert.Equal("{\"msmv\": \"4.1\", \"ci\": \"42\"}", StringHelper.GenerateJsonString(parameters));
        }

        [Fact]
        public void SignInRefusesAnExpiredAccount()
        {
            string serviceUrl = CConfig.MediaStore.ServiceUrl;
            soapUser = "<UserGuid>U1</UserGuid><RoleId>1</RoleId><Mode>Expired</Mode><Role>Active</Role><ChangePassword>false</ChangePassword><DateCreated>2020-01-01T00:00:00</DateCreated>";
            try
            {
                CConfig.MediaStore.ServiceUrl = prefix + "Store.asmx";
                using (frmSignIn form = new frmSignIn())
                {
                    object signedIn = typeof(frmSignIn).GetMethod("SignIn", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { "ann", "secret" });

                    Assert.False((bool)signedIn);
                    Assert.False(form.Model.SuccessfullyLoggedIn);
                    Assert.StartsWith("The username and password that you have entered is incorrect.", form.Model.Response);
                }
            }
            finally
            {
                CConfig.MediaStore.ServiceUrl = serviceUrl;
            }
        }
    
        [Fact]
        public void PaidPurchaseReachesTheShareWithItsChaptersAndResources()
        {
            string dir = Path.Combine(Path.GetTempPath(), "MediaStoreManagerTests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string chapterPath = Path.Combine(dir, "1.mp4");
            File.WriteAllBytes(chapterPath, Video);
            using (CvCrypto crypto = new CvCrypto())
            {
                crypto.EncryptFile(chapterPath);
            }
            File.WriteAllText(Path.Combine(dir, "notes.txt"), "river notes");
            string served = Path.Combine(dir, "rivers.clk");
            using (ClkPackage package = new ClkPackage { Title = "Rivers", ID = 7, LocationReference = 1, BinaryPath = dir })
            {
                package.Chapters.Add(new ClkPackage.Chapter { Title = "Intro", Path = chapterPath, Time = 12 });
                package.Resources.Add(new ClkPackage.Resource { Title = "Notes", Path = Path.Combine(dir, "notes.txt") });
                package.WriteClk(served);
            }
            string storePrefix = FreePrefix();
            string serviceUrl = CConfig.MediaStore.ServiceUrl;
            string assetGuid;
            DownloadItemStateChangedEventArgs end = null;
            try
            {
                using (MediaStoreServer server = new MediaStoreServer(storePrefix))
                {
                    User user = server.AddAccount("ann", "secret");
                    DetailedAsset asset = server.AddPackage(served, 4.95);
                    assetGuid = asset.AssetGuid;
                    server.MarkPaid(user.CustomerGuid, assetGuid);
                    server.Start();
                    CConfig.MediaStore.ServiceUrl = storePrefix + "MediaStoreService.asmx";
                    ManagerPersistentData.SetBinaryDataPath(dir);
                    MediaStoreAssetManager assetManager = new MediaStoreAssetManager(Path.Combine(dir, "Shared", MediaStoreFolder.Instance.Path));
                    BasicServiceProvider.BasicService.RemoveService(typeof(IMediaStoreAssetManager));
                    BasicServiceProvider.BasicService.RemoveService(typeof(IMediaStoreSharedManager));
                    BasicServiceProvider.BasicService.AddService(typeof(IMediaStoreAssetManager), assetManager);
                    BasicServiceProvider.BasicService.AddService(typeof(IMediaStoreSharedManager), assetManager);

                    ManualResetEvent ended = new ManualResetEvent(false);
                    DownloadManager manager = new DownloadManager(storePrefix + "download/asset");
                    manager.ItemStateChanged += (sender, e) =>
                    {
                        if (e.State == DownloadItemState.ImportComplete || e.State == DownloadItemState.Failed)
                        {
                            end = e;
                            ended.Set();
                        }
                    };
                    manager.AddDownload(storePrefix + "download/request?aid=" + assetGuid + "&pid=" + asset.PriceGuid + "&tle=Rivers&ord=PO1", user.UserGuid);
                    Assert.True(ended.WaitOne(30000));
                }
            }
            finally
            {
                CConfig.MediaStore.ServiceUrl = serviceUrl;
            }
            Assert.Null(end.Error);
            Assert.Equal(DownloadItemState.ImportComplete, end.State);

            // The catalogue MellaLix lists, beside the folder of its files, in the item's folder named for the asset
            // (where MellaLix's import looks for the asset ID): Shared\MediaStore\<asset>\<asset>.xml.
            string baseName = ShareDataImporter.GetFileName(assetGuid);
            string itemDir = Path.Combine(dir, "Shared", MediaStoreFolder.Instance.Path, baseName);
            CLK item = CLK.LoadXml(Path.Combine(itemDir, baseName + ".xml"));
            Func<string, string> file = relative => Path.Combine(itemDir, relative.Replace('\\', Path.DirectorySeparatorChar));
            Assert.Equal("Rivers", item.Title);
            Assert.Equal("Intro", Assert.Single(item.Chapters).Title);
            using (CvCrypto crypto = new CvCrypto())
            {
                crypto.DecryptFile(file(item.Chapters[0].Path)); // stored encrypted, as the share keeps chapters
            }
            Assert.Equal(Video, File.ReadAllBytes(file(item.Chapters[0].Path)));
            Assert.Equal("Notes", Assert.Single(item.Resources).Title);
            Assert.Equal("river notes", File.ReadAllText(file(item.Resources[0].Path)));
        }
    }
}

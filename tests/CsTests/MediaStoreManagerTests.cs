using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using ElvaRia.Components.Configuration;
using ElvaRia.MediaStore.Components.DownloadManager;
using ElvaRia.MediaStore.Manager;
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
            TcpListener free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            prefix = "http://127.0.0.1:" + ((IPEndPoint)free.LocalEndpoint).Port + "/";
            free.Stop();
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
    }
}

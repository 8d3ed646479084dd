// Stands in for the maker's Media Store SOAP web service (MediaStoreService) and the store's
// download page, which cannot be reached from here, for the Media Store Manager. It listens
// on loopback and answers only the operations the Manager calls, from what the run gives it: the
// accounts it adds (any other name or password answers as an expired user, which the Manager
// refuses) and the .clk packages it serves, which together form one library package. Every
// purchase answers unpaid and its download is refused until the run's own call to MarkPaid pays
// it; a committed download is then no longer "purchased, not downloaded".
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using System.Xml.Linq;
using System.Xml.Serialization;
using ElvaRia.MediaStore.Manager.StoreService;
using FenviNor;

namespace ElvaRia.MediaStoreServer
{
    public class MediaStoreServer : IDisposable
    {
        private const string Ns = "http://storeservices.elvaria.com.au";
        private static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";

        private readonly HttpListener listener = new HttpListener();
        private readonly object sync = new object();
        private readonly Dictionary<string, string> passwords = new Dictionary<string, string>();
        private readonly List<User> users = new List<User>();
        private readonly List<DetailedAsset> assets = new List<DetailedAsset>();
        private readonly Dictionary<string, string> files = new Dictionary<string, string>();
        private readonly HashSet<string> paid = new HashSet<string>();
        private readonly HashSet<string> downloaded = new HashSet<string>();

        /// <summary>The library package that holds every package served.</summary>
        public string PackageGuid { get; private set; }
        public TextWriter Log { get; set; }

        public MediaStoreServer(string prefix)
        {
            listener.Prefixes.Add(prefix);
            PackageGuid = Guid.NewGuid().ToString();
            Log = TextWriter.Null;
        }

        /// <summary>Adds an account with a customer of its own; returns its user.</summary>
        public User AddAccount(string username, string password)
        {
            lock (sync)
            {
                passwords[username] = password;
                User user = new User { UserGuid = Guid.NewGuid().ToString(), CustomerGuid = Guid.NewGuid().ToString(), Username = username, Email = username,
                                       RoleId = (int)UserRole.Active, Mode = UserRole.Active, Role = UserRole.Active, DateCreated = DateTime.Now };
                users.RemoveAll(u => u.Username == username);
                users.Add(user);
                return user;
            }
        }

        /// <summary>The customer's number in the store's customer records (1 for the first account added).</summary>
        public int CustomerCrmId(string customerGuid)
        {
            lock (sync)
            {
                return users.FindIndex(u => u.CustomerGuid == customerGuid) + 1;
            }
        }

        /// <summary>Serves a .clk package as an asset of the library at the price given; returns the asset read from it.</summary>
        public DetailedAsset AddPackage(string clkFilePath, double price)
        {
            using (ClkPackage package = new ClkPackage())
            {
                package.ReadClk(clkFilePath, false);
                DetailedAsset asset = new DetailedAsset
                {
                    AssetGuid = Guid.NewGuid().ToString(), Title = package.Title, Description = package.Description, Duration = package.Duration,
                    ProductionYear = package.Year, ItemCode = package.Identifier, Publisher = package.Publisher,
                    SeriesName = package.Series == null ? null : package.Series.Name, TagsString = string.Join(",", package.Tags.Select(t => t.Name)),
                    Filename = Path.GetFileName(clkFilePath), Filesize = (new FileInfo(clkFilePath).Length / 1024).ToString(), DateCreated = File.GetLastWriteTime(clkFilePath),
                    LibraryGuid = PackageGuid, IsAvailable = true, PriceGuid = Guid.NewGuid().ToString(), Price = price,
                    Chapters = package.Chapters.Select((c, i) => new BasicVideoChapter { ChapterGuid = Guid.NewGuid().ToString(), Title = c.Title, ChapterNumber = i + 1, TimeInSeconds = c.Time }).ToArray(),
                    Resources = package.Resources.Select(r => new BasicVideoResource { ResourceGuid = Guid.NewGuid().ToString(), Title = r.Title, FileSize = (int)r.Size }).ToArray(),
                };
                lock (sync)
                {
                    asset.CvcVideoId = assets.Count + 1;
                    assets.Add(asset);
                    files[asset.AssetGuid] = clkFilePath;
                }
                return asset;
            }
        }

        /// <summary>Records the customer's purchase of the asset as paid. Only a test calls this: the stand-in takes no payment.</summary>
        public void MarkPaid(string customerGuid, string assetGuid)
        {
            lock (sync)
            {
                paid.Add(customerGuid + "|" + assetGuid);
            }
        }

        public void Start()
        {
            listener.Start();
            new Thread(Listen) { IsBackground = true }.Start();
        }

        private void Listen()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                try
                {
                    Log.WriteLine("{0} {1}", context.Request.HttpMethod, context.Request.Url.PathAndQuery);
                    if (context.Request.HttpMethod == "POST")
                    {
                        HandleSoap(context);
                    }
                    else if (context.Request.QueryString["aid"] != null)
                    {
                        HandleDownload(context);
                    }
                    else
                    {
                        Reply(context, 200, "text/html", "<html><body>ElvaRia Media Store (stand-in)</body></html>");
                    }
                }
                catch (Exception ex)
                {
                    Log.WriteLine("error: " + ex.Message);
                    context.Response.StatusCode = 500;
                }
                context.Response.Close();
            }
        }

        /// <summary>
        /// The download page: the package of asset "aid" from byte "seek" on, for the customer of
        /// user "uid" once that purchase is paid (402 before).
        /// </summary>
        private void HandleDownload(HttpListenerContext context)
        {
            string assetGuid = context.Request.QueryString["aid"];
            string filePath;
            lock (sync)
            {
                User user = users.FirstOrDefault(u => u.UserGuid == context.Request.QueryString["uid"]);
                if (!files.TryGetValue(assetGuid, out filePath) || user == null || !paid.Contains(user.CustomerGuid + "|" + assetGuid))
                {
                    Reply(context, files.ContainsKey(assetGuid) ? 402 : 404, "text/plain", "Not purchased");
                    return;
                }
            }
            byte[] data = File.ReadAllBytes(filePath);
            int seek = Math.Min(data.Length, Convert.ToInt32(context.Request.QueryString["seek"] ?? "0"));
            context.Response.ContentType = "application/octet-stream";
            context.Response.ContentLength64 = data.Length - seek;
            context.Response.OutputStream.Write(data, seek, data.Length - seek);
        }

        private void HandleSoap(HttpListenerContext context)
        {
            XElement call = XDocument.Load(context.Request.InputStream).Root.Element(Soap + "Body").Elements().First();
            Func<string, string> arg = name => (string)call.Element(XName.Get(name, Ns));
            string operation = call.Name.LocalName;
            object result;
            Type type;
            lock (sync)
            {
                switch (operation)
                {
                    case "ValidateUser":
                        string password;
                        User user = users.FirstOrDefault(u => u.Username == arg("username"));
                        if (user == null || !passwords.TryGetValue(user.Username, out password) || password != arg("password"))
                        {
                            user = new User { Username = arg("username"), Mode = UserRole.Expired, Role = UserRole.Invalid };
                        }
                        result = user;
                        type = typeof(User);
                        break;
                    case "GetAssetPurchaseDetails":
                        DetailedAsset asset = Asset(arg("assetGuid"));
                        if (asset == null)
                        {
                            Fault(context, "No such asset: " + arg("assetGuid"));
                            return;
                        }
                        result = new AssetPurchaseDetails
                        {
                            AssetGuid = asset.AssetGuid, Title = asset.Title, Series = asset.SeriesName, SeriesTitle = asset.SeriesName + " - " + asset.Title,
                            CvcVideoId = asset.CvcVideoId, CvcVideoIdLabel = asset.CvcVideoId.ToString(), FileSize = int.Parse(asset.Filesize), FileSizeLabel = asset.Filesize + " KB",
                            PriceGuid = asset.PriceGuid, PriceValue = asset.Price, PriceLabel = asset.Price.ToString("0.00"),
                            HasBeenDownloaded = downloaded.Contains(arg("customerGuid") + "|" + asset.AssetGuid),
                        };
                        type = typeof(AssetPurchaseDetails);
                        break;
                    case "GetAssetsByPackage":
                        result = assets.Where(a => a.LibraryGuid == arg("packageGuid")).ToArray<Asset>();
                        type = typeof(Asset[]);
                        break;
                    case "GetPurchaseNotDownloadedAssets":
                        int crmId = Convert.ToInt32(arg("customerCrmId"));
                        string customerGuid = crmId >= 1 && crmId <= users.Count ? users[crmId - 1].CustomerGuid : null;
                        result = assets.Where(a => paid.Contains(customerGuid + "|" + a.AssetGuid) && !downloaded.Contains(customerGuid + "|" + a.AssetGuid)).ToArray<Asset>();
                        type = typeof(Asset[]);
                        break;
                    case "GetDetailedAsset":
                        result = Asset(arg("assetGuid"));
                        type = typeof(DetailedAsset);
                        break;
                    case "CommitSuccessfulDownload":
                        User buyer = users.FirstOrDefault(u => u.UserGuid == arg("userGuid"));
                        string purchase = (buyer == null ? null : buyer.CustomerGuid) + "|" + arg("assetGuid");
                        if (!paid.Contains(purchase))
                        {
                            Fault(context, "The asset was not purchased: " + arg("assetGuid"));
                            return;
                        }
                        downloaded.Add(purchase);
                        Log.WriteLine("download committed: asset {0}, user {1}, transaction {2}", arg("assetGuid"), arg("userGuid"), arg("transactionGuid"));
                        result = null;
                        type = null;
                        break;
                    default:
                        Fault(context, "Unknown operation: " + operation);
                        return;
                }
            }
            XElement response = new XElement(XName.Get(operation + "Response", Ns));
            if (result != null)
            {
                XDocument serialized = new XDocument();
                using (var writer = serialized.CreateWriter())
                {
                    new XmlSerializer(type, new XmlRootAttribute(operation + "Result") { Namespace = Ns }).Serialize(writer, result);
                }
                response.Add(serialized.Root);
            }
            Reply(context, 200, "text/xml; charset=utf-8", Envelope(response).ToString());
        }

        private DetailedAsset Asset(string assetGuid)
        {
            return assets.FirstOrDefault(a => a.AssetGuid == assetGuid);
        }

        private static XElement Envelope(XElement body)
        {
            return new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap), new XElement(Soap + "Body", body));
        }

        private static void Fault(HttpListenerContext context, string message)
        {
            XElement fault = new XElement(Soap + "Fault", new XElement("faultcode", "soap:Server"), new XElement("faultstring", message), new XElement("detail"));
            Reply(context, 500, "text/xml; charset=utf-8", Envelope(fault).ToString());
        }

        private static void Reply(HttpListenerContext context, int status, string contentType, string text)
        {
            byte[] bytes = System.Text.Encoding.UTF8.GetBytes(text);
            context.Response.StatusCode = status;
            context.Response.ContentType = contentType;
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
        }

        public void Dispose()
        {
            listener.Close();
        }
    }
}

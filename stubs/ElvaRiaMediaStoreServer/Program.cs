// Runs the Media Store stand-in (see MediaStoreServer.cs) until the process is stopped:
//   ElvaRiaMediaStoreServer.exe [--prefix http://127.0.0.1:18028/] [--account user:password]
//                               [--price 9.95] [--clk package.clk]
// Each --clk is served at the price given before it; the accounts, packages and their ids are
// printed. No purchase is paid here: only a test's own call to MarkPaid pays one.
using System;
using System.Threading;

namespace ElvaRia.MediaStoreServer
{
    internal static class Program
    {
        private static void Main(string[] args)
        {
            string prefix = "http://127.0.0.1:18028/";
            for (int i = 0; i < args.Length - 1; i += 2)
            {
                if (args[i] == "--prefix") prefix = args[i + 1];
            }
            using (MediaStoreServer server = new MediaStoreServer(prefix) { Log = Console.Out })
            {
                double price = 9.95;
                for (int i = 0; i < args.Length - 1; i += 2)
                {
                    string value = args[i + 1];
                    switch (args[i])
                    {
                        case "--account":
                            var user = server.AddAccount(value.Substring(0, value.IndexOf(':')), value.Substring(value.IndexOf(':') + 1));
                            Console.WriteLine("account {0}: user {1}, customer {2}, CRM id {3}", user.Username, user.UserGuid, user.CustomerGuid, server.CustomerCrmId(user.CustomerGuid));
                            break;
                        case "--price":
                            price = double.Parse(value, System.Globalization.CultureInfo.InvariantCulture);
                            break;
                        case "--clk":
                            var asset = server.AddPackage(value, price);
                            Console.WriteLine("asset {0} \"{1}\": {2} chapter(s), {3} resource(s), price {4}", asset.AssetGuid, asset.Title, asset.Chapters.Length, asset.Resources.Length, asset.Price);
                            break;
                    }
                }
                server.Start();
                Console.WriteLine("Media Store stand-in listening on {0}MediaStoreService.asmx (library package {1})", prefix, server.PackageGuid);
                Thread.Sleep(Timeout.Infinite);
            }
        }
    }
}

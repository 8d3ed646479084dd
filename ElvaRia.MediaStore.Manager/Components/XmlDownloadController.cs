using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml.Linq;
using ElvaRia.MediaStore.Manager;

namespace ElvaRia.MediaStore.Components.DownloadManager
{
    /// <summary>
    /// Keeps the unfinished downloads in an XML file, so the next run can resume them from their
    /// partly downloaded files.
    /// </summary>
    public class XmlDownloadController
    {
        private readonly string filePath;

        public XmlDownloadController(string filePath)
        {
            this.filePath = filePath;
        }

        /// <summary>
        /// Replaces the file with the given items; an empty array leaves an empty list.
        /// </summary>
        public void SaveDownloads(DownloadItem[] items)
        {
            XElement downloads = new XElement("Downloads");
            foreach (DownloadItem item in items)
            {
                downloads.Add(new XElement("Download",
                    new XAttribute("Id", item.Id ?? string.Empty),
                    new XAttribute("AssetId", item.AssetId ?? string.Empty),
                    new XAttribute("PriceId", item.PriceId ?? string.Empty),
                    new XAttribute("PackageGuid", item.PackageGuid ?? string.Empty),
                    new XAttribute("UserId", item.UserId ?? string.Empty),
                    new XAttribute("PurchaseOrderId", item.PurchaseOrderId ?? string.Empty),
                    new XAttribute("Title", item.Title ?? string.Empty),
                    new XAttribute("FilenamePath", item.FilenamePath ?? string.Empty),
                    new XAttribute("ContentLength", item.ContentLength.ToString(CultureInfo.InvariantCulture))));
            }
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(filePath)));
            new XDocument(downloads).Save(filePath);
        }

        public DownloadItem[] GetDownloads()
        {
            List<DownloadItem> items = new List<DownloadItem>();
            foreach (XElement download in XDocument.Load(filePath).Root.Elements("Download"))
            {
                DownloadItem item = new DownloadItem();
                item.Id = (string)download.Attribute("Id");
                item.AssetId = (string)download.Attribute("AssetId");
                item.PriceId = (string)download.Attribute("PriceId");
                item.PackageGuid = (string)download.Attribute("PackageGuid");
                item.UserId = (string)download.Attribute("UserId");
                item.PurchaseOrderId = (string)download.Attribute("PurchaseOrderId");
                item.Title = (string)download.Attribute("Title");
                item.FilenamePath = (string)download.Attribute("FilenamePath");
                item.ContentLength = double.Parse((string)download.Attribute("ContentLength"), CultureInfo.InvariantCulture);
                items.Add(item);
            }
            return items.ToArray();
        }
    }
}

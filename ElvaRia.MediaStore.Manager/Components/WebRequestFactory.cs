using System.Net;
using ElvaRia.Components.Configuration;
using ElvaRia.MediaStore.Manager.Properties;
using FenviNor;

namespace ElvaRia.MediaStore.Components
{
    public static class WebRequestFactory
    {
        /// <summary>
        /// A request to the store with the Manager's connection settings, the download time-out
        /// and the current proxy.
        /// </summary>
        public static HttpWebRequest CreateWebRequest(string url)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            request.KeepAlive = Settings.Default.WebRequestKeepAlive;
            request.UnsafeAuthenticatedConnectionSharing = Settings.Default.WebRequestUnsafeAuthenticatedConnectionSharing;
            request.ServicePoint.Expect100Continue = Settings.Default.WebRequestExpect100Continue;
            request.AllowAutoRedirect = Settings.Default.WebRequestAllowAutoRedirect;
            request.Timeout = CConfig.MediaStore.DownloadTimeoutMillisecond;
            request.Proxy = new CvNetEx().GetCurrentProxy();
            return request;
        }
    }
}

using System;
using System.IO;
using System.Net;
using System.Reflection;
using System.Windows.Forms;
using ElvaRia.Components.Configuration;
using ElvaRia.MediaStore.Components;
using ElvaRia.MediaStore.Manager.Enums;
using ElvaRia.MediaStore.Manager.Helpers;
using ElvaRia.MediaStore.Manager.StoreService;

namespace ElvaRia.MediaStore.Manager
{
    public static class MediaStoreUtilities
    {
        /// <summary>
        /// The store's landing page on the site of the user's country.
        /// </summary>
        public static string LandingPageUrl
        {
            get { return LocaliseWebAddress(MediaStorePage.DefaultLandingPageUrl); }
        }

        public static string ManagerVersionLabel
        {
            get { return "Version " + Assembly.GetExecutingAssembly().GetName().Version.ToString(); }
        }

        /// <summary>
        /// The user's file of unfinished downloads, kept between runs.
        /// </summary>
        public static string MediaStoreUserXmlFilePath
        {
            get
            {
                string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ElvaRia", ManagerConfigurationData.ApplicationName);
                return Path.Combine(folder, "MediaStoreUser.xml");
            }
        }

        /// <summary>
        /// Only a signed-in user whose role is active may buy and download.
        /// </summary>
        public static bool IsValidUser(int userRoleId)
        {
            return userRoleId == (int)UserRole.Active;
        }

        /// <summary>
        /// Points an address of the store at the site of the ElvaRia build's country.
        /// </summary>
        public static string LocaliseWebAddress(string webAddress)
        {
            string alpha2 = CountryHelper.LanguageToAlpha2(ManagerPersistentData.ElvaRiaBuildLanguageCulture);
            return CountryHelper.ConvertCountryDomain(webAddress, alpha2);
        }

        /// <summary>
        /// Reaches the store through the current proxy. Only a proxy asking for credentials stops
        /// the caller; any other failure is left to the service call that follows.
        /// </summary>
        public static bool InternetProxyTest(IWin32Window owner)
        {
            try
            {
                HttpWebRequest request = WebRequestFactory.CreateWebRequest(CConfig.MediaStore.Domain);
                request.Method = "HEAD";
                using (request.GetResponse())
                {
                }
            }
            catch (WebException ex)
            {
                HttpWebResponse response = ex.Response as HttpWebResponse;
                if (response != null && response.StatusCode == HttpStatusCode.ProxyAuthenticationRequired)
                {
                    MsUtilLog.RecordMessage(ex, "The proxy server requires authentication.", "{3E1F0B8C-5D7A-4C2E-9B61-0A4D8E2F7C15}");
                    MessageBox.Show(owner, "Your proxy server requires a username and password." + Environment.NewLine +
                                    "Please check your proxy settings and try again.",
                                    ManagerConfigurationData.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return false;
                }
            }
            return true;
        }
    }
}

// Stand-in for the ElvaRia Online admin web service (its SOAP client proxy wsAdmin and the settings it
// returns), which the installer asks for the cache server registered for a library account. That service
// cannot be reached from here, so this stand-in ALWAYS refuses: no account is validated, nothing is saved.
using System.Net;
using System.Web.Services.Protocols;

namespace ElvaRia.License.HomeAdmin
{
    public class Referrer
    {
        public string Url { get; set; }
    }

    public class Referrers
    {
        public Referrer[] Allowed { get; set; }
    }

    public class Options
    {
        public string CacheServerLocation { get; set; }
        public bool IsReferrerEnabled { get; set; }
        public bool IsAnonymousEnabled { get; set; }
        public bool IsCacheEnabled { get; set; }
    }

    /// <summary>
    /// Security settings of a library account.
    /// </summary>
    public class Settings
    {
        public Options Options { get; set; }
        public Referrers Referrers { get; set; }
    }

    public class wsAdmin
    {
        public IWebProxy Proxy { get; set; }

        /// <summary>
        /// Refuses every account.
        /// </summary>
        public Settings ValidateAccountForLibrary(string userName, string password)
        {
            throw new SoapException("The account was refused by the ElvaRia Online admin service.", SoapException.ClientFaultCode);
        }

        /// <summary>
        /// Saves nothing.
        /// </summary>
        public bool SecuritySettingsForLibraryV2(string userName, string password, bool isReferrerEnabled, bool isAnonymousEnabled,
            string[] referrers, bool isCacheEnabled, string cacheServerLocation)
        {
            return false;
        }
    }
}

using ElvaRia.Components.Configuration;

namespace ElvaRia.MediaStore.Manager.Enums
{
    /// <summary>
    /// Pages of the Media Store site. Relative pages are appended to CConfig.MediaStore.Domain;
    /// the flags are parts of the URLs the site navigates to when the user buys or downloads.
    /// </summary>
    public static class MediaStorePage
    {
        public const string PurchaseFlag = "/purchase/asset";
        public const string PackagePurchaseFlag = "/purchase/package";
        public const string NotDownloadedPurchaseFlag = "/purchase/notdownloaded";

        public const string DownloadPage = "download/asset";
        public const string RequestPage = "download/request";

        public static string DefaultLandingPageUrl
        {
            get { return CConfig.MediaStore.Domain; }
        }

        public static string SignUpPageUrl
        {
            get { return CConfig.MediaStore.Domain + "account/signup"; }
        }

        public static string LostPasswordPageUrl
        {
            get { return CConfig.MediaStore.Domain + "account/lostpassword"; }
        }

        public static string TermsConditionsPageUrl
        {
            get { return CConfig.MediaStore.Domain + "terms"; }
        }
    }

    /// <summary>
    /// ISO 3166 alpha-2 codes of the countries the store has its own site for.
    /// </summary>
    public static class Alpha2CountryCode
    {
        public const string Australia = "AU";
        public const string NewZealand = "NZ";
        public const string UnitedKingdom = "GB";
    }
}

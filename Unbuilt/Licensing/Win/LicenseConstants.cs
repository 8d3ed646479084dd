/*
 * Gathers the licensing code's string constants: license type names, a vendor name, placeholder
 * text, host configuration file names, identifiers, a mail query fragment, a folder name, web
 * addresses and platform names. Being const, their values are compiled into each place that uses
 * them, so changing one needs a rebuild of those users.
 */
namespace Licensing.Win
{
	internal class LicenseConstants
	{
		internal const string EvalTypeName = "eval";
		internal const string IntTypeName = "int";
		internal const string VendorName = "Example Vendor LLC";
		internal const string UnknownValue = "(unknown)";
		/// <summary>
		/// Bare file names of host executables' .config files, with no folder path.
		/// </summary>
		internal const string VisualStudioConfigFile = "devenv.exe.config";
		internal const string WebMatrixConfigFile = "webmatrix.exe.config";
		internal const string BorlandStudioConfigFile = "bds.exe.config";
		/// <summary>
		/// Hyphenated GUID text with no braces, which Guid parsing in its default format accepts.
		/// </summary>
		internal const string ProductGuid = "724E8A91-AF12-4a3b-9AEB-EF89612E692E";
		internal const string DefaultCode = "1";
		/// <summary>
		/// The subject text is appended directly after the equals sign.
		/// </summary>
		internal const string MailSubjectQuery = "?subject=";
		internal const string LicensesFolderName = "Licenses";
		internal const string HomePageUrl = "http://www.vendor.example/default.aspx";
		/// <summary>
		/// The download, reseller and support addresses each carry a fixed code of 1 in their query
		/// strings.
		/// </summary>
		internal const string DownloadPageUrl = "http://www.vendor.example/Download.aspx?DownloadCode=1";
		internal const string ProductPageUrl = "http://www.vendor.example/pages.aspx?pagesid=52";
		internal const string StoreUrl = "http://www.store.yahoo.com/example-vendor/";
		internal const string ResellersPageUrl = "http://www.vendor.example/resellers.aspx?ResellerCode=1";
		internal const string InfoPageUrl = "http://www.vendor.example/pages.aspx?pagesID=31";
		internal const string SupportPageUrl = "http://www.vendor.example/Support.aspx?SupportCode=1";
		/// <summary>
		/// The account and profile addresses share a path and differ only in their tabsubindex
		/// value.
		/// </summary>
		internal const string AccountPageUrl = "http://www.vendor.example/userpage/DesktopDefault.aspx?tabindex=0&tabsubindex=2&tabid=9";
		internal const string NewsPageUrl = "http://www.vendor.example/pages.aspx?pagesid=60";
		internal const string ProfilePageUrl = "http://www.vendor.example/userpage/DesktopDefault.aspx?tabindex=0&tabsubindex=3&tabid=9";
		internal const string ComponentGuid = "21B11D57-9478-420e-A2B2-4C6AAEF98E46";
		internal const string DesignerGuid = "08F7D405-7096-4b5f-A288-F749B8C83E6A";
		internal const string RuntimeGuid = "5C114645-719C-4545-891F-1DE9152952A4";
		internal const string DotNetPlatformName = ".NET";
		internal const string AspNetPlatformName = "ASP.NET";
		internal const string MobilePlatformName = "Mobile Devices"; 
	}
}

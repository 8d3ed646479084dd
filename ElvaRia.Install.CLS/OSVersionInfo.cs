using System;
using Microsoft.Win32;

namespace ElvaRia.Install.CLS
{
    /// <summary>
    /// The operating system the installer runs on, as CheckOSVersion reports it.
    /// </summary>
    public class OSInfo
    {
        /// <summary>Marketing name, e.g. "Windows 7" or "Windows Server 2008 R2".</summary>
        public string OSName { get; set; }

        /// <summary>Edition, e.g. "Professional" or "ServerStandard"; empty when unknown.</summary>
        public string Edition { get; set; }

        /// <summary>major.minor.build, e.g. "6.1.7601".</summary>
        public string OSVersionString { get; set; }

        /// <summary>e.g. "Service Pack 1"; empty without a service pack.</summary>
        public string OSServicePack { get; set; }

        /// <summary>"Workstation", "Server" or "DomainController".</summary>
        public string ProductType { get; set; }
    }

    /// <summary>
    /// Reads the Windows version from the registry values Windows keeps under
    /// HKLM\SOFTWARE\Microsoft\Windows NT\CurrentVersion and HKLM\SYSTEM\CurrentControlSet\Control\ProductOptions
    /// (unlike GetVersionEx they are not capped by the caller's manifest). Without them the runtime's
    /// Environment.OSVersion is used.
    /// </summary>
    public static class OSVersionInfo
    {
        private const string CurrentVersionKey = @"SOFTWARE\Microsoft\Windows NT\CurrentVersion";
        private const string ProductOptionsKey = @"SYSTEM\CurrentControlSet\Control\ProductOptions";

        public static OSInfo GetOSInfo()
        {
            OSInfo info = new OSInfo { Edition = string.Empty, OSServicePack = string.Empty, ProductType = "Workstation" };
            Version version = null;
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(CurrentVersionKey))
            {
                if (key != null)
                {
                    object major = key.GetValue("CurrentMajorVersionNumber");
                    object minor = key.GetValue("CurrentMinorVersionNumber");
                    string build = Convert.ToString(key.GetValue("CurrentBuildNumber") ?? key.GetValue("CurrentBuild") ?? "0");
                    if (major != null && minor != null)
                    {
                        version = new Version(Convert.ToInt32(major), Convert.ToInt32(minor), Convert.ToInt32(build));
                    }
                    else if (key.GetValue("CurrentVersion") != null)
                    {
                        version = new Version(Convert.ToString(key.GetValue("CurrentVersion")) + "." + build);
                    }
                    info.Edition = Convert.ToString(key.GetValue("EditionID") ?? string.Empty);
                    info.OSServicePack = Convert.ToString(key.GetValue("CSDVersion") ?? string.Empty);
                }
            }
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(ProductOptionsKey))
            {
                string productType = key == null ? null : Convert.ToString(key.GetValue("ProductType"));
                if (string.Equals(productType, "ServerNT", StringComparison.OrdinalIgnoreCase))
                {
                    info.ProductType = "Server";
                }
                else if (string.Equals(productType, "LanmanNT", StringComparison.OrdinalIgnoreCase))
                {
                    info.ProductType = "DomainController";
                }
            }

            if (version == null)
            {
                OperatingSystem os = Environment.OSVersion;
                version = os.Version;
                info.OSServicePack = os.ServicePack;
                if (os.Platform != PlatformID.Win32NT)
                {
                    info.OSName = os.Platform.ToString();
                    info.OSVersionString = version.ToString();
                    return info;
                }
            }
            info.OSVersionString = string.Format("{0}.{1}.{2}", version.Major, version.Minor, Math.Max(version.Build, 0));
            info.OSName = GetWindowsName(version, info.ProductType != "Workstation");
            return info;
        }

        private static string GetWindowsName(Version version, bool server)
        {
            switch (version.Major * 10 + version.Minor)
            {
                case 50: return server ? "Windows 2000 Server" : "Windows 2000";
                case 51: return "Windows XP";
                case 52: return server ? "Windows Server 2003" : "Windows XP";
                case 60: return server ? "Windows Server 2008" : "Windows Vista";
                case 61: return server ? "Windows Server 2008 R2" : "Windows 7";
                case 62: return server ? "Windows Server 2012" : "Windows 8";
                case 63: return server ? "Windows Server 2012 R2" : "Windows 8.1";
                case 100:
                    if (server)
                    {
                        return version.Build >= 20348 ? "Windows Server 2022" : version.Build >= 17763 ? "Windows Server 2019" : "Windows Server 2016";
                    }
                    return version.Build >= 22000 ? "Windows 11" : "Windows 10";
                default: return "Windows " + version.Major + "." + version.Minor;
            }
        }
    }
}

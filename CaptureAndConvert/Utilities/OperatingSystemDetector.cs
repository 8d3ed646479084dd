using System;
using System.Collections;

namespace CaptureAndConvert.Utilities
{
    /// <summary>
    /// Detects the Windows version and, from it, which codecs Windows brings along:
    /// Vista and later carry the MP3 decoder DMO and the MPEG-2 decoder, Windows 7 and later the
    /// MP4 (H.264/AAC) decoders.
    /// </summary>
    public class OperatingSystemDetector : DVRSystemDetector
    {
        private Hashtable osHT = new Hashtable();

        private static bool IsWindows
        {
            get { return Environment.OSVersion.Platform == PlatformID.Win32NT; }
        }

        private static Version OSVersion
        {
            get { return Environment.OSVersion.Version; }
        }

        public int MajorVersion
        {
            get { return OSVersion.Major; }
        }

        public int MinorVersion
        {
            get { return OSVersion.Minor; }
        }

        /// <summary>
        /// The number in the service pack name, e.g. 1 for "Service Pack 1"; 0 without one.
        /// </summary>
        public int ServicePackMajorNumber
        {
            get { return ServicePackPart(0); }
        }

        public int ServicePackMinorNumber
        {
            get { return ServicePackPart(1); }
        }

        private static int ServicePackPart(int index)
        {
            string sp = Environment.OSVersion.ServicePack ?? "";
            int start = sp.IndexOfAny("0123456789".ToCharArray());
            if (start < 0)
                return 0;
            string[] parts = sp.Substring(start).Split('.');
            int value;
            return index < parts.Length && int.TryParse(parts[index], out value) ? value : 0;
        }

        public bool IsVersionEarlierThanVista
        {
            get { return !IsWindows || OSVersion.Major < 6; }
        }

        public bool IsWindows7
        {
            get { return IsWindows && OSVersion.Major == 6 && OSVersion.Minor == 1; }
        }

        /// <summary>
        /// Windows Server 2016 reports version 10.0 with a server product type (ProductType 3).
        /// </summary>
        public bool IsWindowsServer2016
        {
            get
            {
                if (!IsWindows || OSVersion.Major != 10)
                    return false;
                if (osHT.Count == 0)
                    QueryForProperties();
                return Convert.ToString(osHT[OperatingSystemProperties.ProductType]) == "3";
            }
        }

        /// <summary>
        /// Not Windows NT, or a version none of the known Windows releases has
        /// (5.0-5.2, 6.0-6.3, 10.0).
        /// </summary>
        public bool IsUnknownWindowsVersion
        {
            get
            {
                if (!IsWindows)
                    return true;
                int major = OSVersion.Major, minor = OSVersion.Minor;
                return !((major == 5 && minor <= 2) || (major == 6 && minor <= 3) || (major == 10 && minor == 0));
            }
        }

        public bool IsWindows8
        {
            get { return IsWindows && OSVersion.Major == 6 && OSVersion.Minor == 2; }
        }

        public bool IsWindows8_1
        {
            get { return IsWindows && OSVersion.Major == 6 && OSVersion.Minor == 3; }
        }

        public bool IsWindows10
        {
            get { return IsWindows && OSVersion.Major == 10; }
        }

        /// <summary>
        /// The operating system's name as WMI gives it (Win32_OperatingSystem.Caption).
        /// </summary>
        public string OSCaption
        {
            get
            {
                if (osHT.Count == 0)
                    QueryForProperties();
                return Convert.ToString(osHT[OperatingSystemProperties.Caption]);
            }
        }

        public bool IsWindows2000
        {
            get { return IsWindows && OSVersion.Major == 5 && OSVersion.Minor == 0; }
        }

        public bool IsWindowsXP
        {
            get { return IsWindows && OSVersion.Major == 5 && OSVersion.Minor == 1; }
        }

        public bool IsWindowsServer2003
        {
            get { return IsWindows && OSVersion.Major == 5 && OSVersion.Minor == 2; }
        }

        /// <summary>
        /// Vista and Server 2008 share version 6.0; the product type tells the workstation (1).
        /// </summary>
        public bool IsWindowsVista
        {
            get { return IsWindows && OSVersion.Major == 6 && OSVersion.Minor == 0 && !IsServerProduct; }
        }

        public bool IsWindowsServer2008
        {
            get { return IsWindows && OSVersion.Major == 6 && OSVersion.Minor == 0 && IsServerProduct; }
        }

        private bool IsServerProduct
        {
            get
            {
                if (osHT.Count == 0)
                    QueryForProperties();
                return Convert.ToString(osHT[OperatingSystemProperties.ProductType]) != "1";
            }
        }

        public bool SupportMP3DecoderDMO()
        {
            return !IsVersionEarlierThanVista;
        }

        public bool SupportNativeMPEGVideoDecoder()
        {
            return !IsVersionEarlierThanVista;
        }

        public bool SupportNativeMP4VideoDecoder()
        {
            return IsWindows && (OSVersion.Major > 6 || (OSVersion.Major == 6 && OSVersion.Minor >= 1));
        }

        public override Hashtable GetProperties() { return osHT; }

        public override IList CheckDVRSystemRequirements()
        {
            IList results = new ArrayList();
            if (IsVersionEarlierThanVista)
                results.Add("An Operating System earlier than Windows Vista is detected.");
            return results;
        }

        /// <summary>
        /// Reads every OperatingSystemProperties value of the Win32_OperatingSystem WMI class; off Windows there is none
        /// (the version checks answer from Environment.OSVersion).
        /// </summary>
        public override void QueryForProperties()
        {
            osHT = new Hashtable();
            if (!IsWindows)
                return;
            using (System.Management.ManagementObjectSearcher searcher = new System.Management.ManagementObjectSearcher("SELECT * FROM Win32_OperatingSystem"))
            {
                foreach (System.Management.ManagementBaseObject mo in searcher.Get())
                {
                    foreach (OperatingSystemProperties osp in Enum.GetValues(typeof(OperatingSystemProperties)))
                    {
                        if (!osHT.Contains(osp))
                            osHT.Add(osp, Convert.ToString(mo[osp.ToString()]));
                    }
                }
            }
        }
    }
}

/*
 * Reads and writes one named value per property under a local-machine registry key, using
 * RegistryHelper for both directions. A getter sets a typed seed value, asks RegistryHelper for
 * the value, and if the result is non-null converts it with Convert into that seed. A setter turns
 * its argument into text and writes it. The setter has no catch, so a failed write or a null
 * string argument reaches the caller. Flags are stored through an integer: true is written as "1"
 * and false as "0", and on reading any nonzero integer counts as true. Apart from the Exceptions
 * list, nothing is cached, so every get reads the store again and the properties can be used in
 * any order.
 */
using System;

namespace ElvaRia.Components.Configuration
{
    /// <summary>
    /// Machine-wide settings under the "ElvaRia Library" registry key. Every getter starts from a
    /// default and replaces it only when the value exists and converts. Any exception is swallowed,
    /// so a getter never throws and a bad value looks the same as a missing one.
    /// </summary>
    public class CC_Library
    {
        /// <summary>
        /// The value name "AssemblyID_B" is the same as the property name. Whether the value is
        /// absent or stored as an empty string, the getter returns empty text, so a caller cannot
        /// tell "never set" from "set to nothing".
        /// </summary>
        public string AssemblyID_B
        {
            get
            {
                string assemblyID_B = string.Empty;

                // Both the RegistryHelper call and the conversion are inside this try. A failure
                // in either one leaves the empty seed in place.
                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "AssemblyID_B");

                    if (oValue != null)
                    {
                        // Convert.ToString turns any non-null registry object into text. A stored
                        // number therefore comes back as its digits rather than failing.
                        assemblyID_B = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                // This line runs whether the read succeeded, found nothing or threw, because the
                // empty catch falls through to it.
                return assemblyID_B;
            }
            set
            {
                // value.ToString() on a null string throws NullReferenceException before anything
                // is written. The setter has no catch, so that exception goes to the caller.
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "AssemblyID_B", value.ToString());
            }
        }

        public string CapturePath
        {
            get
            {
                // "%temp%" stays as literal text. This getter does not expand environment
                // variables, so a caller that needs a real folder must expand the result itself.
                string capturePath = "%temp%\\ElvaRia\\Capture";

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "CapturePath");

                    if (oValue != null)
                    {
                        // A stored empty string still replaces the default, so after writing ""
                        // the getter returns "" and not the %temp% path.
                        capturePath = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return capturePath;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "CapturePath", value.ToString());
            }
        }

        /// <summary>
        /// An empty string means no profile is set. This differs from
        /// CC_TalmeNex.ConversionProfile, which defaults to "StandardDefinition".
        /// </summary>
        public string ConversionProfile
        {
            get
            {
                string conversionProfile = string.Empty;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "ConversionProfile");

                    if (oValue != null)
                    {
                        conversionProfile = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return conversionProfile;
            }
            set
            {
                // This writes only the Library key. CC_TalmeNex.ConversionProfile uses a value
                // with the same name under the 24-7 key, so setting one leaves the other
                // unchanged.
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "ConversionProfile", value.ToString());
            }
        }

        public string DatabasePath
        {
            get
            {
                string databasePath = string.Empty;

                try
                {
                    // The path is returned as stored. Nothing here checks that the folder or file
                    // exists.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "DatabasePath");

                    if (oValue != null)
                    {
                        databasePath = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return databasePath;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "DatabasePath", value.ToString());
            }
        }

        public string DataPath
        {
            get
            {
                string dataPath = string.Empty;

                try
                {
                    // DataPath and RemoteDataPath read different value names ("DataPath" and
                    // "remoteDataPath"). Neither falls back to the other when it is empty.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "DataPath");

                    if (oValue != null)
                    {
                        dataPath = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return dataPath;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "DataPath", value.ToString());
            }
        }

        public int ElecardHA
        {
            get
            {
                // Defaults to 1 when the value is missing or cannot be read as an integer.
                int elecardHA = 1;

                try
                {
                    // This property and several below spell the path with upper-case "SOFTWARE",
                    // while others use "Software". A text search for one spelling will not find
                    // the other.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "ElecardHA");

                    if (oValue != null)
                    {
                        // Convert.ToInt32 accepts a boxed integer or numeric text such as "3".
                        // Text like "yes" throws FormatException, the catch drops it, and 1 is
                        // returned.
                        elecardHA = Convert.ToInt32(oValue);
                    }
                }
                catch
                {
                }

                return elecardHA;
            }
            set
            {
                // Written as decimal text; for example, 3 is stored as "3", which Convert.ToInt32
                // parses back on the next read.
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "ElecardHA", value.ToString());
            }
        }

        public bool EnableExchange25
        {
            get
            {
                bool enableExchange25 = false;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "EnableExchange25");

                    if (oValue != null)
                    {
                        // The value goes through an integer first. "0" gives false and any other
                        // integer gives true, so "2" becomes 2 and then true. The text "True"
                        // makes Convert.ToInt32 throw, so it reads as the default false.
                        enableExchange25 = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return enableExchange25;
            }
            set
            {
                // Convert.ToInt32(true) is 1, so true is stored as "1" and false as "0", the same
                // forms the getter parses back.
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "EnableExchange25", Convert.ToInt32(value).ToString());
            }
        }

        public bool EnableLegacy
        {
            get
            {
                // Absent means false. Only a stored nonzero integer turns this flag on.
                bool enableLegacy = false;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "EnableLegacy");

                    if (oValue != null)
                    {
                        enableLegacy = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return enableLegacy;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "EnableLegacy", Convert.ToInt32(value).ToString());
            }
        }

        public bool EnableScheduleAgency
        {
            get
            {
                // The seed is true, so a missing value means enabled. Only a stored "0" (or any
                // text that parses to zero) turns it off.
                bool enableScheduleAgency = true;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "EnableScheduleAgency");

                    if (oValue != null)
                    {
                        enableScheduleAgency = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return enableScheduleAgency;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "EnableScheduleAgency", Convert.ToInt32(value).ToString());
            }
        }

        public bool EnableVideoEditAutoSegment
        {
            get
            {
                // Defaults to false. Unreadable text such as "on" throws in Convert.ToInt32 and
                // also reads as false.
                bool enableVideoEditAutoSegment = false;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "EnableVideoEditAutoSegment");

                    if (oValue != null)
                    {
                        enableVideoEditAutoSegment = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return enableVideoEditAutoSegment;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "EnableVideoEditAutoSegment", Convert.ToInt32(value).ToString());
            }
        }

        public bool LDAPEnabled
        {
            get
            {
                // The default is true even when no value exists. This differs from the "LDAP
                // Licence" text below, which defaults to empty.
                bool licence = true;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "LDAPEnabled");

                    if (oValue != null)
                    {
                        licence = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return licence;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "LDAPEnabled", Convert.ToInt32(value).ToString());
            }
        }

        public string LDAPLicence
        {
            get
            {
                string licence = string.Empty;

                try
                {
                    // The value name "LDAP Licence" contains a space and is not the property name.
                    // The setter uses the same name, so reads and writes stay paired.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "LDAP Licence");

                    if (oValue != null)
                    {
                        licence = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return licence;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "LDAP Licence", value.ToString());
            }
        }

        public string LibraryServerAppPath
        {
            get
            {
                // Returns empty text when the value is absent. The path is returned as stored,
                // with no check that it exists.
                string panelPath = string.Empty;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "LibraryServerAppPath");

                    if (oValue != null)
                    {
                        panelPath = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return panelPath;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "LibraryServerAppPath", value.ToString());
            }
        }

        public string LicenceKey
        {
            get
            {
                string licenceKey = string.Empty;

                try
                {
                    // Reads "License Key", spelled with an s and a space, not "LicenceKey".
                    // Changing the name in only one accessor would make reads fall back to empty.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "License Key");

                    if (oValue != null)
                    {
                        licenceKey = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return licenceKey;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "License Key", value.ToString());
            }
        }

        public bool NIC
        {
            get
            {
                // Absent, zero or non-numeric stored data all read as false.
                bool nic = false;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "NIC");

                    if (oValue != null)
                    {
                        nic = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return nic;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "NIC", Convert.ToInt32(value).ToString());
            }
        }

        public string ProxyAddress
        {
            get
            {
                string proxyAddress = string.Empty;

                try
                {
                    // ProxyAddress, ProxyPassword, ProxyPort, ProxyUserName and UseProxyServer
                    // each read their own lower-camel value name under the upper-case path. Their
                    // getters do not consult one another, so UseProxyServer being false does not
                    // clear the other four.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "proxyAddress");

                    if (oValue != null)
                    {
                        proxyAddress = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return proxyAddress;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "proxyAddress", value.ToString());
            }
        }

        public string ProxyPassword
        {
            get
            {
                string proxyPassword = string.Empty;

                try
                {
                    // Reads "proxyPassword". The text is returned exactly as stored, and an absent
                    // value and a stored empty one both give empty text.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "proxyPassword");

                    if (oValue != null)
                    {
                        proxyPassword = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return proxyPassword;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "proxyPassword", value.ToString());
            }
        }

        public string ProxyPort
        {
            get
            {
                // The port is kept as text, not an int. "8080" comes back as "8080" and
                // non-numeric text is returned unchanged, so callers must parse and check it
                // themselves.
                string proxyPort = string.Empty;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "proxyPort");

                    if (oValue != null)
                    {
                        proxyPort = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return proxyPort;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "proxyPort", value.ToString());
            }
        }

        public string ProxyUserName
        {
            get
            {
                string proxyUserName = string.Empty;

                try
                {
                    // Empty when the "proxyUserName" value is absent.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "proxyUserName");

                    if (oValue != null)
                    {
                        proxyUserName = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return proxyUserName;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "proxyUserName", value.ToString());
            }
        }

        public string RemoteDatabasePath
        {
            get
            {
                string remoteDatabasePath = string.Empty;

                try
                {
                    // The value name starts in lower case ("remoteDatabasePath"), while the local
                    // counterpart DatabasePath uses "DatabasePath".
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "remoteDatabasePath");

                    if (oValue != null)
                    {
                        remoteDatabasePath = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return remoteDatabasePath;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "remoteDatabasePath", value.ToString());
            }
        }

        public string RemoteDataPath
        {
            get
            {
                string remoteDataPath = string.Empty;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "remoteDataPath");

                    if (oValue != null)
                    {
                        remoteDataPath = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return remoteDataPath;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "remoteDataPath", value.ToString());
            }
        }

        public string SchoolName
        {
            get
            {
                string schoolName = string.Empty;

                try
                {
                    // The stored name "School Name" has a space in it, unlike the property name.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "School Name");

                    if (oValue != null)
                    {
                        schoolName = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return schoolName;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "School Name", value.ToString());
            }
        }

        public bool SoftwareVersionSent
        {
            get
            {
                bool softwareVersionSent = false;

                try
                {
                    // Defaults to false, so a missing value reads as not sent until a setter call
                    // stores "1".
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "SoftwareVersionSent");

                    if (oValue != null)
                    {
                        softwareVersionSent = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return softwareVersionSent;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "SoftwareVersionSent", Convert.ToInt32(value).ToString());
            }
        }

        public bool ShowCompatibilityWarning
        {
            get
            {
                // Defaults to true. An absent value shows the warning, and the setter must store
                // "0" to turn it off.
                bool showCompatibilityWarning = true;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "ShowCompatibilityWarning");

                    if (oValue != null)
                    {
                        showCompatibilityWarning = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return showCompatibilityWarning;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "ShowCompatibilityWarning", Convert.ToInt32(value).ToString());
            }
        }

        public bool ShowEncodingChangesWarning
        {
            get
            {
                bool showEncodingChanges = false;

                try
                {
                    // The stored name is "ShowEncodingChangesWarnning", exactly as written here
                    // and in the setter. Any other spelling would be read as absent and fall back
                    // to false.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "ShowEncodingChangesWarnning");

                    if (oValue != null)
                    {
                        showEncodingChanges = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return showEncodingChanges;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "ShowEncodingChangesWarnning", Convert.ToInt32(value).ToString());
            }
        }

        public bool ShowFullVersionNumber
        {
            get
            {
                bool showFullVersionNumber = false;

                try
                {
                    // Defaults to false. A stored "1" or any other nonzero integer makes it true.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "ShowFullVersionNumber");

                    if (oValue != null)
                    {
                        showFullVersionNumber = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return showFullVersionNumber;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "ShowFullVersionNumber", Convert.ToInt32(value).ToString());
            }
        }

        public string StaffGroupFolder
        {
            get
            {
                // Defaults to "Everyone". A stored empty string still overrides it, and the getter
                // then returns empty text.
                string staffGroupFolder = "Everyone";

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "StaffGroupFolder");

                    if (oValue != null)
                    {
                        staffGroupFolder = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return staffGroupFolder;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "StaffGroupFolder", value.ToString());
            }
        }

        /// <summary>
        /// Defaults to true.
        /// </summary>
        public bool SupportAudio
        {
            get
            {
                bool supportAudio = true;

                try
                {
                    // The value name begins in lower case ("supportAudio"), like the other support
                    // values that follow.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "supportAudio");

                    if (oValue != null)
                    {
                        supportAudio = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return supportAudio;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "supportAudio", Convert.ToInt32(value).ToString());
            }
        }

        public bool SupportImageCollections
        {
            get
            {
                bool supportImageCollection = true;

                try
                {
                    // Reads the plural "supportImageCollections". The default is true, so a
                    // missing value leaves the feature on.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "supportImageCollections");

                    if (oValue != null)
                    {
                        supportImageCollection = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return supportImageCollection;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "supportImageCollections", Convert.ToInt32(value).ToString());
            }
        }

        public bool SupportLearningObjects
        {
            get
            {
                bool supportLearningObject = true;

                try
                {
                    // Reads "supportLearningObjects". The default is true, and only a stored zero
                    // turns it off.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "supportLearningObjects");

                    if (oValue != null)
                    {
                        supportLearningObject = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return supportLearningObject;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "supportLearningObjects", Convert.ToInt32(value).ToString());
            }
        }

        public bool SupportPodcasts
        {
            get
            {
                bool supportPodcast = true;

                try
                {
                    // Reads and writes its own "supportPodcasts" value, separate from
                    // SupportImageCollections.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "supportPodcasts");

                    if (oValue != null)
                    {
                        supportPodcast = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return supportPodcast;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "supportPodcasts", Convert.ToInt32(value).ToString());
            }
        }

        public bool UseLegacyConversion
        {
            get
            {
                // Defaults to true, unlike EnableLegacy, which defaults to false. The two
                // properties read separate values and do not affect each other.
                bool useLegacyConversion = true;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "UseLegacyConversion");

                    if (oValue != null)
                    {
                        useLegacyConversion = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return useLegacyConversion;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "UseLegacyConversion", Convert.ToInt32(value).ToString());
            }
        }

        public bool UseProxyServer
        {
            get
            {
                bool useProxyServer = false;

                try
                {
                    // Absent or non-numeric stored data reads as false.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "useProxyServer");

                    if (oValue != null)
                    {
                        useProxyServer = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return useProxyServer;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "useProxyServer", Convert.ToInt32(value).ToString());
            }
        }

        public int VMR
        {
            get
            {
                // Defaults to 7 when the value is missing or not an integer. A stored "9" returns
                // 9.
                int vmr = 7;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "VMR");

                    if (oValue != null)
                    {
                        vmr = Convert.ToInt32(oValue);
                    }
                }
                catch
                {
                }

                return vmr;
            }
            set
            {
                // Written as decimal text so that the Convert.ToInt32 in the getter can parse it
                // back.
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "VMR", value.ToString());
            }
        }

        public bool WirelessLicence
        {
            get
            {
                // Defaults to true, so an absent value reads as licensed.
                bool wirelessLicence = true;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "WirelessLicence");

                    if (oValue != null)
                    {
                        wirelessLicence = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return wirelessLicence;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "WirelessLicence", Convert.ToInt32(value).ToString());
            }
        }

        public bool EnableNewExchange
        {
            get
            {
                bool enableNewExchange = false;

                try
                {
                    // A separate value from "EnableExchange25". The two flags are read and written
                    // independently, and both default to false.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "EnableNewExchange");

                    if (oValue != null)
                    {
                        enableNewExchange = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return enableNewExchange;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "EnableNewExchange", Convert.ToInt32(value).ToString());
            }
        }

        public bool Enable247
        {
            get
            {
                bool enable247 = false;

                try
                {
                    // Reads "AlwaysShow247MenuItem", not a value named after the property. The
                    // setter writes the same name.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "AlwaysShow247MenuItem");

                    if (oValue != null)
                    {
                        enable247 = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return enable247;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "AlwaysShow247MenuItem", Convert.ToInt32(value).ToString());
            }
        }

        public bool EnableDVR
        {
            get
            {
                bool enableDVR = false;

                try
                {
                    // Reads "AlwaysShowDVRMenuItem". Like Enable247, the stored name differs from
                    // the property name, and the default is false.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "AlwaysShowDVRMenuItem");

                    if (oValue != null)
                    {
                        enableDVR = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return enableDVR;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Library", "AlwaysShowDVRMenuItem", Convert.ToInt32(value).ToString());
            }
        }

        public System.Collections.ArrayList Exceptions = new System.Collections.ArrayList();
    }
}

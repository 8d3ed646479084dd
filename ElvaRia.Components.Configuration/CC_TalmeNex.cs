/*
 * Keeps settings for the 24-7 part through RegistryHelper, in the same way as CC_Library. A getter
 * starts from a typed seed, converts a non-null value with Convert, and keeps the seed if any
 * exception occurs. A setter writes the argument as text and lets exceptions through. Most
 * properties address the 24-7 key, spelled either with escaped backslashes or as a verbatim
 * string; the two spellings give the same path. Flags round-trip as "1" and "0", and integers
 * round-trip as decimal text.
 */
using System;

namespace ElvaRia.Components.Configuration
{
    /// <summary>
    /// Settings under the "ElvaRia 24-7" key, plus two values read from older key locations.
    /// Getters follow the same rule: the default is kept on absence or any conversion error.
    /// </summary>
    public class CC_TalmeNex
    {
        public int CountryCode
        {
            get
            {
                // Defaults to 61 when the value is absent or not an integer. Convert.ToInt32
                // parses a stored "44" as 44.
                int countryCode = 61;

                try
                {
                    // Written with escaped backslashes rather than a verbatim string. It is the
                    // same path as the @"Software\ElvaRia\ElvaRia 24-7" form used below.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia 24-7", "CountryCode");

                    if (oValue != null)
                    {
                        countryCode = Convert.ToInt32(oValue);
                    }
                }
                catch
                {
                }

                return countryCode;
            }
            set
            {
                // Stored as decimal text, the form the getter parses back.
                RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia 24-7", "CountryCode", value.ToString());
            }
        }

        public bool Debug
        {
            get
            {
                bool debug = false;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia 24-7", "Debug");

                    if (oValue != null)
                    {
                        // Any nonzero integer reads as true. The text "true" makes Convert.ToInt32
                        // throw, so it reads as the default false.
                        debug = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return debug;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia 24-7", "Debug", Convert.ToInt32(value).ToString());
            }
        }

        public bool EditorPlaybackMode
        {
            get
            {
                bool editorPlaybackMode = false;

                try
                {
                    // The value name begins with "247" and does not match the property name. The
                    // getter and setter must keep it the same.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia 24-7", "247EditorPlaybackMode");

                    if (oValue != null)
                    {
                        editorPlaybackMode = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return editorPlaybackMode;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia 24-7", "247EditorPlaybackMode", Convert.ToInt32(value).ToString());
            }
        }

        public string IPAddress
        {
            get
            {
                string ipAddress = string.Empty;

                try
                {
                    // The value read is named "Name". Nothing checks that the text is an IP
                    // address, so whatever is stored is returned.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia 24-7", "Name");

                    if (oValue != null)
                    {
                        ipAddress = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return ipAddress;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia 24-7", "Name", value.ToString());
            }
        }

        public bool MultipleServers
        {
            get
            {
                bool multipleServers = false;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia 24-7", "MultipleServers");

                    if (oValue != null)
                    {
                        // Only a stored nonzero integer makes this true. Absent or unreadable data
                        // gives false.
                        multipleServers = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return multipleServers;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia 24-7", "MultipleServers", Convert.ToInt32(value).ToString());
            }
        }

        /// <summary>
        /// Reads "247Server" from the "ElvaRia Library" key, not the 24-7 key. Writing here does
        /// not change IPAddress, and reading IPAddress does not fall back to this value.
        /// </summary>
        public string OldIPAddress
        {
            get
            {
                string ipAddress = string.Empty;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "247Server");

                    if (oValue != null)
                    {
                        ipAddress = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return ipAddress;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia Library", "247Server", value.ToString());
            }
        }

        /// <summary>
        /// Uses the "ElvaRia\ElvaRia" key, separate from both the Library and 24-7 keys. It does
        /// not change SourceVideoPath.
        /// </summary>
        public string OldSourceVideoPath
        {
            get
            {
                string videoPath = string.Empty;

                try
                {
                    // The getter spells this path with escaped backslashes and the setter with a
                    // verbatim string. Both give SOFTWARE\ElvaRia\ElvaRia, so they address the
                    // same key.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue("SOFTWARE\\ElvaRia\\ElvaRia", "247ConversionFilePath");

                    if (oValue != null)
                    {
                        videoPath = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return videoPath;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"SOFTWARE\ElvaRia\ElvaRia", "247ConversionFilePath", value.ToString());
            }
        }

        public string SourceVideoPath
        {
            get
            {
                string videoPath = string.Empty;

                try
                {
                    // Reads "ConversionFilePath" from the 24-7 key. The older
                    // "247ConversionFilePath" value is read only by OldSourceVideoPath.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia 24-7", "ConversionFilePath");

                    if (oValue != null)
                    {
                        videoPath = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return videoPath;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia 24-7", "ConversionFilePath", value.ToString());
            }
        }

        public string ConversionProfile
        {
            get
            {
                // Defaults to "StandardDefinition". A stored empty string still overrides it and
                // comes back empty.
                string profile = "StandardDefinition";

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia 24-7", "ConversionProfile");

                    if (oValue != null)
                    {
                        profile = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return profile;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia 24-7", "ConversionProfile", value.ToString());
            }
        }

        public bool EnableWMVOutput
        {
            get
            {
                bool wmv = false;

                try
                {
                    // Independent of EnableMP4Output. Nothing here ties the two together, so both
                    // can be true at once.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia 24-7", "EnableWMVOutput");

                    if (oValue != null)
                    {
                        wmv = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return wmv;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia 24-7", "EnableWMVOutput", Convert.ToInt32(value).ToString());
            }
        }

        public bool EnableMP4Output
        {
            get
            {
                bool mp4 = false;

                try
                {
                    // Defaults to false. A stored "1" turns it on whatever EnableWMVOutput holds.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia 24-7", "EnableMP4Output");

                    if (oValue != null)
                    {
                        mp4 = Convert.ToBoolean(Convert.ToInt32(oValue));
                    }
                }
                catch
                {
                }

                return mp4;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia 24-7", "EnableMP4Output", Convert.ToInt32(value).ToString());
            }
        }

        public System.Collections.ArrayList Exceptions = new System.Collections.ArrayList();
    }
}

/*
 * Reads and writes machine-wide settings under the "ElvaRia Exchange" registry key through
 * RegistryHelper. Each property stands alone and keeps no cached state, so every get does a fresh
 * registry read and every set writes at once. A getter starts from a fixed default and replaces it
 * only when the helper returns a non-null object that converts, and any exception is swallowed. A
 * setter writes the value's ToString text, so integers are stored as decimal text.
 */
using System;

namespace ElvaRia.Components.Configuration
{
    /// <summary>
    /// Settings under the "ElvaRia Exchange" key. Port switches are stored as integers, not
    /// booleans.
    /// </summary>
    public class CC_ExchangeServer
    {
        /// <summary>
        /// The five alternate data paths are separate values. Each returns an empty string when
        /// unset, and none falls back to another.
        /// </summary>
        public string DataPathAlt01
        {
            get
            {
                // Empty is both the unset result and what a failed read leaves behind, so callers
                // cannot tell the two apart.
                string dataPathAlt01 = string.Empty;

                try
                {
                    // Only a non-null result from the helper replaces the default. The key path
                    // and value name must match exactly what other code writes.
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "DataPathAlt01");

                    if (oValue != null)
                    {
                        // Convert.ToString turns any stored object into text, so a numeric
                        // registry value such as 5 comes back as "5".
                        dataPathAlt01 = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return dataPathAlt01;
            }
            set
            {
                // value.ToString() on a null string throws NullReferenceException before anything
                // is written, so callers must pass a non-null path. Passing "" stores an empty
                // value, which reads back as "".
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "DataPathAlt01", value.ToString());
            }
        }

        public string DataPathAlt02
        {
            get
            {
                string dataPathAlt02 = string.Empty;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "DataPathAlt02");

                    if (oValue != null)
                    {
                        dataPathAlt02 = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return dataPathAlt02;
            }
            set
            {
                // Same write pattern as DataPathAlt01. Only the value name differs.
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "DataPathAlt02", value.ToString());
            }
        }

        public string DataPathAlt03
        {
            get
            {
                string dataPathAlt03 = string.Empty;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "DataPathAlt03");

                    if (oValue != null)
                    {
                        dataPathAlt03 = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return dataPathAlt03;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "DataPathAlt03", value.ToString());
            }
        }

        public string DataPathAlt04
        {
            get
            {
                string dataPathAlt04 = string.Empty;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "DataPathAlt04");

                    if (oValue != null)
                    {
                        dataPathAlt04 = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return dataPathAlt04;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "DataPathAlt04", value.ToString());
            }
        }

        public string DataPathAlt05
        {
            get
            {
                string dataPathAlt05 = string.Empty;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "DataPathAlt05");

                    if (oValue != null)
                    {
                        dataPathAlt05 = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return dataPathAlt05;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "DataPathAlt05", value.ToString());
            }
        }

        /// <summary>
        /// An integer switch that defaults to 0. Any stored integer, such as 2 or -1, is returned
        /// without mapping to 0 or 1, so callers decide what non-zero means.
        /// </summary>
        public int EnablePort443
        {
            get
            {
                // Kept when the value is missing or fails to convert.
                int port443 = 0;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "EnablePort443");

                    if (oValue != null)
                    {
                        // Text such as "1" parses to 1. Text such as "abc" or "2.5" throws
                        // FormatException, which the empty catch swallows, so the getter returns
                        // 0.
                        port443 = Convert.ToInt32(oValue);
                    }
                }
                catch
                {
                }

                return port443;
            }
            set
            {
                // Written as decimal text. For example, -1 is stored as "-1", and the getter
                // parses it back to -1.
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "EnablePort443", value.ToString());
            }
        }

        /// <summary>
        /// Defaults to 0 like EnablePort443.
        /// </summary>
        public int EnablePort80
        {
            get
            {
                int port80 = 0;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "EnablePort80");

                    if (oValue != null)
                    {
                        // Same conversion as EnablePort443, so a stored "abc" also yields 0 after
                        // the swallowed exception.
                        port80 = Convert.ToInt32(oValue);
                    }
                }
                catch
                {
                }

                return port80;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "EnablePort80", value.ToString());
            }
        }

        /// <summary>
        /// Defaults to 1, unlike the other two port switches. With no values stored, this is the
        /// only port switch that reads as non-zero.
        /// </summary>
        public int EnablePort9054
        {
            get
            {
                int port9054 = 1;

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "EnablePort9054");

                    if (oValue != null)
                    {
                        // A stored "0" overrides the default of 1. An unparseable value leaves 1,
                        // so a bad entry reads as enabled here but as 0 for the other two port
                        // switches.
                        port9054 = Convert.ToInt32(oValue);
                    }
                }
                catch
                {
                }

                return port9054;
            }
            set
            {
                // Writes the int as decimal text, matching the Convert.ToInt32 parse in the
                // getter.
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "EnablePort9054", value.ToString());
            }
        }

        /// <summary>
        /// Defaults to the built-in URL, and a stored value replaces it without any URL check.
        /// </summary>
        public string WebBrowserRedirect
        {
            get
            {
                string webBrowserRedirect = "http://exchange-search.example/";

                try
                {
                    object oValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "WebBrowserRedirect");

                    if (oValue != null)
                    {
                        // Any stored text, including "", replaces the default, so a blank entry
                        // returns "" instead of the built-in URL.
                        webBrowserRedirect = Convert.ToString(oValue);
                    }
                }
                catch
                {
                }

                return webBrowserRedirect;
            }
            set
            {
                // A null value throws here as in the other setters. Any non-null string is stored
                // exactly as given.
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "WebBrowserRedirect", value.ToString());
            }
        }

        /// <summary>
        /// A public list per instance. Getter exceptions are swallowed and never added here.
        /// </summary>
        public System.Collections.ArrayList Exceptions = new System.Collections.ArrayList();
    }
}

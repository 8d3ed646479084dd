/*
 * Exposes application settings as properties that look up their source on every get. CC_MediaStore
 * and CC_Exchange read HKLM values through RegistryHelper, CC_Live and CC_LiveLogs read XML
 * attributes through XmlHelper, and CC_Live.Username uses both. Each getter starts from a default
 * and replaces it only when the lookup yields a non-null value that converts without error.
 * Setters write straight back to the same registry value or XML node, always as text. The
 * XML-backed getters append caught failures to their class's public Exceptions list, while the
 * registry-backed getters discard them.
 */
using System;
using System.Collections;

namespace ElvaRia.Components.Configuration
{
	/// <summary>
	/// Each property reads HKLM under Software\ElvaRia\ElvaRia Media Store on every access, with
	/// no caching, and falls back to its built-in default when the value is absent or the read
	/// throws.
	/// </summary>
	public class CC_MediaStore
	{		
		public string Domain
		{
			get
			{
                string returnValue = "http://mediastore.contoso.example/";

                try
				{
                    object registryKeyValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Media Store", "Domain");
					if (registryKeyValue != null)
					{
						returnValue = Convert.ToString(registryKeyValue);
					}
				}
				catch{}

				return returnValue;
			}
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Media Store", "Domain", value.ToString());
            }
		}

		public int DownloadTimeoutMillisecond
		{
			get
			{
				int returnValue = 10000;

				// GetLocalMachineRegistryKeyValue swallows its own errors and returns null, so
				// this catch mainly sees Convert.ToInt32 failures: a stored "abc" raises
				// FormatException and "3000000000" raises OverflowException, and either way 10000
				// is returned.
				try
				{
                    object registryKeyValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Media Store", "DownloadTimeoutMillisecond");
					if (registryKeyValue != null)
					{
						// A REG_DWORD comes back as an int and a REG_SZ as a string; the setter
						// writes a string, so setting 15000 stores "15000" and this parses it back
						// to 15000.
						returnValue = Convert.ToInt32(registryKeyValue);
					}
				}
				catch{}

				return returnValue;
			}
            // Writing under HKLM needs write access; if the helper cannot open or write the key it
            // swallows the error, so this setter then has no effect and reports nothing.
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Media Store", "DownloadTimeoutMillisecond", value.ToString());
            }
		}

		/// <summary>
		/// Kept as text rather than a bool, so whatever string is stored is returned unchanged and
		/// callers must compare it themselves; the default is "1".
		/// </summary>
		public string Enabled
		{
			get
			{
				string returnValue = "1";
				try
				{
                    object registryKeyValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Media Store", "Enabled");
					if (registryKeyValue != null)
					{
						returnValue = Convert.ToString(registryKeyValue);
					}
				}
				catch{}

				return returnValue;
			}
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Media Store", "Enabled", value.ToString());
            }
		}

		public string LastUsername
		{
			get
			{
				// An absent value gives an empty string, not null.
				string returnValue = string.Empty;
				try
				{
                    object registryKeyValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Media Store", "LastUsername");
					if (registryKeyValue != null)
					{
						returnValue = Convert.ToString(registryKeyValue);
					}
				}
				catch{}

				return returnValue;
			}
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Media Store", "LastUsername", value.ToString());
            }
		}

		public string ServiceUrl
		{
			get
			{
				string returnValue = "http://storeservices.contoso.example/Store.asmx";

				try
				{
                    object registryKeyValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Media Store", "ServiceUrl");
					if (registryKeyValue != null)
					{
						returnValue = Convert.ToString(registryKeyValue);
					}
				}
				catch{}

				return returnValue;
			}
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Media Store", "ServiceUrl", value.ToString());
            }
		}

		public int UserAgentTruncateLength
		{
			get
			{
				// Stays 0 when the value is absent or does not parse as an Int32.
				int returnValue = 0;
				try
				{
                    object registryKeyValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Media Store", "UserAgentTruncateLength");
					if (registryKeyValue != null)
					{
						returnValue = Convert.ToInt32(registryKeyValue);
					}
				}
				catch{}

				return returnValue;
			}
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Media Store", "UserAgentTruncateLength", value.ToString());
            }
		}

		public ArrayList Exceptions = new ArrayList();
	}

	/// <summary>
	/// IsDemoVersion reads an absolute config path, while Username finds its XML file indirectly,
	/// through the registry or a second config file.
	/// </summary>
	public class CC_Live
	{		
		public bool IsDemoVersion
		{
			get
			{
                bool returnValue = false;

                try
                {
                    // Passing true makes a missing or malformed file throw, so the failure is
                    // recorded in Exceptions rather than silently yielding false.
                    object xPathValue = XmlHelper.GetXPathValue("//ElvaRiaConfig/Setting[@key='IsDemoVersion']/@value", @"C:\temp\ElvaRia.config", true);
                    if (xPathValue != null)
                    {
                        // Convert.ToBoolean accepts only "True" or "False" in any letter case; a
                        // stored "1" or "yes" throws FormatException, is recorded, and false is
                        // returned.
                        returnValue = Convert.ToBoolean(xPathValue);
                    }
                }
                catch (Exception exp)
                {
                    // Each failed get appends one entry, so the list grows with repeated reads;
                    // nothing in this class removes entries.
                    Exceptions.Add(exp);
                }

				return returnValue;
			}
            set
            {
                // Only an existing value attribute is updated; if it is missing, SetXPathValue
                // returns false and this setter ignores that. The written "True" or "False" parses
                // back in the getter.
                XmlHelper.SetXPathValue("//ElvaRiaConfig/Setting[@key='IsDemoVersion']/@value", @"C:\temp\ElvaRia.config", value.ToString());
            }
		}

		public string Username
		{
			get
			{
				string returnValue = "jane doe";

				try
				{
                    // The user file path comes from the registry first; only when that value is
                    // absent is it looked up in ElvaRia.Components.Configuration.config, resolved
                    // against the working directory.
                    object registryKeyValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\Configuration", "ElvaRiaUserXmlFile");
                    string ElvaRiaUserXmlFile = string.Empty;
					if (registryKeyValue != null)
					{
                        ElvaRiaUserXmlFile = Convert.ToString(registryKeyValue);
					}
                    else
                    {
                        // With throwException true, a missing or unreadable fallback config throws
                        // here and is recorded; if the file loads but lacks the setting, the path
                        // is null.
                        ElvaRiaUserXmlFile = XmlHelper.GetXPathValue("//ElvaRiaConfig/Setting[@key='ElvaRiaUserXmlFile']/@value", "ElvaRia.Components.Configuration.config", true);
                    }

                    // The two-argument overload does not throw: a null or bad path, or a file
                    // without a User element, yields null and the default is kept. With several
                    // User elements, the first in document order is used.
                    object xPathValue = XmlHelper.GetXPathValue("//ElvaRiaUsers/User/@Name", ElvaRiaUserXmlFile);
                    if (xPathValue != null)
                    {
                        returnValue = Convert.ToString(xPathValue);
                    }
				}
				catch (Exception exp)
				{
					Exceptions.Add(exp);
				}

				return returnValue;
			}
            set
            {
                // Resolves the user file as the getter does, but this fallback lookup cannot
                // throw, so a missing config leaves the path null and the final write does
                // nothing.
                object registryKeyValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\Configuration", "ElvaRiaUserXmlFile");
                string ElvaRiaUserXmlFile = string.Empty;
                if (registryKeyValue != null)
                {
                    ElvaRiaUserXmlFile = Convert.ToString(registryKeyValue);
                }
                else
                {
                    ElvaRiaUserXmlFile = XmlHelper.GetXPathValue("//ElvaRiaConfig/Setting[@key='ElvaRiaUserXmlFile']/@value", "ElvaRia.Components.Configuration.config");
                }

                // Changes only an existing Name attribute, on the first User element that has one;
                // the boolean result is discarded.
                XmlHelper.SetXPathValue("//ElvaRiaUsers/User/@Name", ElvaRiaUserXmlFile, value);
            }
		}

		public ArrayList Exceptions = new ArrayList();
    }

    /// <summary>
    /// All three properties share the relative ElvaRia.config and its ElvaRiaLiveLogs element, and
    /// each get or set reloads the file.
    /// </summary>
    public class CC_LiveLogs
    {
        public string LogFilePath
        {
            get
            {
                string returnValue = string.Empty;

                try
                {
                    // This relative "ElvaRia.config" depends on the working directory, unlike the
                    // fixed path IsDemoVersion uses.
                    object xPathValue = XmlHelper.GetXPathValue("//ElvaRiaLiveLogs/LogFile/@Path", "ElvaRia.config", true);
                    if (xPathValue != null)
                    {
                        returnValue = Convert.ToString(xPathValue);
                    }
                }
                catch (Exception exp)
                {
                    Exceptions.Add(exp);
                }

                return returnValue;
            }
            set
            {
                // Each set loads, edits and saves the whole file, so changes another writer makes
                // between that load and save are overwritten; a missing attribute means nothing is
                // saved.
                XmlHelper.SetXPathValue("//ElvaRiaLiveLogs/LogFile/@Path", "ElvaRia.config", value.ToString());
            }
        }

        public string Password
        {
            get
            {
                string returnValue = string.Empty;

                try
                {
                    object xPathValue = XmlHelper.GetXPathValue("//ElvaRiaLiveLogs/User/@Password", "ElvaRia.config", true);
                    if (xPathValue != null)
                    {
                        returnValue = Convert.ToString(xPathValue);
                    }
                }
                catch (Exception exp)
                {
                    Exceptions.Add(exp);
                }

                return returnValue;
            }
            set
            {
                XmlHelper.SetXPathValue("//ElvaRiaLiveLogs/User/@Password", "ElvaRia.config", value.ToString());
            }
        }

        public string Username
        {
            get
            {
                string returnValue = string.Empty;

                try
                {
                    // Username and Password each take the first User element carrying that
                    // attribute, so with several User elements they can come from different ones.
                    object xPathValue = XmlHelper.GetXPathValue("//ElvaRiaLiveLogs/User/@Name", "ElvaRia.config", true);
                    if (xPathValue != null)
                    {
                        returnValue = Convert.ToString(xPathValue);
                    }
                }
                catch (Exception exp)
                {
                    Exceptions.Add(exp);
                }

                return returnValue;
            }
            set
            {
                XmlHelper.SetXPathValue("//ElvaRiaLiveLogs/User/@Name", "ElvaRia.config", value.ToString());
            }
        }

        public ArrayList Exceptions = new ArrayList();
    }

    public class CC_Exchange
    {
        public string ServerIP
        {
            get
            {
                // Whatever text is stored is returned; nothing here checks that it is an IP
                // address, and the default is a host name.
                string returnValue = "exchange.contoso.example";

                try
                {
                    object registryKeyValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "ServerIP");
                    if (registryKeyValue != null)
                    {
                        returnValue = Convert.ToString(registryKeyValue);
                    }
                }
                catch { }

                return returnValue;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "ServerIP", value.ToString());
            }
        }

        public string Username
        {
            get
            {
                string returnValue = "user@contoso.example";

                try
                {
                    object registryKeyValue = RegistryHelper.GetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "Username");
                    if (registryKeyValue != null)
                    {
                        returnValue = Convert.ToString(registryKeyValue);
                    }
                }
                catch { }

                return returnValue;
            }
            set
            {
                RegistryHelper.SetLocalMachineRegistryKeyValue(@"Software\ElvaRia\ElvaRia Exchange", "Username", value.ToString());
            }
        }

        public ArrayList Exceptions = new ArrayList();
    }
}

/*
 * Reads and writes the application's settings in the Windows registry, plus a few other keys under
 * HKLM, HKCU and HKCR. Most settings live at one of two levels. The application-level key,
 * DirectShowUtils.appRegistryKey, is reached through CheckAndOpenElvaRiaSubKey(bool). A per-tuner
 * key below it has its path built by GetCVRegistryForTuner and is reached through
 * CheckAndOpenElvaRiaSubKey(byte, bool). Both openers create missing keys on the way, so a write
 * on a fresh machine builds the chain before SetValue runs. Typed getters such as ReadMP4Profile
 * or IsColossusEnabled sit on ReadRaw, parse the text and fall back to a default; setters format a
 * string and call Write. Keys returned by the two openers belong to the caller, which closes them
 * in a finally block.
 */
using System;
using System.Text;
using System.Text.RegularExpressions;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using System.Security.AccessControl;

namespace CaptureAndConvert.Utilities
{
    public partial class RegistryEditor
    {
        /// <summary>
        /// Shared instance, created by Instance on its first call.
        /// </summary>
        private static RegistryEditor regEdit = null;

        /// <summary>
        /// Returns the shared editor, constructing it the first time; later calls get the same
        /// object.
        /// </summary>
        public static RegistryEditor Instance()
        {
            if (regEdit == null)
            {
                regEdit = new RegistryEditor();
            }
            return regEdit;
        }

        /// <summary>
        /// Checks, ignoring case, whether a value name exists in the tuner's key. Both the stored
        /// names and regName are upper-cased before Contains, so "Port" matches a stored "PORT".
        /// When the tuner key is missing, the read-only opener hands back the application key, so
        /// the check then runs against application-level names. Any exception, including the one a
        /// null regName raises in ToUpper, is logged and gives false.
        /// </summary>
        public bool IsRegistryNameFound(byte tunerFriendlyID, string regName)
        {
            RegistryKey elvaRiaRegKey = null;
            try
            {
                Logger.LnLog("IsRegistryNameFound...");
                Logger.Log(string.Format("TunerFriendlyID: {0}", tunerFriendlyID.ToString()));
                Logger.Log(string.Format("Registry name: {0}", regName));
                elvaRiaRegKey = this.CheckAndOpenElvaRiaSubKey(tunerFriendlyID, false);
                if (elvaRiaRegKey == null)
                {
                    return false;
                }
                else
                {
                    // GetValueNames lists only values, not subkeys, so a child key with the same
                    // name does not count as found.
                    string[] regNames = elvaRiaRegKey.GetValueNames();
                    for (int i = 0; i < regNames.Length; i++)
                    {
                        regNames[i] = regNames[i].ToUpper();
                    }
                    return regNames.Contains(regName.ToUpper());
                }
            }
            catch (Exception ex)
            {
                Logger.LogException(ex);
                return false;
            }
            finally
            {
                if (elvaRiaRegKey != null)
                {
                    elvaRiaRegKey.Close();
                }
                Logger.LogLn("IsRegistryNameFound done.");
            }
        }

        /// <summary>
        /// Same lookup against the application key only. The key is opened read-only, but the
        /// opener still tries to create the key chain when it is missing, so on a fresh machine
        /// this can return false after empty keys have been created.
        /// </summary>
        public bool IsRegistryNameFound(string regName)
        {
            RegistryKey elvaRiaRegKey = null;
            try
            {
                Logger.LnLog("IsRegistryNameFound...");
                Logger.Log(string.Format("Registry name: {0}", regName));
                elvaRiaRegKey = this.CheckAndOpenElvaRiaSubKey(false);
                if (elvaRiaRegKey == null)
                {
                    return false;
                }
                else
                {
                    string[] regNames = elvaRiaRegKey.GetValueNames();
                    for (int i = 0; i < regNames.Length; i++)
                    {
                        regNames[i] = regNames[i].ToUpper();
                    }
                    return regNames.Contains(regName.ToUpper());
                }
            }
            catch (Exception ex)
            {
                Logger.LogException(ex);
                return false;
            }
            finally
            {
                if (elvaRiaRegKey != null)
                {
                    elvaRiaRegKey.Close();
                }
                Logger.LogLn("IsRegistryNameFound done.");
            }
        }

        /// <summary>
        /// Opens the per-tuner key whose path comes from GetCVRegistryForTuner. If that key is
        /// missing, the application key is opened, and created if needed, in its place. With
        /// writable true, the tuner key is then created under it and reopened by full path, so the
        /// caller gets the tuner key. With writable false, the application key itself is returned,
        /// so reads fall back to application-level values. Null means the application key could not
        /// be reached or the new tuner key could not be reopened; exceptions are logged and also
        /// give null.
        /// </summary>
        public RegistryKey CheckAndOpenElvaRiaSubKey(byte tunerFriendlyID, bool writable)
        {
            Exception exp = null;
            string subKeyName = null;
            RegistryKey tunerSubKey = null;
            try
            {

                string hklmKey = this.GetCVRegistryForTuner(tunerFriendlyID);
                tunerSubKey = Registry.LocalMachine.OpenSubKey(hklmKey, writable);
                if (tunerSubKey == null)
                {
                    Logger.Log(string.Format("Could not open registry key: {0}", hklmKey));
                    tunerSubKey = this.CheckAndOpenElvaRiaSubKey(writable);
                    if (tunerSubKey == null)
                    {
                        return null;
                    }

                    if (writable)
                    {
                        // Strips the application path and its backslash. For tuner 3 the full path
                        // ends in "\T3", so subKeyName is "T3", which is created relative to the
                        // application key just opened.
                        subKeyName = hklmKey.Substring(DirectShowUtils.appRegistryKey.Length + 1);
                        tunerSubKey.CreateSubKey(subKeyName);
                        // Reopening by full path replaces the application-key handle, so the
                        // returned key is the tuner key and a later SetValue lands there rather
                        // than at application level.
                        tunerSubKey = Registry.LocalMachine.OpenSubKey(hklmKey, writable);
                    }

                    if (tunerSubKey == null)
                    {
                        Logger.Log(string.Format("Could not open tuner [{0}]'s registry key: {1}", tunerFriendlyID.ToString(), DirectShowUtils.appRegistryKey));
                    }
                }
                return tunerSubKey;
            }
            catch (Exception ex)
            {
                exp = ex;
                Logger.LogException(exp);
                return null;
            }
        }

        /// <summary>
        /// Opens the application key, creating ElvaRia and the application key below it when they
        /// are missing. Returns null on any failure.
        /// </summary>
        public RegistryKey CheckAndOpenElvaRiaSubKey(bool writable)
        {
            Exception exp = null;
            RegistryKey elvaRiaRegKey = null;
            try
            {
                Logger.LnLog("CheckAndOpenElvaRiaSubKey...");
                // First attempt: the application key already exists and is opened with the
                // caller's access. The creation branch below runs only when this open fails.
                elvaRiaRegKey = Registry.LocalMachine.OpenSubKey(DirectShowUtils.appRegistryKey, writable);
                if (elvaRiaRegKey == null)
                {
                    Logger.Log(string.Format("Could not open registry key: {0}", DirectShowUtils.appRegistryKey));
                    // The parent is opened writable whatever the caller asked for, because
                    // creating a child key needs write access on the parent.
                    elvaRiaRegKey = Registry.LocalMachine.OpenSubKey(Constants.REG_SUBKEY_ElvaRia, true);

                    // To prevent the software main engine services 
                    // from crash during launching, 
                    // we are still looking for 'ElvaRia' here and create it 
                    // if couldn't find.
                    if (elvaRiaRegKey == null)
                    {
                        Logger.Log(string.Format("Could not open registry key: {0}", Constants.REG_SUBKEY_ElvaRia));
                        elvaRiaRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE", true);
                        if (elvaRiaRegKey == null)
                        {
                            DirectShowUtils.HandleRecorderException(Constants.E_FAIL, string.Format("Could not open subkey: HKEY_LOCAL_MACHINE\\SOFTWARE!"));
                        }
                        // This relies on the ElvaRia path starting with "SOFTWARE" and a
                        // backslash. Substring skips those 9 characters, so the remainder is
                        // created relative to HKLM\SOFTWARE.
                        elvaRiaRegKey.CreateSubKey(Constants.REG_SUBKEY_ElvaRia.Substring("SOFTWARE".Length + 1));
                        // The handle to SOFTWARE is dropped here and the freshly created ElvaRia
                        // key is opened. The next step must run against ElvaRia, not against
                        // SOFTWARE.
                        elvaRiaRegKey = Registry.LocalMachine.OpenSubKey(Constants.REG_SUBKEY_ElvaRia, true);
                        Logger.Log(string.Format("Created registry key: {0}", Constants.REG_SUBKEY_ElvaRia));
                    }

                    // This assumes the application key path begins with the ElvaRia path plus a
                    // backslash. The remainder is created relative to the ElvaRia key, so every
                    // missing level below it is created in one call.
                    elvaRiaRegKey.CreateSubKey(DirectShowUtils.appRegistryKey.Substring(Constants.REG_SUBKEY_ElvaRia.Length + 1));
                    // The final reopen uses the caller's writable flag, so a read-only caller
                    // still gets a read-only handle even after keys were created on its behalf.
                    elvaRiaRegKey = Registry.LocalMachine.OpenSubKey(DirectShowUtils.appRegistryKey, writable);
                    Logger.Log(string.Format("Created registry key: {0}", DirectShowUtils.appRegistryKey));
                    if (elvaRiaRegKey == null)
                    {
                        Logger.Log(string.Format("Could not open registry key: {0}", DirectShowUtils.appRegistryKey));
                    }
                }
                return elvaRiaRegKey;
            }
            catch (Exception ex)
            {
                exp = ex;
                Logger.LogException(exp);
                return null;
            }

        }

        /// <summary>
        /// Deletes a named value, not a subkey, from the tuner key. The key is opened writable, so
        /// a missing tuner key is created first. DeleteValue(name) throws when the value is absent.
        /// That case, a null name and any other failure are all logged and give false, so false
        /// covers both "nothing to delete" and a real error.
        /// </summary>
        public bool CheckAndDeleteElvaRiaSubKey(byte tunerFriendlyID, string regName)
        {
            RegistryKey elvaRiaRegKey = null;
            try
            {
                Logger.LnLog("CheckAndDeleteElvaRiaSubKey...");
                Logger.Log(string.Format("TunerFriendlyID: {0}", tunerFriendlyID.ToString()));

                elvaRiaRegKey = this.CheckAndOpenElvaRiaSubKey(tunerFriendlyID, true);
                if (elvaRiaRegKey == null)
                {
                    return false;
                }
                else
                {
                    elvaRiaRegKey.DeleteValue(regName);
                    return true;
                }
            }
            catch (Exception ex)
            {
                Logger.LogException(ex);
                return false;
            }
            finally
            {
                if (elvaRiaRegKey != null)
                {
                    elvaRiaRegKey.Close();
                }
            }
        }

        /// <summary>
        /// Same value deletion at application level. The application key chain is created first if
        /// it is missing.
        /// </summary>
        public bool CheckAndDeleteElvaRiaSubKey(string regName)
        {
            RegistryKey elvaRiaRegKey = null;
            try
            {
                Logger.LnLog("CheckAndDeleteElvaRiaSubKey...");
                Logger.Log(string.Format("regName: {0}", regName));

                elvaRiaRegKey = this.CheckAndOpenElvaRiaSubKey(true);
                if (elvaRiaRegKey == null)
                {
                    return false;
                }
                else
                {
                    elvaRiaRegKey.DeleteValue(regName);
                    return true;
                }
            }
            catch (Exception ex)
            {
                Logger.LogException(ex);
                return false;
            }
            finally
            {
                if (elvaRiaRegKey != null)
                {
                    elvaRiaRegKey.Close();
                }
            }
        }

        /// <summary>
        /// Values of kinds other than REG_SZ or REG_EXPAND_SZ come back as non-string objects, an
        /// int for a DWORD for example. The as-cast turns them into null, just like a missing
        /// value.
        /// </summary>
        public string Read(byte tunerFriendlyID, string regKey)
        {
            return ReadRaw(tunerFriendlyID, regKey) as string;
        }

        /// <summary>
        /// Application-level string read, under the same rule that non-string values read as null.
        /// </summary>
        public string Read(string keyName)
        {
            return this.ReadRaw(keyName) as string;
        }

        /// <summary>
        /// Per-tuner raw read. Unlike the application-level overload, failures are not swallowed:
        /// the argument check calls HandleRecorderException before the try, and exceptions inside
        /// the try are rethrown after the key is closed. Null comes back when the value is absent
        /// or no key could be opened. Because the opener is read-only, a missing tuner key means
        /// the application-level value of the same name is returned.
        /// </summary>
        public object ReadRaw(byte tunerFriendlyID, string regKey)
        {
            RegistryKey elvaRiaRegKey = null;
            Logger.Log(string.Format("Reg key: {0}", regKey));
            if (regKey == null || (!DirectShowUtils.Instance().IsValidTunerFriendlyID(tunerFriendlyID)))
            {
                DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Invalid registry key/value!");
            }

            try
            {
                elvaRiaRegKey = this.CheckAndOpenElvaRiaSubKey(tunerFriendlyID, false);
                if (elvaRiaRegKey == null)
                {
                    return null;
                }
                else
                {
                    return elvaRiaRegKey.GetValue(regKey);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (elvaRiaRegKey != null)
                {
                    elvaRiaRegKey.Close();
                }
            }
        }

        /// <summary>
        /// Application-level raw read. Every failure is logged and turned into null, so null stands
        /// for a missing value, a missing key or an error alike. GetValue returns the stored object
        /// as it is: string, int, long, byte[] or string[], depending on the value kind.
        /// </summary>
        public object ReadRaw(string keyName)
        {
            RegistryKey elvaRiaRegKey = null;
            Exception exp = null;
            try
            {
                Logger.LnLog("ReadRaw...");
                Logger.Log(string.Format("Application source: {0}", DirectShowUtils.appSrc.ToString()));
                Logger.Log(string.Format("Key: {0}", keyName));

                elvaRiaRegKey = this.CheckAndOpenElvaRiaSubKey(false);
                if (elvaRiaRegKey == null)
                {
                    return null;
                }
                else
                {
                    return elvaRiaRegKey.GetValue(keyName);
                }
            }
            catch (Exception ex)
            {
                exp = ex;
                Logger.Log(string.Format("Encountered an exception in reading registry value!\r\n{0}", exp.ToString()));
                return null;
            }
            finally
            {
                if (elvaRiaRegKey != null)
                {
                    elvaRiaRegKey.Close();
                }
                Logger.LogLn("ReadRaw done.");
            }
        }

        /// <summary>
        /// Reads the culture name from the vendor root and builds a CultureInfo with user overrides
        /// enabled. A missing key or value gives null. A non-string value becomes a null name, and
        /// an unknown name makes the constructor throw; both end in the catch and give null.
        /// </summary>
        public System.Globalization.CultureInfo ReadCultureInfo()
        {
            Exception exp = null;
            object regValue = null;
            RegistryKey elvaRiaRegKey = null;
            try
            {
                Logger.LnLog("ReadCultureInfo...");
                // The culture is read from the ElvaRia key itself, not from the application key.
                elvaRiaRegKey = Registry.LocalMachine.OpenSubKey(Constants.REG_SUBKEY_ElvaRia, false);
                if (elvaRiaRegKey == null)
                {
                    Logger.Log(string.Format("Could not open registry key: {0}", Constants.REG_SUBKEY_ElvaRia));
                    return null;
                }

                regValue = elvaRiaRegKey.GetValue(Constants.REG_SUBKEY_NAME_CV_Culture);
                if (regValue == null)
                {
                    return null;
                }
                else
                {
                    return new System.Globalization.CultureInfo(regValue as string, true);
                }
            }
            catch (Exception ex)
            {
                exp = ex;
                Logger.LogException(exp);
                return null;
            }
            finally
            {
                if (elvaRiaRegKey != null)
                {
                    elvaRiaRegKey.Close();
                }
            }
        }

        public string ReadCVLibraryRegistry(string keyName)
        {
            RegistryKey CVLibraryRegKey = null;
            object regValue = null;
            // OpenSubKey without a flag opens the key read-only, and it runs before the try, so
            // only failures in GetValue are turned into null below.
            CVLibraryRegKey = Registry.LocalMachine.OpenSubKey(Constants.REG_SUBKEY_CV_Library);
            if (CVLibraryRegKey == null)
            {
                // OK if not there
                return null;
            }
            try
            {
                regValue = CVLibraryRegKey.GetValue(keyName);
                if (regValue == null)
                {
                    return null;
                }
                else
                {
                    return regValue as string;
                }
            }
            catch (Exception)
            {
                return null;
            }
            finally
            {
                if (CVLibraryRegKey != null)
                {
                    CVLibraryRegKey.Close();
                }
                if (Registry.LocalMachine != null)
                {
                    Registry.LocalMachine.Close();
                }
            }
        }

        public string ReadDllFileName(Guid clsid)
        {
            // Format "B" writes the GUID with braces and hyphens, the form COM uses for subkey
            // names under CLSID.
            string subkey = @"CLSID" + @"\" + clsid.ToString("B") + @"\" + "InprocServer32";
            object regValue = null;
            RegistryKey reg = Registry.ClassesRoot.OpenSubKey(subkey);
            if (reg == null)
            {
                // OK if not there
                return null;
            }

            Exception exp = null;
            try
            {
                // The empty name reads the key's default value, which under InprocServer32 holds
                // the path of the in-process server DLL.
                regValue = reg.GetValue("");
                if (regValue != null)
                {
                    return regValue.ToString();
                }
                return null;
            }
            catch (Exception ex)
            {
                exp = ex;
                Logger.Log(exp.ToString());
                return null;
            }
            finally
            {
                if (reg != null)
                {
                    reg.Close();
                }
            }
        }

        public string ReadAudioDeviceInputChannel()
        {
            string keyName = "AudioDeviceInputChannel";
            return this.ReadRaw(keyName) as string;
        }

        /// <summary>
        /// Reads the friendly name that the DirectShow device enumerator cached under HKCU, in the
        /// category whose GUID is held in VIDEO_COMPRESSOR. A missing key gives null directly. A
        /// missing value makes ToString throw on null, which the catch logs and turns into null.
        /// </summary>
        public string ReadDivXFriendlyName()
        {
            RegistryKey divxRegKey = null;
            Exception exp = null;
            Guid VIDEO_COMPRESSOR = new Guid("33d9a760-90c8-11d0-bd43-00a0c911ce86");
            divxRegKey = Registry.CurrentUser.OpenSubKey(
                @"Software\Microsoft\ActiveMovie\devenum\" +
                VIDEO_COMPRESSOR.ToString("B") +
                @"\divx");
            if (divxRegKey == null)
            {
                return null;
            }
            try
            {
                return divxRegKey.GetValue("FriendlyName").ToString();

            }
            catch (Exception ex)
            {
                exp = ex;
                Logger.Log(exp.ToString());
                return null;
            }
            finally
            {
                if (divxRegKey != null)
                {
                    divxRegKey.Close();
                }
            }
        }

        /// <summary>
        /// Same enumerator-cache lookup for the other compressor subkey, with the same rules for
        /// null.
        /// </summary>
        public string ReadXviDFriendlyName()
        {
            RegistryKey xvidRegKey = null;
            Exception exp = null;
            Guid VIDEO_COMPRESSOR = new Guid("33d9a760-90c8-11d0-bd43-00a0c911ce86");
            xvidRegKey = Registry.CurrentUser.OpenSubKey(
                @"Software\Microsoft\ActiveMovie\devenum\" +
                VIDEO_COMPRESSOR.ToString("B") +
                @"\xvid");
            if (xvidRegKey == null)
            {
                return null;
            }
            try
            {
                return xvidRegKey.GetValue("FriendlyName").ToString();
            }
            catch (Exception ex)
            {
                exp = ex;
                Logger.Log(exp.ToString());
                return null;
            }
            finally
            {
                if (xvidRegKey != null)
                {
                    xvidRegKey.Close();
                }
            }
        }

        /// <summary>
        /// A DWORD value reads back as an int, and ToString gives decimal text, so 500 becomes
        /// "500". A missing value throws in ToString and ends as null.
        /// </summary>
        public string ReadDvrIndexGranularityInMillis()
        {
            RegistryKey dvrRegKey = null;
            Exception exp = null;
            dvrRegKey = Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\DVR");
            if (dvrRegKey == null)
            {
                return null;
            }
            try
            {
                return dvrRegKey.GetValue("IndexGranularityMillis").ToString();
            }
            catch (Exception ex)
            {
                exp = ex;
                Logger.Log(exp.ToString());
                return null;
            }
            finally
            {
                if (dvrRegKey != null)
                {
                    dvrRegKey.Close();
                }
            }
        }

        /// <summary>
        /// Returns the Version string under HKLM. A missing key makes the GetValue call throw,
        /// which gives "N/A". A missing or non-string value gives null instead, so callers can see
        /// two different results for "unknown".
        /// </summary>
        public string GetDirectXVersionNumber()
        {
            RegistryKey regKey = null;
            string retVal;
            Exception exp = null;
            try
            {
                regKey = Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\DirectX");
                retVal = regKey.GetValue("Version") as string;
                return retVal;
            }
            catch (Exception ex)
            {
                exp = ex;
                Logger.Log(exp.ToString());
                return "N/A";
            }
            finally
            {
                if (regKey != null)
                {
                    regKey.Close();
                }
            }
        }

        /// <summary>
        /// Picks the highest framework version listed under the policy key. A subkey name must be
        /// "v" followed by major and minor parts that both parse as Int16: "v2.0" is kept, while
        /// "v1.0.3705" and "vX" are skipped. The name is rebuilt from the parsed integers, so
        /// "v02.0" becomes "v2.0". A part beyond the Int16 range throws OverflowException, which
        /// the inner catch for FormatException does not take, so the whole method returns "N/A". A
        /// missing policy key also ends in "N/A".
        /// </summary>
        public string GetDotNetFrameworkVersionNumber()
        {
            ArrayList availableVersions = null;
            RegistryKey frameworkKey = null;
            string[] vStrArray = null;
            string temp = null;
            RegistryKey tempKey;
            Exception exp = null;
            string retVal = null;
            string tempDispStr = null;
            char[] tempChar = null;
            string[] versModified;
            string major = null;
            string version = null;
            string minor = null;
            string versionNumber = null;
            string latestVersionNumber = null;
            string latestVersion;
            string V4322;
            string V50727;

            try
            {
                frameworkKey = Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\.NetFramework\policy");
                availableVersions = new ArrayList();
                vStrArray = frameworkKey.GetSubKeyNames();
                for (int i = 0; i < vStrArray.Length; i = i + 1)
                {
                    if (!vStrArray[i].StartsWith("v"))
                    {
                        continue;
                    }
                    tempDispStr = vStrArray[i].Substring(1);
                    temp = ".";
                    tempChar = temp.ToCharArray();
                    versModified = tempDispStr.Split(tempChar);
                    if (versModified.Length != 2)
                    {
                        continue;
                    }

                    // check whether it is a valid version number
                    int iTemp = -1;
                    int iTemp1 = -1;
                    try
                    {
                        iTemp = System.Convert.ToInt16(versModified[0]);
                        iTemp1 = System.Convert.ToInt16(versModified[1]);
                    }
                    catch (FormatException)
                    {
                        continue;
                    }

                    // Both values start at -1, so a subkey whose part parses as -1, such as
                    // "v-1.0", is dropped as well.
                    if ((iTemp != -1) && (iTemp1 != -1))
                    {
                        major = Convert.ToString(iTemp);
                        minor = Convert.ToString(iTemp1);
                        availableVersions.Add("v" + major + "." + minor);
                    }
                }
                // With exactly one version, that version is returned as it is, without the build
                // lookup used in the branch below.
                if (availableVersions.Count == 1)
                {
                    retVal = availableVersions[0] as string;
                    return retVal;
                }

                // user multiple versions, get the latest
                else if (availableVersions.Count > 1)
                {
                    // Linear scan for the maximum using CompareFileVersion. A later entry replaces
                    // the current one only when the comparison reports the current one as smaller,
                    // so among equal versions the first one found is kept.
                    latestVersion = availableVersions[0] as string;
                    latestVersionNumber = latestVersion.Substring(1);
                    for (int j = 1; j < availableVersions.Count; j = j + 1)
                    {
                        version = availableVersions[j] as string;
                        versionNumber = version.Substring(1);
                        if (DirectShowUtils.Instance().CompareFileVersion(latestVersionNumber, versionNumber) < 0)
                        {
                            latestVersion = version;
                            latestVersionNumber = version.Substring(1);
                        }
                    }

                    temp = @"Software\Microsoft\.NetFramework\policy\" + latestVersion;
                    tempKey = Registry.LocalMachine.OpenSubKey(temp);
                    if (tempKey != null)
                    {
                        try
                        {
                            // Only v1.1 and v2.0 get a build suffix, and only when a string value
                            // named after the build exists under that version's key. Otherwise, or
                            // when reading it fails, the bare "vM.m" name is returned.
                            if (latestVersion.Equals("v1.1"))
                            {
                                V4322 = tempKey.GetValue("4322") as string;
                                if (V4322 != null)
                                {
                                    retVal = "v1.1.4322";
                                    return retVal;
                                }
                            }
                            else if (latestVersion.Equals("v2.0"))
                            {
                                V50727 = tempKey.GetValue("50727") as string;
                                if (V50727 != null)
                                {
                                    retVal = "v2.0.50727";
                                    return retVal;
                                }
                            }
                        }
                        catch (Exception)
                        {
                            // It's fine, 
                            // we will just display the version number as in registry
                        }
                        finally
                        {
                            if (tempKey != null)
                            {
                                tempKey.Close();
                            }
                        }
                    }
                    retVal = latestVersion;
                    return retVal;
                }
                else
                {
                    retVal = "N/A";
                    return retVal;
                }
            }
            catch (Exception ex)
            {
                exp = ex;
                Logger.Log(exp.ToString());
                return "N/A";
            }
            finally
            {
                if (frameworkKey != null)
                {
                    frameworkKey.Close();
                }
            }
        }

        /// <summary>
        /// Removes tuner keys that no longer match the detected hardware. First, entries under the
        /// old prefix are deleted by ID from 1 up to the number of entries ReadTunerList returns
        /// for that prefix. Then the subkeys with the current prefix are scanned, and any whose
        /// number is above numberOfTunersDetected is deleted. With 2 tuners detected, numbers 1 and
        /// 2 stay and 3 goes.
        /// </summary>
        public void CheckAndDeleteUnmountedDVR(byte numberOfTunersDetected)
        {
            string[] subkeys = null;
            string oldDVRSubKeyPrefix;
            string prefix;
            byte oldTunerCount;
            RegistryKey regKey;
            string numValue = null;
            byte tempVal;
            Exception exp = null, exp1 = null;

            Logger.LnLog("CheckAndDeleteUnmountedDVR...");
            Logger.Log(string.Format("numberOfTunersDetected: {0}", numberOfTunersDetected.ToString()));

            oldDVRSubKeyPrefix = Constants.REG_TUNER_REG_PREFIX_OLD;
            oldTunerCount = (byte)this.ReadTunerList(oldDVRSubKeyPrefix).Count;

            // remove the tuner entries registered with the old prefix
            for (byte index = 1; index <= oldTunerCount; index = unchecked((byte)(index + 1)))
            {
                this.RemoveCaptureDevice(index, oldDVRSubKeyPrefix);
            }

            prefix = Constants.REG_TUNER_REG_PREFIX;
            regKey = Registry.LocalMachine.OpenSubKey(DirectShowUtils.appRegistryKey, false);

            // enumerate all the subkeys,
            // in case the user manually selects to not use some of the 
            // tuners that we initially detected and created registry for.
            if (regKey == null)
            {
                return;
            }

            try
            {
                // GetSubKeyNames returns an array snapshot, so deleting keys during the loop
                // through a separate handle does not disturb the iteration.
                subkeys = regKey.GetSubKeyNames();
                for (int i = 0; i < subkeys.Length; i = i + 1)
                {
                    // IsMatch is not anchored and treats the prefix as a pattern, so any name
                    // containing the prefix followed by a digit passes; Substring then assumes the
                    // prefix sits at the start. For the prefix followed by "12", the remainder
                    // "12" becomes byte 12. A remainder such as "3a" or "300" fails ToByte, and
                    // the failure is logged and skipped.
                    if (System.Text.RegularExpressions.Regex.IsMatch(subkeys[i], prefix + "[0-9]"))
                    {
                        numValue = subkeys[i].Substring(prefix.Length);
                        try
                        {
                            tempVal = System.Convert.ToByte(numValue);
                            if (tempVal > numberOfTunersDetected)
                            {
                                this.RemoveCaptureDevice(tempVal, prefix);
                            }
                        }
                        catch (Exception ex)
                        {
                            exp = ex;
                            Logger.LogException(exp);
                            continue;
                        }

                    }
                }
            }
            catch (Exception ex)
            {
                exp1 = ex;
                Logger.Log(exp1.ToString());
            }
            finally
            {
                if (regKey != null)
                {
                    regKey.Close();
                }
            }
        }

        /// <summary>
        /// Deletes the subkey named by the prefix plus the ID (ID 3 gives the prefix followed by
        /// "3") together with everything under it. If the application key cannot be opened, nothing
        /// happens. A missing subkey makes DeleteSubKeyTree throw, and that is only logged.
        /// </summary>
        public void RemoveCaptureDevice(byte tunerFriendlyID, string tunerNamePrefix)
        {
            RegistryKey regKey;
            Exception exp = null;
            regKey = Registry.LocalMachine.OpenSubKey(DirectShowUtils.appRegistryKey, true);
            if (regKey != null)
            {
                string key = tunerNamePrefix + tunerFriendlyID.ToString();
                try
                {
                    regKey.DeleteSubKeyTree(key);
                    Logger.Log(string.Format("One capture device in registyr is removed, tuner friendly: {0}", tunerFriendlyID));
                }
                catch (Exception ex)
                {
                    exp = ex;
                    Logger.Log(exp.ToString());
                }
                finally
                {
                    if (regKey != null)
                    {
                        regKey.Close();
                    }
                }
            }
        }

        /// <summary>
        /// Writes a fixed set of decoder options into an existing HKCU key. It does not create the
        /// key and returns false when the key is absent. Values are passed as strings with kind
        /// DWord, which SetValue converts to 32-bit integers, so "40" is stored as DWORD 40. A
        /// failed write stops the sequence: earlier values stay written and the method returns
        /// false.
        /// </summary>
        public bool ConfigDivXDecoderProperty()
        {
            RegistryKey divXRegKey = null;
            uint val;
            Exception exp = null;
            Logger.LnLog("ConfigDivXDecoderProperty...");
            try
            {
                divXRegKey = Registry.CurrentUser.OpenSubKey(@"Software\DivXNetworks\DivX4Windows", true);
                if (divXRegKey == null)
                {
                    Logger.Log("Could not open Divx registry!");
                    return false;
                }

                Logger.Log("Disabling 'Extended Overlay Mode'...");
                val = 0;
                divXRegKey.SetValue("Extended Overlay Mode", Convert.ToString(val), RegistryValueKind.DWord);
                Logger.Log("Enabling 'support decoding Gneric MPEG-4 video'...");
                val = 1;
                divXRegKey.SetValue("Support Generic Mpeg-4", Convert.ToString(val), RegistryValueKind.DWord);
                Logger.Log("Enabling 'Smooth Playback'...");
                val = 1;
                divXRegKey.SetValue("Smooth Playback", Convert.ToString(val), RegistryValueKind.DWord);
                Logger.Log("Enable 'Post Processing'...");
                val = 0;
                divXRegKey.SetValue("Disable PP", Convert.ToString(val), RegistryValueKind.DWord);
                Logger.Log("Enable 'Automatic deblocking'...");
                val = 1;
                divXRegKey.SetValue("Auto PP", Convert.ToString(val), RegistryValueKind.DWord);
                Logger.Log("Set 'Auto PP Level' to 40...");
                val = 40;
                divXRegKey.SetValue("Auto PP Level", Convert.ToString(val), RegistryValueKind.DWord);
                Logger.Log("Set 'Dering PP Level' to 0...");
                val = 0;
                divXRegKey.SetValue("Dering PP Level", Convert.ToString(val), RegistryValueKind.DWord);
                Logger.Log("Set 'Deblock PP Level' to 0...");
                val = 0;
                divXRegKey.SetValue("Deblock PP Level", Convert.ToString(val), RegistryValueKind.DWord);
                Logger.Log("Disable logo...");
                val = 1;
                divXRegKey.SetValue("Disable Logo", Convert.ToString(val), RegistryValueKind.DWord);
                return true;
            }
            catch (Exception ex)
            {
                exp = ex;
                Logger.LnLog(string.Format("Encountered an exception in ConfigDivXDecoderProperty.\r\n{0}", exp.ToString()));
                return false;
            }
            finally
            {
                if (divXRegKey != null)
                {
                    divXRegKey.Close();
                }
            }
        }

        /// <summary>
        /// Adds three name-to-executable entries to an exclusion list under HKLM, but only when
        /// that key already exists. Every exception is swallowed, so a lack of write access to HKLM
        /// passes without a trace.
        /// </summary>
        public void DisableDivXToolBarIcon()
        {
            RegistryKey divXRegKey = null;
            try
            {
                divXRegKey = Registry.LocalMachine.OpenSubKey(@"Software\DivXNetworks\DivX\SMExclusions", true);

                if (divXRegKey != null)
                {
                    divXRegKey.SetValue("ElvaRia Server", "MellaLix.exe");

                    divXRegKey.SetValue("ElvaRia Library", "RenvoVel.exe");

                    divXRegKey.SetValue("ElvaRia 24-7 Manager", "TalmeNexManager.exe");
                }
            }
            catch (Exception) {}
            finally
            {
                if (divXRegKey != null)
                {
                    divXRegKey.Close();
                }
            }
        }

        /// <summary>
        /// Returns the trimmed Ident value of the media-center key under HKLM. It gives null when
        /// the key or value is missing, when the value is not a string, or when the value is blank.
        /// </summary>
        public string ReadMCEVersion()
        {
            string str = null;
            // Check Media Center version and edition
            RegistryKey personalRegKey = Registry.LocalMachine.OpenSubKey(
                "SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Media Center");
            if (personalRegKey == null)
            {
                return null;
            }

            str = null;
            try
            {
                str = personalRegKey.GetValue("Ident") as string;
                if (str == null || str.Trim().Equals(string.Empty))
                {
                    return null;
                }
            }
            catch (Exception)
            {
                Logger.Log("Could not read Ident registry value.");
            }
            finally
            {
                if (personalRegKey != null)
                {
                    personalRegKey.Close();
                }
            }
            return str.Trim();
        }

        /// <summary>
        /// Same read pattern as ReadCVLibraryRegistry, against the codec key: a missing key or
        /// value, a non-string value or a GetValue failure gives null.
        /// </summary>
        public string ReadCVCodecRegistry(string keyName)
        {
            RegistryKey CVCodecRegKey = null;
            object regValue = null;
            CVCodecRegKey = Registry.LocalMachine.OpenSubKey(Constants.REG_SUBKEY_CV_CODEC);
            if (CVCodecRegKey == null)
            {
                // OK if not there
                return null;
            }
            try
            {
                regValue = CVCodecRegKey.GetValue(keyName);
                if (regValue == null)
                {
                    return null;
                }
                else
                {
                    return regValue as string;
                }
            }
            catch (Exception)
            {
                return null;
            }
            finally
            {
                if (CVCodecRegKey != null)
                {
                    CVCodecRegKey.Close();
                }
                if (Registry.LocalMachine != null)
                {
                    Registry.LocalMachine.Close();
                }
            }
        }

        /// <summary>
        /// Per-tuner write. Opening writable creates the tuner key, and the application chain above
        /// it, when they are missing, so the value lands in the tuner key rather than at
        /// application level. There is no catch: an exception from SetValue reaches the caller
        /// after the key is closed and "Write done." is logged.
        /// </summary>
        public void Write(byte tunerFriendlyID, string regKey, object regValue, RegistryValueKind rvk)
        {
            RegistryKey elvaRiaRegKey = null;
            try
            {
                Logger.LnLog("Write...");
                Logger.Log(string.Format("Application source: {0}", DirectShowUtils.appSrc.ToString()));
                Logger.Log(string.Format("Tuner friendly ID: {0}", tunerFriendlyID.ToString()));
                Logger.Log(string.Format("Registry key: {0}", regKey));
                Logger.Log(string.Format("Type: {0}", Enum.GetName(typeof(RegistryValueKind), rvk)));
                if ((regKey == null) || (regValue == null) || (!DirectShowUtils.Instance().IsValidTunerFriendlyID(tunerFriendlyID)))
                {
                    DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Detected invalid parameter whilst writing a registry value!");
                }
                if (rvk == RegistryValueKind.String || rvk == RegistryValueKind.DWord ||
                    rvk == RegistryValueKind.QWord)
                {
                    // The as-cast logs only string values; a boxed int passed with kind DWord logs
                    // as empty text.
                    Logger.Log(string.Format("Value: {0}", regValue as string));
                }
                elvaRiaRegKey = this.CheckAndOpenElvaRiaSubKey(tunerFriendlyID, true);
                if (elvaRiaRegKey == null)
                {
                    DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Could not open a registry!");
                }
                // SetValue with an explicit kind converts the object to that kind, so a string "1"
                // with kind DWord is stored as the number 1, and a value that cannot be converted
                // throws.
                elvaRiaRegKey.SetValue(regKey, regValue, rvk);
            }
            finally
            {
                if (elvaRiaRegKey != null)
                {
                    elvaRiaRegKey.Close();
                }
                Logger.LogLn("Write done.");
            }
        }

        /// <summary>
        /// Convenience overload that stores regValue as REG_SZ in the tuner key.
        /// </summary>
        public void Write(byte tunerFriendlyID, string regKey, string regValue)
        {
            this.Write(tunerFriendlyID, regKey, regValue, RegistryValueKind.String);
        }

        /// <summary>
        /// Application-level write with the same rules as the per-tuner overload: the key chain is
        /// created when missing, and exceptions from SetValue go to the caller.
        /// </summary>
        public void Write(string regKey, object regValue, RegistryValueKind rvk)
        {
            RegistryKey elvaRiaRegKey = null;
            try
            {
                Logger.LnLog("Write...");
                if (regKey == null || regValue == null)
                {
                    DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Detected invalid parameter whilst writing a registry value!");
                }
                Logger.Log(string.Format("Application source: {0}", DirectShowUtils.appSrc.ToString()));
                Logger.Log(string.Format("Key: {0}", regKey));
                Logger.Log(string.Format("Type: {0}", Enum.GetName(typeof(RegistryValueKind), rvk)));
                if (rvk == RegistryValueKind.String || rvk == RegistryValueKind.DWord ||
                    rvk == RegistryValueKind.QWord)
                {
                    Logger.Log(string.Format("Value: {0}", regValue as string));
                }

                elvaRiaRegKey = this.CheckAndOpenElvaRiaSubKey(true);
                if (elvaRiaRegKey == null)
                {
                    DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Could not open a registry!");
                }
                elvaRiaRegKey.SetValue(regKey, regValue, rvk);
            }
            finally
            {
                if (elvaRiaRegKey != null)
                {
                    elvaRiaRegKey.Close();
                }
                Logger.LogLn("Write done.");
            }
        }

        /// <summary>
        /// Convenience overload that stores a REG_SZ at application level.
        /// </summary>
        public void Write(string regKey, string regValue)
        {
            this.Write(regKey, regValue, RegistryValueKind.String);
        }

        /// <summary>
        /// Writes a string into the library key under HKLM, creating that key under the vendor root
        /// when it is missing. Null arguments are passed to HandleRecorderException before any key
        /// is opened. The vendor root itself is not created here, so a missing root also goes to
        /// HandleRecorderException. Exceptions are rethrown after the handle is closed.
        /// </summary>
        public void WriteCVLibraryRegistryValue(string regKey, string regValue)
        {
            RegistryKey CVLibRegKey = null;
            string key = null;
            Exception exp = null;
            string cvLibName = null;
            CVLibRegKey = null;
            exp = null;
            try
            {
                Logger.LnLog("WriteCVLibraryRegistryValue...");
                if (regKey == null || regValue == null)
                {
                    DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Invalid registry key/value!");
                }
                Logger.Log(string.Format("Application source: {0}", DirectShowUtils.appSrc.ToString()));
                Logger.Log(string.Format("Registry key-value: {0}-{1}", regKey, regValue));
                key = Constants.REG_SUBKEY_CV_Library;
                cvLibName = Constants.REG_SUBKEY_NAME_CV_LIBRARY;
                CVLibRegKey = Registry.LocalMachine.OpenSubKey(key, true);
                if (CVLibRegKey == null)
                {

                    CVLibRegKey = Registry.LocalMachine.OpenSubKey(Constants.REG_SUBKEY_ElvaRia, true);
                    if (CVLibRegKey == null)
                    {
                        DirectShowUtils.HandleRecorderException(Constants.E_FAIL, string.Format("Could not open ElvaRia registry entry!"));
                    }
                    // This assumes the library key sits directly under the ElvaRia key. The
                    // library key is then reopened by its full path so the value lands in it.
                    CVLibRegKey.CreateSubKey(cvLibName);
                    CVLibRegKey = Registry.LocalMachine.OpenSubKey(key, true);
                }
                // Passing a string without a kind makes SetValue store REG_SZ.
                CVLibRegKey.SetValue(regKey, regValue);
            }
            catch (Exception ex)
            {
                exp = ex;
                throw exp;
            }
            finally
            {
                if (CVLibRegKey != null)
                {
                    CVLibRegKey.Close();
                }
                Logger.LogLn("WriteCVLibraryRegistryValue done.");
            }
        }

        /// <summary>
        /// Writes an integer into the key3 path under HKCU, building the three levels on demand. It
        /// tries the deepest key first, then each parent in turn. From the first level that opens,
        /// it creates the next child and reopens by full path, down to the target. Example: if only
        /// intelRegSubKey exists, the key3 and key2 opens fail, intelRegSubKey opens, subKeyName2
        /// and then subKeyName3 are created, and the value is set. An int passed to SetValue
        /// without a kind is stored as REG_DWORD.
        /// </summary>
        public void WriteIntelAVCEncoderOutputFPS(string regKey, int regValue)
        {
            RegistryKey H264RegKey = null;
            string intelAVCEncoderRegSubKey, intelSDKFilterRegSubKey, intelRegSubKey, currentUserReg, key2, key3, subKeyName, subKeyName2, subKeyName3;
            Exception exp = null;
            H264RegKey = null;
            try
            {
                Logger.LnLog("SetIntelAVCEncoderOutputFPS...");
                if (regKey == null)
                {
                    DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Invalid registry key/value!");
                }
                Logger.Log(string.Format("Key: {0}", regKey));
                Logger.Log(string.Format("Value: {0}", regValue.ToString()));
                currentUserReg = "Software";                  // For HKEY_CURRENT_USER\\Software
                subKeyName = "Intel";                // For Software\\Intel
                subKeyName2 = @"Media SDK Sample Filters"; // For Software\Intel\Media SDK Sample Filters
                subKeyName3 = @"H264 Encoder";             // For Software\Intel\Media SDK Sample Filters\H264 Encoder
                // Path.Combine joins with the directory separator, which on Windows is the
                // backslash that registry paths use, so key3 is "Software" followed by the three
                // names, all separated by backslashes.
                intelRegSubKey = Path.Combine(currentUserReg, subKeyName);
                key2 = Path.Combine(currentUserReg, Path.Combine(subKeyName, subKeyName2));
                key3 = Path.Combine(currentUserReg, Path.Combine(subKeyName, Path.Combine(subKeyName2, subKeyName3)));
                H264RegKey = Registry.CurrentUser.OpenSubKey(key3, true);
                if (H264RegKey == null)
                {
                    Logger.Log(string.Format("Could not open registry key: {0}", (key3)));
                    H264RegKey = Registry.CurrentUser.OpenSubKey(key2, true);
                    if (H264RegKey == null)
                    {
                        Logger.Log(string.Format("Could not open registry key: {0}", (key2)));
                        H264RegKey = Registry.CurrentUser.OpenSubKey(intelRegSubKey, true);
                        if (H264RegKey == null)
                        {
                            Logger.Log(string.Format("Could not open registry key: {0}", (intelRegSubKey)));
                            // CurrentUser Software
                            H264RegKey = Registry.CurrentUser.OpenSubKey(currentUserReg, true);
                            H264RegKey.CreateSubKey(subKeyName);
                            H264RegKey = Registry.CurrentUser.OpenSubKey(intelRegSubKey, true);
                        }

                        // Intel
                        H264RegKey.CreateSubKey(subKeyName2);
                        H264RegKey = Registry.CurrentUser.OpenSubKey(key2, true);
                    }
                    // Media SDK Sample Filters
                    H264RegKey.CreateSubKey(subKeyName3);
                    H264RegKey = Registry.CurrentUser.OpenSubKey(key3, true);
                }
                // H264 Encoder
                H264RegKey.SetValue(regKey, regValue);
            }
            catch (Exception ex)
            {
                exp = ex;
                throw exp;
            }
            finally
            {
                if (H264RegKey != null)
                {
                    H264RegKey.Close();
                }
            }
        }

        /// <summary>
        /// Maps the enum to its stored text. Every member not listed in the switch, Intel_SW
        /// included, stores REG_MP4_ENCODER_VALUE_INTEL_SW. ReadMP4Encoder maps the four stored
        /// strings back to their members.
        /// </summary>
        public void WriteMP4Encoder(H264Encoder newValue)
        {
            Logger.LnLog("WriteMP4Encoder...");
            Logger.Log(string.Format("newValue: {0}", Enum.GetName(typeof(H264Encoder), newValue)));

            string value = Constants.REG_MP4_ENCODER_VALUE_INTEL_SW;
            switch (newValue)
            {
                case H264Encoder.Elecard:
                    value = Constants.REG_MP4_ENCODER_VALUE_ELECARD;
                    break;
                case H264Encoder.Mainconcept:
                    value = Constants.REG_MP4_ENCODER_VALUE_MAINCONCEPT;
                    break;
                case H264Encoder.Intel_HW:
                    value = Constants.REG_MP4_ENCODER_VALUE_INTEL_HW;
                    break;
            }

            string key = Constants.REG_MP4_ENCODER_NAME;
            this.Write(key, value, RegistryValueKind.String);
            Logger.LogLn("WriteMP4Encoder DONE.");
        }

        /// <summary>
        /// Removes one value from the encoder key under HKCU. A missing value is ignored because
        /// DeleteValue is called with throwOnMissingValue false, but a missing key goes to
        /// HandleRecorderException. Exceptions are rethrown to the caller.
        /// </summary>
        public void DeleteIntelAVCEncoderOutputFPS(string regKey)
        {
            RegistryKey H264RegKey = null;
            Exception exp = null;
            H264RegKey = null;
            try
            {
                Logger.LnLog("DeleteIntelAVCEncoderOutputFPS...");
                if (regKey == null)
                {
                    DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Invalid registry key/value!");
                }
                string currentUserReg = "Software";                  // For HKEY_CURRENT_USER\\Software
                string subKeyName = "Intel";                // For Software\\Intel
                string subKeyName2 = @"Media SDK Sample Filters"; // For Software\Intel\Media SDK Sample Filters
                string subKeyName3 = @"H264 Encoder";             // For Software\Intel\Media SDK Sample Filters\H264 Encoder
                string key3 = Path.Combine(currentUserReg, Path.Combine(subKeyName, Path.Combine(subKeyName2, subKeyName3)));
                H264RegKey = Registry.CurrentUser.OpenSubKey(key3, true);
                if (H264RegKey == null)
                {
                    DirectShowUtils.HandleRecorderException(Constants.E_FAIL, string.Format("Could not find registry to delete!"));
                }
                H264RegKey.DeleteValue(regKey, false);
            }
            catch (Exception ex)
            {
                exp = ex;
                throw exp;
            }
            finally
            {
                if (H264RegKey != null)
                {
                    H264RegKey.Close();
                }
            }
        }

        #region Common Methods

        /// <summary>
        /// Builds the full HKLM path of a tuner key: the application key, then "\T", then the ID,
        /// so ID 2 gives appRegistryKey + "\T2". Every application source listed in the switch maps
        /// to the same "\T" marker. Other sources, and IDs that IsValidTunerFriendlyID refuses, go
        /// to HandleRecorderException.
        /// </summary>
        public string GetCVRegistryForTuner(byte tunerFriendlyID)
        {
            string subkey = null;
            if (!(DirectShowUtils.Instance().IsValidTunerFriendlyID(tunerFriendlyID)))
            {
                DirectShowUtils.HandleRecorderException(
                    Constants.E_FAIL,
                    "Invalid registry key/value!");
            }

            switch (DirectShowUtils.appSrc)
            {
                case ApplicationSource.CVPro:
                case ApplicationSource.CVStudio:
                case ApplicationSource.CVService:
                case ApplicationSource.CVScheduler:
                case ApplicationSource.CV247Manager:
                case ApplicationSource.CVLive:
                case ApplicationSource.DVR:
                case ApplicationSource.OBLETRA:
                    subkey = @"\" + "T";
                    break;
                default:
                    DirectShowUtils.HandleRecorderException(
                        Constants.E_FAIL,
                        "Detected unsupported application source!");
                    break;
            }
            subkey = DirectShowUtils.appRegistryKey + subkey + tunerFriendlyID.ToString();
            return subkey;

        }

        /// <summary>
        /// Sets a scan flag of "1" on every tuner key whose stored tuner name equals
        /// scannedTunerName, ignoring case. It returns, as strings, the positions of those keys in
        /// the GetSubKeyNames array. A position is not the tuner number: with subkeys ["Settings",
        /// "T1", "T2"] a match on T2 returns "2", but with ["T1", "T2"] it returns "1". There is no
        /// catch, so failures, including a missing application key, reach the caller.
        /// </summary>
        public List<string> CheckAndWriteScanFlag(string scannedTunerName)
        {
            Logger.LogLn(string.Format("scannedTunerName: {0}", scannedTunerName));
            RegistryKey regKey = null, regTunerKey = null;
            List<string> retVal = new List<string>();

            try
            {
                regKey = Registry.LocalMachine.OpenSubKey(DirectShowUtils.appRegistryKey, true);
                string[] vStrArray = regKey.GetSubKeyNames();

                for (int i = 0; i < vStrArray.Length; i = i + 1)
                {
                    // The pattern is not anchored, so any subkey name containing T followed by a
                    // digit qualifies, not only names of the form T plus a number.
                    if (System.Text.RegularExpressions.Regex.IsMatch(vStrArray[i], @"T[0-9]"))
                    {
                        regTunerKey = regKey.OpenSubKey(vStrArray[i], true);
                        if (regTunerKey != null)
                        {
                            object tempRegVal = regTunerKey.GetValue(Constants.REG_TUNER_NAME);
                            if (tempRegVal != null &&
                                (tempRegVal as string).Equals(scannedTunerName, StringComparison.OrdinalIgnoreCase))
                            {
                                regTunerKey.SetValue(Constants.REG_TUNER_FREEVIEW_SCAN, "1");
                                retVal.Add(i.ToString());
                            }
                            // Each tuner handle is closed and cleared inside the loop, so the
                            // finally block only has to close a handle left open by an exception
                            // in mid-iteration.
                            regTunerKey.Close();
                            regTunerKey = null;
                        }
                    }
                }
                return retVal;
            }
            finally
            {
                if (regTunerKey != null)
                {
                    regTunerKey.Close();
                }
                if (regKey != null)
                {
                    regKey.Close();
                }
                Logger.LogLn("Read done.");
            }
        }

        /// <summary>
        /// Only the string "1", after trimming, means true. A missing value, "0", "true" or a DWORD
        /// all give false. The same rule drives the Is...Enabled getters below.
        /// </summary>
        public bool ReadLocalExport()
        {
            Logger.LnLog("ReadLocalExport...");
            bool retVal = false;
            string regKey = Constants.REG_LOCAL_EXPORT;
            string str = ReadRaw(regKey) as string;
            if (str != null && str.Trim().Equals("1"))
            {
                retVal = true;
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_LOCAL_EXPORT, retVal.ToString()));
            Logger.LogLn("ReadLocalExport DONE.");
            return retVal;
        }

        /// <summary>
        /// Stores the flag as REG_SZ "1" or "0" at application level, the form that ReadLocalExport
        /// checks for.
        /// </summary>
        public void WriteLocalExport(bool newValue)
        {
            Logger.LnLog("WriteLocalExport...");
            string value;
            if (newValue)
            {
                value = @"1";
            }
            else
            {
                value = @"0";
            }

            string regKey = Constants.REG_LOCAL_EXPORT;
            this.Write(regKey, value, RegistryValueKind.String);
            Logger.LogLn("WriteLocalExport DONE.");
        }

        /// <summary>
        /// Falls back to CVHigh_240p_BL only when the value is missing. Enum.TryParse is
        /// case-sensitive and sets its out argument to the enum's zero value on failure, so an
        /// unrecognised string yields that zero member, not the fallback. A numeric string such as
        /// "3" parses to (MP4Profiles)3 even if no member has that value.
        /// </summary>
        public MP4Profiles ReadMP4Profile()
        {
            Logger.LnLog("ReadMP4Profile...");
            MP4Profiles retVal = MP4Profiles.CVHigh_240p_BL;
            string regKey = Constants.REG_MP4_ENCODE_PROFILE;
            string str = ReadRaw(regKey) as string;
            if (str != null)
            {
                Enum.TryParse(str, out retVal);
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_MP4_ENCODE_PROFILE, Enum.GetName(typeof(MP4Profiles), retVal)));
            Logger.LogLn("ReadMP4Profile DONE.");
            return retVal;
        }

        /// <summary>
        /// Same parsing rules as ReadMP4Profile, applied to the local-export profile value.
        /// </summary>
        public MP4Profiles ReadMP4ProfileExport()
        {
            Logger.LnLog("ReadMP4ProfileExport...");
            MP4Profiles retVal = MP4Profiles.CVHigh_240p_BL;
            string regKey = Constants.REG_MP4_ENCODE_PROFILE_LOCAL_EXPORT;
            string str = ReadRaw(regKey) as string;
            if (str != null)
            {
                Enum.TryParse(str, out retVal);
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_MP4_ENCODE_PROFILE_LOCAL_EXPORT, Enum.GetName(typeof(MP4Profiles), retVal)));
            Logger.LogLn("ReadMP4ProfileExport DONE.");
            return retVal;
        }

        /// <summary>
        /// Stores the member name, the form that ReadMP4Profile parses back. An undefined enum
        /// value has no name, so a null value reaches Write, which refers it to
        /// HandleRecorderException.
        /// </summary>
        public void WriteMP4Profile(MP4Profiles newValue)
        {
            Logger.LnLog("WriteMP4Profile...");
            string value = Enum.GetName(typeof(MP4Profiles), newValue);
            string regKey = Constants.REG_MP4_ENCODE_PROFILE;
            this.Write(regKey, value, RegistryValueKind.String);
            Logger.LogLn("WriteMP4Profile DONE.");
        }

        public void WriteMP4ProfileExport(MP4Profiles newValue)
        {
            Logger.LnLog("WriteMP4ProfileExport...");
            string value = Enum.GetName(typeof(MP4Profiles), newValue);
            string regKey = Constants.REG_MP4_ENCODE_PROFILE_LOCAL_EXPORT;
            this.Write(regKey, value, RegistryValueKind.String);
            Logger.LogLn("WriteMP4ProfileExport DONE.");
        }

        /// <summary>
        /// Stores the enum's underlying number as text, not its name, so a member whose value is
        /// 128 is written as "128".
        /// </summary>
        public void WriteMP3OutputBitrate(AudioBitrates newValue)
        {
            Logger.LnLog("WriteMP3OutputBitrate...");
            string value;
            value = ((int)newValue).ToString();
            string regKey = Constants.REG_MP3_OUTPUT_BITRATE;
            this.Write(regKey, value, RegistryValueKind.String);
            Logger.LogLn("WriteMP3OutputBitrate DONE.");
        }

        /// <summary>
        /// A stored "1" selects VideoEncoder.XviD; anything else, including a missing value, keeps
        /// VideoEncoder.DivX.
        /// </summary>
        public VideoEncoder ReadAVIVideoEncoder()
        {
            Logger.LnLog("ReadAVIVideoEncoder...");
            VideoEncoder retVal;
            string regKey = Constants.REG_UseXvidEncoder;
            string str = ReadRaw(regKey) as string;
            retVal = VideoEncoder.DivX;
            if (str != null && str.Trim().Equals("1"))
            {
                retVal = VideoEncoder.XviD;
            }
            Logger.Log(string.Format("AVI video encoder to use: {0}.", retVal.ToString()));
            Logger.LogLn("ReadAVIVideoEncoder DONE.");
            return retVal;
        }

        /// <summary>
        /// Starts from maxHeight and changes it only when the value exists. Convert.ToUInt32 throws
        /// on non-numeric text, and that exception reaches the caller. The parsed number goes
        /// through GetVideoOutputHeight and the result is capped, so with maxHeight 576 a mapped
        /// height of 720 comes back as 576.
        /// </summary>
        public uint ReadOutputHeight(uint maxHeight)
        {
            Logger.LnLog("ReadOutputHeight...");
            uint outputHeight = maxHeight;
            string regKey = Constants.REG_OUTPUT_HEIGHT;
            string regValue = ReadRaw(regKey) as string;
            if (regValue != null)
            {
                uint tempVal = Convert.ToUInt32(regValue);
                Logger.Log(string.Format("{0} value: {1}", Constants.REG_OUTPUT_HEIGHT, tempVal.ToString()));
                outputHeight = DirectShowUtils.Instance().GetVideoOutputHeight(tempVal);
                if (outputHeight > maxHeight)
                {
                    outputHeight = maxHeight;
                }
            }
            Logger.LogLn("ReadOutputHeight DONE.");
            return outputHeight;
        }

        /// <summary>
        /// Application-level flag; true only for a trimmed "1".
        /// </summary>
        public bool IsColossusEnabled()
        {
            Logger.LnLog("IsColossusEnabled...");            
            bool retVal = false;
            string regKey = Constants.REG_COLOSSUS_ENABLED;
            string str = ReadRaw(regKey) as string;
            if (str != null && str.Trim().Equals("1"))
            {
                retVal = true;
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_COLOSSUS_ENABLED, retVal.ToString()));
            Logger.LogLn("IsColossusEnabled DONE.");
            return retVal;
        }

        public bool IsColossus2Enabled()
        {
            Logger.LnLog("IsColossus2Enabled...");
            bool retVal = false;
            string regKey = Constants.REG_COLOSSUS2_ENABLED;
            string str = ReadRaw(regKey) as string;
            if (str != null && str.Trim().Equals("1"))
            {
                retVal = true;
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_COLOSSUS2_ENABLED, retVal.ToString()));
            Logger.LogLn("IsColossus2Enabled DONE.");
            return retVal;
        }

        /// <summary>
        /// Application-level flag under the same "1" rule; a DWORD 1 reads as null and gives false.
        /// </summary>
        public bool IsOutputMP4Enabled()
        {
            Logger.LnLog("IsOutputMP4Enabled...");
            bool retVal = false;
            string regKey = Constants.REG_ENCODING_MP4;
            string str = ReadRaw(regKey) as string;
            if (str != null && str.Trim().Equals("1"))
            {
                retVal = true;
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_ENCODING_MP4, retVal.ToString()));
            Logger.LogLn("IsOutputMP4Enabled DONE.");
            return retVal;
            
        }

        /// <summary>
        /// Falls back to Intel_HW both when the value is missing and when it matches none of the
        /// three strings tested, so the stored hardware constant needs no branch of its own. The
        /// comparison trims and upper-cases both sides.
        /// </summary>
        public H264Encoder ReadMP4Encoder()
        {
            Logger.LnLog("ReadMP4Encoder...");
            H264Encoder retVal = H264Encoder.Intel_HW;
            string regKey = Constants.REG_MP4_ENCODER_NAME;
            string str = this.ReadRaw(regKey) as string;
            if (str != null)
            {
                if (str.Trim().ToUpper().Equals(Constants.REG_MP4_ENCODER_VALUE_ELECARD.ToUpper()))
                {
                    retVal = H264Encoder.Elecard;
                }
                else if (str.Trim().ToUpper().Equals(Constants.REG_MP4_ENCODER_VALUE_MAINCONCEPT.ToUpper()))
                {
                    retVal = H264Encoder.Mainconcept;
                }
                else if (str.Trim().ToUpper().Equals(Constants.REG_MP4_ENCODER_VALUE_INTEL_SW.ToUpper()))
                {
                    retVal = H264Encoder.Intel_SW;
                }
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_MP4_ENCODER_NAME, Enum.GetName(typeof(H264Encoder), retVal)));
            Logger.LogLn("ReadMP4Encoder DONE.");
            return retVal;
        }

        /// <summary>
        /// Application-level flag under the shared "1" rule.
        /// </summary>
        public bool IsTextOverlayEnabled()
        {
            Logger.LnLog("IsTextOverlayEnabled...");
            bool retVal = false;
            string regKey = Constants.REG_OVERLAY_TEXT;
            string str = ReadRaw(regKey) as string;
            if (str != null && str.Trim().Equals("1"))
            {
                retVal = true;
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_OVERLAY_TEXT, retVal.ToString()));
            Logger.LogLn("IsTextOverlayEnabled DONE.");
            return retVal;
        }

        /// <summary>
        /// Returns -1 only when the value is missing. Int32.TryParse sets index to 0 on failure, so
        /// unparsable text gives 0. The lookup falls back to the application-level value when the
        /// tuner key is missing, and read errors are thrown to the caller.
        /// </summary>
        public int GetCompositeInputIndex(byte tunerFriendlyID)
        {
            Logger.LnLog("GetCompositeInputIndex...");
            string str;
            int index = -1;
            string regKey = Constants.REG_DVR_COMPOSITE_INPUT_INDEX.Trim();
            str = this.ReadRaw(tunerFriendlyID, regKey) as string;
            if (str != null)
            {
                Int32.TryParse(str, out index);
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_DVR_COMPOSITE_INPUT_INDEX, index.ToString()));
            Logger.LogLn("GetCompositeInputIndex DONE.");
            return index;
        }

        public bool IsIntelQSVEnabled()
        {
            Logger.LnLog("IsIntelQSVEnabled...");
            bool retVal = false;
            string regKey = Constants.REG_INTEL_QSV;
            string str = ReadRaw(regKey) as string;
            if (str != null && str.Trim().Equals("1"))
            {
                retVal = true;
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_INTEL_QSV, retVal.ToString()));
            Logger.LogLn("IsIntelQSVEnabled DONE.");
            return retVal;
        }

        /// <summary>
        /// Applies the shared "1" rule to the text that ReadIntelH264EncodeHW returns.
        /// </summary>
        public bool IsIntelQSVHWEnabled()
        {
            Logger.LnLog("IsIntelQSVHWEnabled...");
            bool retVal = false;
            string str = this.ReadIntelH264EncodeHW();
            if (str != null && str.Trim().Equals("1"))
            {
                retVal = true;
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_INTEL_H264ENCODE_HW, retVal.ToString()));
            Logger.LogLn("IsIntelQSVHWEnabled DONE.");
            return retVal;
        }

        /// <summary>
        /// Applies the shared "1" rule to the text that ReadHVR2200Fallback returns.
        /// </summary>
        public bool IsHVR2200FallbackEnabled()
        {
            Logger.LnLog("IsHVR2200FallbackEnabled...");
            bool retVal = false;
            string str = this.ReadHVR2200Fallback();
            if (str != null && str.Trim().Equals("1"))
            {
                retVal = true;
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_HVR_2200_FALLBACK, retVal.ToString()));
            Logger.LogLn("IsHVR2200FallbackEnabled DONE.");
            return retVal;
        }

        /// <summary>
        /// Per-tuner flag read through ReadRaw(byte, string): when the tuner key is missing the
        /// application-level value decides, and read errors are thrown to the caller rather than
        /// giving false.
        /// </summary>
        public bool IsIgnoreZeroReceptionEnabled(byte tunerFriendlyID)
        {
            Logger.LnLog("IsIgnoreZeroReceptionEnabled...");
            bool retVal = false;
            string regKey = Constants.REG_IGNORE_ZERO_RECEPTION;
            string str = this.ReadRaw(tunerFriendlyID, regKey) as string;
            if (str != null && str.Trim().Equals("1"))
            {
                retVal = true;
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_IGNORE_ZERO_RECEPTION, retVal.ToString()));
            Logger.LogLn("IsIgnoreZeroReceptionEnabled DONE.");
            return retVal;
        }

        public bool IsVideoTranscodingEnabled()
        {
            Logger.LnLog("IsVideoTranscodingEnabled...");
            bool retVal = false;
            string regKey = Constants.REG_VIDEO_TRANSCODING;
            string str = ReadRaw(regKey) as string;
            if (str != null && str.Trim().Equals("1"))
            {
                retVal = true;
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_VIDEO_TRANSCODING, retVal.ToString()));
            Logger.LogLn("IsVideoTranscodingEnabled DONE.");
            return retVal;
        }

        public bool IsDVBTAudioEnabled()
        {
            Logger.LnLog("IsDVBTAudioEnabled...");
            bool retVal = false;
            string regKey = Constants.REG_DVBT_AUDIO;
            string str = ReadRaw(regKey) as string;
            if (str != null && str.Trim().Equals("1"))
            {
                retVal = true;
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_DVBT_AUDIO, retVal.ToString()));
            Logger.LogLn("IsDVBTAudioEnabled DONE.");
            return retVal;
        }

        public bool IsMatrixMixerEnabled()
        {
            Logger.LnLog("IsMatrixMixerEnabled...");
            bool retVal = false;
            string regKey = Constants.REG_USE_MatrixMixer;
            string str = ReadRaw(regKey) as string;
            if (str != null && str.Trim().Equals("1"))
            {
                retVal = true;
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_USE_MatrixMixer, retVal.ToString()));
            Logger.LogLn("IsMatrixMixerEnabled DONE.");
            return retVal;
        }

        /// <summary>
        /// Application-level flag under the shared "1" rule.
        /// </summary>
        public bool IsLiveStreamingConnected()
        {
            Logger.LnLog("IsLiveStreamingConnected...");
            bool retVal = false;
            string regKey = Constants.REG_247MANAGER_LIVE_STREAMING_CONNECTED;
            string str = ReadRaw(regKey) as string;
            if (str != null && str.Trim().Equals("1"))
            {
                retVal = true;
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_247MANAGER_LIVE_STREAMING_CONNECTED, retVal.ToString()));
            Logger.LogLn("IsLiveStreamingConnected DONE.");
            return retVal;
            
        }

        /// <summary>
        /// True when the tuner's streaming mode is either audio-only or audio-video; each check
        /// calls ReadLiveStreamingMode, so a tuner is read at most twice.
        /// </summary>
        public bool IsLiveStreamingEnabled(byte tunerFriendlyID)
        {
            bool retVal = this.IsLiveStreamingAudioOnlyEnabled(tunerFriendlyID) || this.IsLiveStreamingAudioVideoEnabled(tunerFriendlyID);
            return retVal;
            
        }

        /// <summary>
        /// Checks tuner IDs 1 to GegNumberOfTuners(). The loop index i starts at zero and j = i + 1
        /// is the ID, so with 3 tuners IDs 1, 2 and 3 are checked. After the first hit, the
        /// remaining iterations skip the reads but the loop still runs to the end.
        /// </summary>
        public bool IsLiveStreamingEnabled()
        {
            Logger.LnLog("IsLiveStreamingEnabled...");
            byte i;
            bool retVal = false;
            int numberOfTuners = DirectShowUtils.Instance().GegNumberOfTuners();
            for (i = 0; i < numberOfTuners; i = (byte)(i + 1))
            {
                if (!retVal)
                {
                    byte j = (byte)(i + 1);
                    retVal = this.IsLiveStreamingAudioOnlyEnabled(j) || this.IsLiveStreamingAudioVideoEnabled(j);
                }
            }
            Logger.Log(string.Format("IsLiveStreamingEnabled: {0}", retVal.ToString()));
            Logger.LnLog("IsLiveStreamingEnabled DONE.");
            return retVal;
        }

        public bool IsLiveStreamingAudioOnlyEnabled(byte tunerFriendlyID)
        {
            Logger.LnLog("IsLiveStreamingAudioOnlyEnabled...");
            bool retVal;
            Logger.Log(string.Format("tunerFriendlyID: {0}", tunerFriendlyID.ToString()));
            retVal = ReadLiveStreamingMode(tunerFriendlyID) == LiveStreamingModes.AudioOnly;
            Logger.Log(string.Format("Tuner {0} audio-only streaming: {1}", tunerFriendlyID.ToString(), retVal.ToString()));
            Logger.LogLn("IsLiveStreamingAudioOnlyEnabled DONE.");
            return retVal;
        }

        public bool IsLiveStreamingAudioVideoEnabled(byte tunerFriendlyID)
        {
            Logger.LnLog("IsLiveStreamingAudioVideoEnabled...");
            bool retVal;
            Logger.Log(string.Format("tunerFriendlyID: {0}", tunerFriendlyID.ToString()));
            retVal = ReadLiveStreamingMode(tunerFriendlyID) == LiveStreamingModes.AudioVideo;
            Logger.Log(string.Format("Tuner {0} audio and video streaming: {1}", tunerFriendlyID.ToString(), retVal.ToString()));
            Logger.LogLn("IsLiveStreamingAudioVideoEnabled DONE.");
            return retVal;

        }

        /// <summary>
        /// Per-tuner quality. If the value is absent from the key the read-only opener returns (the
        /// tuner key, or the application key when the tuner key is missing), the application-level
        /// quality is read, which itself writes Low when absent. That result is then written to the
        /// tuner key, creating the key, so after one call both levels hold a value. Unparsable
        /// stored text gives the enum's zero member through TryParse.
        /// </summary>
        public LiveStreamingQuality ReadLiveStreamingQuality(byte tunerFriendlyID)
        {
            Logger.LnLog("ReadLiveStreamingQuality...");
            LiveStreamingQuality retVal;
            Logger.Log(string.Format("Tuner: {0}", tunerFriendlyID.ToString()));
            retVal = LiveStreamingQuality.Low;
            string regKey = Constants.REG_LIVE_STREAMING_QUALITY;
            string str = ReadRaw(tunerFriendlyID, regKey) as string;
            if (str != null)
            {
                Enum.TryParse<LiveStreamingQuality>(str, out retVal);
            }
            else
            {
                // check again whether there is reg value for non tuner friendly id
                retVal = this.ReadLiveStreamingQuality();
                string value = Enum.GetName(typeof(LiveStreamingQuality), retVal);
                string key = Constants.REG_LIVE_STREAMING_QUALITY;
                this.Write(tunerFriendlyID, key, value, RegistryValueKind.String);
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_LIVE_STREAMING_QUALITY, Enum.GetName(typeof(LiveStreamingQuality), retVal)));
            Logger.LogLn("ReadLiveStreamingQuality DONE.");
            return retVal;
        }

        /// <summary>
        /// Application-level quality. A missing value is written back as "Low", so later reads and
        /// the per-tuner seeding find it. Unparsable text gives the zero member and is not
        /// rewritten.
        /// </summary>
        public LiveStreamingQuality ReadLiveStreamingQuality()
        {
            Logger.LnLog("ReadLiveStreamingQuality...");
            LiveStreamingQuality retVal = LiveStreamingQuality.Low;
            string regKey = Constants.REG_LIVE_STREAMING_QUALITY;
            string str = ReadRaw(regKey) as string;
            if (str != null)
            {
                Enum.TryParse<LiveStreamingQuality>(str, out retVal);
            }
            else
            {
                // write back for later use
                string value = Enum.GetName(typeof(LiveStreamingQuality), retVal);
                string key = Constants.REG_LIVE_STREAMING_QUALITY;
                this.Write(key, value, RegistryValueKind.String);
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_LIVE_STREAMING_QUALITY, Enum.GetName(typeof(LiveStreamingQuality), retVal)));
            Logger.LogLn("ReadLiveStreamingQuality DONE.");
            return retVal;
        }

        /// <summary>
        /// Reads the older value name per tuner, with no write-back: a missing value gives Low and
        /// unparsable text gives the zero member.
        /// </summary>
        public LiveStreamingQuality ReadLiveStreamingQuality_legacy(byte tunerFriendlyID)
        {
            Logger.LnLog("ReadLiveStreamingQuality_legacy...");
            LiveStreamingQuality retVal;
            Logger.Log(string.Format("Tuner: {0}", tunerFriendlyID.ToString()));
            retVal = LiveStreamingQuality.Low;
            string regKey = Constants.REG_LIVE_STREAMING_QUALITY_legacy;
            string str = ReadRaw(tunerFriendlyID, regKey) as string;
            if (str != null)
            {
                Enum.TryParse<LiveStreamingQuality>(str, out retVal);
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_LIVE_STREAMING_QUALITY_legacy, Enum.GetName(typeof(LiveStreamingQuality), retVal)));
            Logger.LogLn("ReadLiveStreamingQuality_legacy DONE.");
            return retVal;
        }

        /// <summary>
        /// Application-level form of the legacy read, under the same rules.
        /// </summary>
        public LiveStreamingQuality ReadLiveStreamingQuality_legacy()
        {
            Logger.LnLog("ReadLiveStreamingQuality_legacy...");
            LiveStreamingQuality retVal = LiveStreamingQuality.Low;
            string regKey = Constants.REG_LIVE_STREAMING_QUALITY_legacy;
            string str = ReadRaw(regKey) as string;
            if (str != null)
            {
                Enum.TryParse<LiveStreamingQuality>(str, out retVal);
            }
            Logger.Log(string.Format("{0} value: {1}", Constants.REG_LIVE_STREAMING_QUALITY_legacy, Enum.GetName(typeof(LiveStreamingQuality), retVal)));
            Logger.LogLn("ReadLiveStreamingQuality_legacy DONE.");
            return retVal;
        }

        /// <summary>
        /// Returns defaultPort when the value is missing and writes that port back to the tuner key
        /// as a string. Unparsable or out-of-range text, such as "70000", makes UInt16.TryParse set
        /// 0. Exceptions from Read or Write are logged and return whatever retVal holds, which is
        /// defaultPort once it has been assigned.
        /// </summary>
        public UInt16 ReadLiveStreamingPort(byte tunerFriendlyID, UInt16 defaultPort)
        {
            string str = null;
            Exception exp = null;
            UInt16 retVal = 0;

            try
            {
                LnLog("ReadLiveStreamingPort...");
                Log(string.Format("tunerFriendlyID: {0}", tunerFriendlyID.ToString()));
                retVal = defaultPort;
                // Read goes through ReadRaw(byte, string), which throws on registry errors instead
                // of returning null, so the catch below takes them.
                str = this.Read(tunerFriendlyID, Constants.REG_LIVE_STREAMING_PORT);
                if (str != null)
                {
                    UInt16.TryParse(str, out retVal);
                }
                else   // no registry available, write the default
                {
                    this.Write(tunerFriendlyID, Constants.REG_LIVE_STREAMING_PORT, defaultPort.ToString());
                }
                Log(string.Format("{0} value: {1}", Constants.REG_LIVE_STREAMING_PORT, retVal.ToString()));
                LogLn("ReadLiveStreamingPort DONE.");
                return retVal;
            }
            catch (Exception ex)
            {
                exp = ex;
                Logger.Log(string.Format("Encountered an exception to read live audio streaming port!\r\n{0}", exp.ToString()));
                return retVal;
            }
        }

        /// <summary>
        /// Reads the legacy port with no default and no write-back: a missing value, unparsable
        /// text or a failed read all give 0.
        /// </summary>
        public UInt16 ReadLiveStreamingPort_legacy(byte tunerFriendlyID)
        {
            string str = null;
            Exception exp = null;
            UInt16 retVal = 0;

            try
            {
                LnLog("ReadLiveStreamingPort_legacy...");
                Log(string.Format("tunerFriendlyID: {0}", tunerFriendlyID.ToString()));
                str = this.Read(tunerFriendlyID, Constants.REG_LIVE_STREAMING_PORT_legacy);
                if (str != null)
                {
                    UInt16.TryParse(str, out retVal);
                }
                Log(string.Format("{0} value: {1}", Constants.REG_LIVE_STREAMING_PORT_legacy, retVal.ToString()));
                LogLn("ReadLiveStreamingPort_legacy DONE.");
                return retVal;
            }
            catch (Exception ex)
            {
                exp = ex;
                Logger.Log(string.Format("Encountered an exception to read live audio streaming port!\r\n{0}", exp.ToString()));
                return retVal;
            }
        }

        /// <summary>
        /// Fixed offset from the tuner ID: ID 1 gives 16259, and the largest byte, 255, gives
        /// 16513, so the cast to UInt16 cannot overflow.
        /// </summary>
        public UInt16 ReadLiveStreamingPort_default(byte tunerFriendlyID)
        {
            return (UInt16)(tunerFriendlyID + 16258);
        }

        /// <summary>
        /// Reads the application-level buffering time and accepts only values from 1 to 60. A
        /// missing value keeps defaultBufferTime. Unparsable text becomes 0 through TryParse and
        /// then fails the range check, so "abc" and "90" both return the default.
        /// </summary>
        public int Read247LiveAudioStreamingBufferingTime(int defaultBufferTime)
        {
            string str = null;
            Exception exp = null;
            int retVal = 0;
            try
            {
                LnLog("Read247LiveAudioStremingBufferingTime...");
                retVal = defaultBufferTime;
                str = this.Read(Constants.REG_LIVE_AUDIO_STREAMING_BUFFER_TIME);
                if (str != null)
                {
                    Int32.TryParse(str, out retVal);
                }

                // sanity
                if (retVal < 1 || retVal > 60)
                {
                    retVal = defaultBufferTime;
                }
                Log(string.Format("{0} value: {1}", Constants.REG_LIVE_AUDIO_STREAMING_BUFFER_TIME, retVal.ToString()));
                LogLn("Read247LiveAudioStremingBufferingTime DONE.");
                return retVal;
            }
            catch (Exception ex)
            {
                exp = ex;
                Logger.Log(string.Format("Encountered an exception to read live audio streaming buffering time!\r\n{0}", exp.ToString()));
                return retVal;
            }
        }

        /// <summary>
        /// Stores the member name in the tuner key, creating the key when it is missing;
        /// ReadLiveStreamingQuality(byte) parses it back.
        /// </summary>
        public void WriteLiveStreamingQuality(byte tunerFriendlyID, LiveStreamingQuality lsq)
        {
            Logger.LnLog("WriteLiveStreamingQuality...");
            string value;
            Logger.Log(string.Format("Tuner: {0}", tunerFriendlyID.ToString()));
            value = Enum.GetName(typeof(LiveStreamingQuality), lsq);
            Logger.Log(string.Format("lsq: {0}", value));
            string key = Constants.REG_LIVE_STREAMING_QUALITY;
            this.Write(tunerFriendlyID, key, value, RegistryValueKind.String);
            Logger.LogLn("WriteLiveStreamingQuality DONE.");
        }

        /// <summary>
        /// Stores the member name at application level, where the per-tuner read looks for a seed
        /// value.
        /// </summary>
        public void WriteLiveStreamingQuality(LiveStreamingQuality lsq)
        {
            Logger.LnLog("WriteLiveStreamingQuality...");
            string value = Enum.GetName(typeof(LiveStreamingQuality), lsq);
            Logger.Log(string.Format("lsq: {0}", value));
            string key = Constants.REG_LIVE_STREAMING_QUALITY;
            this.Write(key, value, RegistryValueKind.String);
            Logger.LogLn("WriteLiveStreamingQuality DONE.");
        }

        /// <summary>
        /// Stores the port as decimal text, the form that ReadLiveStreamingPort parses with
        /// UInt16.TryParse.
        /// </summary>
        public void WriteLiveStreamingPort(byte tunerFriendlyID, UInt16 value)
        {
            Logger.LnLog("WriteLiveStreamingPort...");            
            string valueStr;
            Logger.Log(string.Format("Tuner: {0}", tunerFriendlyID.ToString()));
            Logger.Log(string.Format("port: {0}", value.ToString()));
            valueStr = value.ToString();
            string key = Constants.REG_LIVE_STREAMING_PORT;
            this.Write(tunerFriendlyID, key, valueStr, RegistryValueKind.String);
            Logger.LogLn("WriteLiveStreamingPort DONE.");
        }

        /// <summary>
        /// Private wrappers that forward to Logger.
        /// </summary>
        private void LnLog(string msg)
        {
            Logger.LnLog(msg);
        }

        private void Log(string msg)
        {
            Logger.Log(msg);
        }

        private void LogLn(string msg)
        {
            Logger.LogLn(msg);
        }

        /// <summary>
        /// Writes the exception text through Logger.LnLog rather than through Logger.LogException.
        /// </summary>
        private void LogException(Exception ex)
        {
            Logger.LnLog(ex.ToString());
        }
        #endregion
    }
}

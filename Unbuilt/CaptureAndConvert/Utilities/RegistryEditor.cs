using System;
using Microsoft.Win32;
using CaptureAndConvert.Graphs;
using System.Collections;

namespace CaptureAndConvert.Utilities
{
    /// <summary>
    /// Read configuration value from local machine registry.
    /// </summary>
    public class RegistryEditor
    {
        /// <summary>
        /// Every method here reads from HKEY_LOCAL_MACHINE under this path, so writes usually need
        /// administrator rights.
        /// </summary>
        static string subKey = @"SOFTWARE\ElvaRia\ElvaRia 24-7";
        static RegistryKey baseRegistryKey = Registry.LocalMachine;

        /// <summary>
        /// Reads specific configuration registry.
        /// </summary>
        /// <param name="keyName">A value indicates that key name.</param>
        /// <returns>A value indicates that value of specific configuration registry.</returns>
        public static string Read(string keyName)
        {
            RegistryKey key_247 = null;
            RegistryKey baseKey = null;

            Exception ex = null;
            string str;

            // baseKey is the shared static LocalMachine root, and it is closed in the finally
            // below.
            baseKey = baseRegistryKey;
            key_247 = baseKey.OpenSubKey(subKey);

            if (key_247 == null)
            {
                return null;
            }

            try
            {
                try
                {
                    // A missing value makes GetValue return null, so ToString throws; that is
                    // caught, logged, and null is returned.
                    str = key_247.GetValue(keyName).ToString();
                }
                catch (Exception exc2)
                {
                    ex = exc2;
                    Logger.Log(ex.ToString());

                    str = null;
                }
            }
            finally
            {
                if (key_247 != null)
                {
                    key_247.Close();
                }

                if (baseKey != null)
                {
                    baseKey.Close();
                }
            }

            return str;
        }

        /// <summary>
        /// This function is used for NZ 7600GX L;
        /// </summary>
        public static string ReadAudioDeviceInputChannel()
        {
            return Read("AudioDeviceInputChannel");
        }

        /// <summary>
        /// Reads value from digital tv scan history configuration registry ( read value from the windows registry ).
        /// </summary>
        /// <returns>A value indicates that the value in Digital Tv scan history registry.</returns>
        public static string ReadDigitalTvScanHistory()
        {
            // Opened read-only; null means the key has never been created, which callers treat the
            // same as having no scan history.
            RegistryKey theKey = Registry.LocalMachine.OpenSubKey(subKey);

            if (theKey == null)
            {
                return null;
            }

            string result = null;
            Exception exc = null;
            try
            {
                result = theKey.GetValue("DigitalTVScanFlag").ToString();
            }
            catch (Exception exc2)
            {
                exc = exc2;
                Logger.Log(exc.ToString());
                result = null;
            }
            finally
            {
                if (theKey != null)
                {
                    theKey.Close();
                }
            }

            return result;
        }

        /// <summary>
        /// Reads value from analogue tv scan history configuration registry( read value from the windows registry ).
        /// </summary>
        /// <returns>A value indicates that the value in analogue Tv scan history registry.</returns>
        public static string ReadAnalogueTvScanHistory()
        {
            RegistryKey theKey = Registry.LocalMachine.OpenSubKey(subKey);

            if (theKey == null)
            {
                return null;
            }

            string result = null;
            Exception exc = null;
            try
            {
                result = theKey.GetValue("AnalogueTVScanFlag").ToString();
            }
            catch (Exception exc2)
            {
                exc = exc2;
                Logger.Log(exc.ToString());
                result = null;
            }
            finally
            {
                if (theKey != null)
                {
                    theKey.Close();
                }
            }

            return result;
        }

        /// <summary>
        /// Writes the value into digital Tv history registry and overwrite the value if the value point to digital Tv history registry already exists.
        /// </summary>
        /// <param name="value">A value indicates that the value for writting into digital Tv history registry.</param>
        public static void WriteDigitalTvScanHistory(string value)
        {
            RegistryKey theKey = null;
            Exception ex = null;

            // The second argument opens the key writable; without it SetValue throws
            // UnauthorizedAccessException.
            theKey = Registry.LocalMachine.OpenSubKey(subKey, true);

            if (theKey == null)
            {
                try
                {
                    // Creates "SOFTWARE\ElvaRia 24-7" under the vendor key and opens it again
                    // writable; if the vendor key itself is missing, the null dereference is
                    // caught and nothing is written.
                    theKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\ElvaRia", true);
                    theKey.CreateSubKey(Constants.REG_TalmeNex);
                    theKey = Registry.LocalMachine.OpenSubKey(subKey, true);
                }
                catch (Exception exc2)
                {
                    ex = exc2;
                    Logger.Log(ex.ToString());

                    return;
                }
            }

            try
            {
                theKey.SetValue("DigitalTVScanFlag", value);
            }
            catch (Exception exc22)
            {
                ex = exc22;
                Logger.Log(ex.ToString());
            }
            finally
            {
                if (theKey != null)
                {
                    theKey.Close();
                }
            }
        }

        /// <summary>
        /// Writes the value into analogue Tv history registry and overwrite the value if the value point to analogue Tv history registry already exists.
        /// </summary>
        /// <param name="value">A value indicates that the value for writting into analogue Tv history registry.</param>
        public static void WriteAnalogueTvScanHistory(string value)
        {
            RegistryKey theKey = null;
            Exception ex = null;

            // Same create-if-missing sequence as the digital version, but for the analogue flag.
            theKey = Registry.LocalMachine.OpenSubKey(subKey, true);

            if (theKey == null)
            {
                try
                {
                    theKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\ElvaRia", true);
                    theKey.CreateSubKey(Constants.REG_TalmeNex);
                    theKey = Registry.LocalMachine.OpenSubKey(subKey, true);
                }
                catch (Exception exc2)
                {
                    ex = exc2;
                    Logger.Log(ex.ToString());

                    return;
                }
            }

            try
            {
                theKey.SetValue("AnalogueTVScanFlag", value);
            }
            catch (Exception exc22)
            {
                ex = exc22;
                Logger.Log(ex.ToString());
            }
            finally
            {
                if (theKey != null)
                {
                    theKey.Close();
                }
            }
        }

        /// <summary>
        /// Read value from preset registry of capture device.
        /// </summary>
        /// <param name="cd">A value indicates that the instance of capture device.</param>
        /// <returns>A value indicates that the preset value of capture device in reigstry</returns>
        public static string ReadCaptureDevicePreset(CaptureDevice cd)
        {
            RegistryKey captureDevice = null;

            string presetValue = null;
            Exception ex = null;

            // The preset is stored as a value inside the device's "Source<n>" key, not as a
            // subkey, despite the constant's name.
            String thePresetSubKey = Constants.captureDevicePresetSubKey;

            // The registry instance number picks the key, so "Source3" holds the settings for
            // instance 3.
            string captureDeviceKey = subKey + @"\Source" + cd.RegistryInstance.ToString();

            captureDevice = Registry.LocalMachine.OpenSubKey(captureDeviceKey);

            if (captureDevice == null)
            {
                return null;
            }

            try
            {
                // "as string" gives null when the stored value is not a string, with no exception.
                presetValue = captureDevice.GetValue(thePresetSubKey) as string;
            }
            catch (Exception exc2)
            {
                ex = exc2;
                Logger.Log(ex.ToString());

                presetValue = null;
            }
            finally
            {
                if (captureDevice != null)
                {
                    captureDevice.Close();
                }
            }

            return presetValue;
        }

        /// <summary>
        /// Writes the value into preset registry of capture device.
        /// If keyName of value does not exist in preset registry of capture device, will be created.
        /// </summary>
        /// <param name="cd">A object indicates that the preset instance of capture device.</param>
        public static void WriteCaptureDevicePreset(CaptureDevice cd)
        {
            RegistryKey captureDevice = null;
            String thePresetSubKey = Constants.captureDevicePresetSubKey;
            String theCaptureDeviceNameSubKey = Constants.captureDeviceNameSubKey;

            Exception ex = null;

            captureDevice = Registry.LocalMachine.OpenSubKey(subKey + @"\Source" + cd.RegistryInstance.ToString(), true);

            if (captureDevice == null)
            {
                try
                {
                    //Create the key
                    captureDevice = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\ElvaRia", true);
                    // The key is created and reopened with RegistryInstance; if the reopen
                    // returns null, SetValue throws, which is caught and ends the method.
                    captureDevice.CreateSubKey(Constants.REG_TalmeNex + @"\" + @"Source" + cd.RegistryInstance.ToString());

                    //open it
                    captureDevice = Registry.LocalMachine.OpenSubKey(subKey + @"\Source" + cd.RegistryInstance.ToString(), true);

                    // The graph type name is written only when the key is first created, so an
                    // existing source keeps its original name.
                    captureDevice.SetValue(theCaptureDeviceNameSubKey, cd.GraphType.Name);
                }
                catch (Exception exc2)
                {
                    ex = exc2;
                    Logger.Log(ex.ToString());

                    return;
                }
            }

            try
            {
                captureDevice.SetValue(thePresetSubKey, cd.Preset);
            }
            catch (Exception exc22)
            {
                ex = exc22;
                Logger.Log(ex.ToString());
            }
            finally
            {
                if (captureDevice != null)
                {
                    captureDevice.Close();
                }
            }
        }

        /// <summary>
        /// Read Direct X version number from windows registry.
        /// </summary>
        /// <returns>A value indicated Direct X version number.</returns>
        public static String GetDirectXVersionNumber()
        {
            RegistryKey key = null;
            String directXVersion;

            Exception ex = null;

            try
            {
                key = Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\DirectX");
                // When the DirectX key is missing, key is null and the dereference is caught,
                // giving "N/A".
                directXVersion = key.GetValue("Version") as string;
            }
            catch (Exception exc2)
            {
                ex = exc2;
                Logger.Log(ex.ToString());

                directXVersion = "N/A";
            }
            finally
            {
                if (key != null)
                {
                    key.Close();
                }
            }

            return directXVersion;
        }

        /// <summary>
        /// Read .Netframework version number from windows registry.
        /// </summary>
        /// <returns>A value indicated .Netframework version number.</returns>
        public static String GetDotNetFrameworkVersionNumber()
        {
            RegistryKey baseKey = null;
            ArrayList versionNumArrayList = null;

            String[] strVersionArray = null;
            String strSubKeyValue = null;
            String splitter = null;
            String[] strVersionNum = null;

            String netFrameworkVersion;
            String firstFindVersion;
            String comparaedVersciion;
            String tmpVersion;
            String tmpSubVersion;
            String policyPath;
            RegistryKey netVersionKey = null;
            String value1;
            String value2;

            Exception ex = null;

            try
            {
                baseKey = Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\.NetFramework\policy");
                versionNumArrayList = new ArrayList();

                strVersionArray = baseKey.GetSubKeyNames();

                // Only subkey names shaped "vX.Y" with numeric parts are collected; "v1.1" passes,
                // while "v2.0.1" or "vX.Y" are skipped.
                for (int i = 0; i < strVersionArray.Length; i++)
                {
                    if (!strVersionArray[i].StartsWith("v"))
                        continue;

                    strSubKeyValue = strVersionArray[i].Substring(1);
                    splitter = ".";
                    strVersionNum = strSubKeyValue.Split(splitter.ToCharArray());

                    if (strVersionNum.Length == 2)
                    {
                        Int16 versionNum;
                        Int16 versionSubNum;

                        versionNum = -1;
                        versionSubNum = -1;
                        try
                        {
                            versionNum = Convert.ToInt16(strVersionNum[0]);
                            versionSubNum = Convert.ToInt16(strVersionNum[1]);
                        }
                        catch (System.FormatException)
                        {
                            continue;
                        }

                        // Convert.ToInt16 throws rather than returning -1, so this check passes
                        // for every value that parses, though a literal "-1" would be dropped.
                        if (versionNum != -1 && versionSubNum != -1)
                        {
                            versionNumArrayList.Add("v" + versionNum.ToString() + "." + versionSubNum.ToString());
                        }
                    }
                }

                //if the single version which maches the format version_x.y exists in Software\Microsoft\.NetFramework\policy,
                //that single version will be handled as the appropriate .net framework version.
                if (versionNumArrayList.Count == 1)
                {
                    return versionNumArrayList[0] as string;
                }
                else if (versionNumArrayList.Count > 1)
                //if more than two versions which maches the format version_x.y exist in Software\Microsoft\.NetFramework\policy,
                //the check policy subkeys(*policy folder*) in Software\Microsoft\.NetFramework\policy folder to find which one is installed
                //according to the subkeys existance.
                {
                    //compara file version of .Net framework to find the latest version.
                    firstFindVersion = versionNumArrayList[0] as string; //e.g. versionNumArrayList: v1.1, v2.0
                    comparaedVersciion = firstFindVersion.Substring(1); //comparaedVersciion : 1.1

                    // Keeps the highest version using a numeric file-version compare, so "v2.0"
                    // beats "v1.1" whatever the registry order.
                    for (int j = 1; j < versionNumArrayList.Count; j++)
                    {
                        tmpVersion = versionNumArrayList[j] as string;
                        tmpSubVersion = tmpVersion.Substring(1);

                        if (DirectShowUtils.CompareFileVersion(comparaedVersciion, tmpSubVersion) < 0)
                        {
                            firstFindVersion = tmpVersion;
                            comparaedVersciion = tmpVersion.Substring(1);
                        }
                    }

                    //check the policy subkeys(*policy folder*) in Software\Microsoft\.NetFramework\policy folder to find which one is installed
                    //according to the subkeys existance.
                    policyPath = @"Software\Microsoft\.NetFramework\policy\" + firstFindVersion;
                    netVersionKey = Registry.LocalMachine.OpenSubKey(policyPath);

                    if (netVersionKey != null)
                    {
                        try
                        {
                            // Only v1.1 and v2.0 get a build number, and only when their policy
                            // key holds the expected build value; otherwise the bare "vX.Y" is
                            // returned.
                            if (firstFindVersion.Equals("v1.1"))
                            {
                                value1 = netVersionKey.GetValue("4322") as string;

                                if (value1 != null)
                                {
                                    netFrameworkVersion = "v1.1.4322";

                                    return netFrameworkVersion;
                                }
                            }
                            else if (firstFindVersion.Equals("v2.0"))
                            {
                                value2 = netVersionKey.GetValue("50727") as string;

                                if (value2 != null)
                                {
                                    netFrameworkVersion = "v2.0.50727";

                                    return netFrameworkVersion;
                                }
                            }
                        }
                        catch (Exception)
                        {
                        }
                        finally
                        {
                            if (netVersionKey != null)
                            {
                                netVersionKey.Close();
                            }
                        }
                    }

                    // Reached when the build value is absent or the version is neither v1.1 nor
                    // v2.0.
                    netFrameworkVersion = firstFindVersion;
                }
                else
                {
                    netFrameworkVersion = "N/A";
                }
            }
            catch (Exception exc2)
            {
                ex = exc2;
                Logger.Log(ex.ToString());

                netFrameworkVersion = "N/A";
            }
            finally
            {
                if (baseKey != null)
                {
                    baseKey.Close();
                }
            }

            return netFrameworkVersion;
        }

        /// <summary>
        /// Read number of capture devices from windows register.
        /// </summary>
        /// <returns>A value indicates that the number of capture devices in register.</returns>
        public static int GetCaptureDeviceNumberInRegistry()
        {
            int i;
            int count = 0;
            RegistryKey baseKey = null;
            string[] subKeyArray = null;

            Exception ex = null;
            string subKeyValue = null;

            baseKey = Registry.LocalMachine.OpenSubKey(subKey);

            if (baseKey == null)
            {
                return 0;
            }

            try
            {
                // Counts only subkeys named "Source" followed by an Int16, so "Source2" counts and
                // "SourceA" does not; T<n> tuner keys are never counted.
                subKeyArray = baseKey.GetSubKeyNames();

                for (i = 0; i < subKeyArray.Length; i++)
                {
                    if (subKeyArray[i].StartsWith("Source"))
                    {
                        subKeyValue = subKeyArray[i].Substring("Source".Length);

                        try
                        {
                            Convert.ToInt16(subKeyValue);

                            count++;
                        }
                        catch (Exception)
                        {
                            //here is formatting error exeption
                        }
                    }
                }
            }
            catch (Exception exc2)
            {
                ex = exc2;
                Logger.Log(ex.ToString());

                // On failure the partial count is returned without the summary log line.
                return count;
            }
            finally
            {
                if (baseKey != null)
                {
                    baseKey.Close();
                }
            }

            Logger.Log(string.Format("Found {0} capture devices in registry.", count));         

            return count;
        }

        /// <summary>
        /// Removes capture device instance in windows registry according to registry instance.
        /// </summary>
        /// <param name="registryInstance">A value indicates that the instance in windows registry.</param>
        public static void RemoveCaptureDevice(int registryInstance)
        {
            RegistryKey baseKey = Registry.LocalMachine.OpenSubKey(subKey, true);
            Exception ex = null;

            //Key_247 is exist.
            if (baseKey != null)
            {
                //delete dvr.
                string sourceKey = @"Source" + registryInstance;

                try
                {
                    // throwOnMissingSubKey is true, so removing an instance that is not there logs
                    // the ArgumentException instead of passing silently.
                    baseKey.DeleteSubKey(sourceKey, true);

                    Logger.Log(string.Format("One capture device in registyr is removed, registry instance = {0}", registryInstance));
                }
                catch (Exception exc2)
                {
                    ex = exc2;
                    Logger.Log(ex.ToString());
                }
                finally
                {
                    if (baseKey != null)
                    {
                        baseKey.Close();
                    }
                }
            }
        }

        /// <summary>
        /// This method is used to detect if reception signal should be detected before starting DVR application.
        /// </summary>
        public static string ReadReceptionSignalDetectMode()
        {
            RegistryKey key = Registry.LocalMachine.OpenSubKey(subKey);
            object obj = null;
            string objValue = null;

            // Absent key, absent value, any value other than "1", and read errors all mean "0", so
            // detection is off unless it is explicitly enabled.
            if (key == null)
            {
                return "0";
            }

            try
            {
                obj = key.GetValue("ReceptionSignalDetectMode");

                if (obj != null)
                {
                    objValue = obj.ToString();

                    if (objValue != null && objValue.Trim().Equals("1"))
                    {                    
                        return objValue;
                    }
                    else
                    {                    
                        return "0";
                    }
                }
                else
                {
                    return "0";
                }
            }
            catch (Exception)
            {
                return "0";
            }
            finally
            {
                if (key != null)
                {
                    key.Close();
                }
            }
        }

        public static string ReadRegistryValue(string keyName)
        {
            RegistryKey registry247 = null;
            try
            {
                registry247 = Registry.LocalMachine.OpenSubKey(subKey);

                // Creates the missing key chain one level at a time, so a first read on a new
                // machine leaves an empty key behind; CreateSubKey returns a new key and the
                // parents are not closed.
                if (registry247 == null)
                {
                    registry247 = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\ElvaRia", true);

                    if (registry247 == null)
                    {
                        registry247 = Registry.LocalMachine.OpenSubKey(@"SOFTWARE", true);

                        if (registry247 == null)
                        {
                            return null;
                        }

                        registry247 = registry247.CreateSubKey(@"ElvaRia");
                    }

                    registry247 = registry247.CreateSubKey(@"ElvaRia 24-7");
                }

                // On a newly created key this always returns null; a non-string value also yields
                // null.
                return registry247.GetValue(keyName) as string;
            }
            catch (Exception)
            {
                return null;
            }
            finally
            {
                if (registry247 != null)
                {
                    registry247.Close();
                }
            }
        }

        public static string ReadRegistryValueByTuner(int tunerFriendlyID, string keyName)
        {
            RegistryKey tunerKey = null;
            // Only tuner IDs 1 to 6 are served; any other ID returns null without touching the
            // registry.
            if (tunerFriendlyID >= 1 && tunerFriendlyID <= 6)
            {
                try
                {
                    tunerKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia\\ElvaRia 24-7\\" + "T" + tunerFriendlyID.ToString());

                    if (tunerKey == null)
                    {
                        // This overload opens the key writable so the missing tuner subkey can be
                        // created under it.
                        tunerKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\ElvaRia\ElvaRia 24-7", RegistryKeyPermissionCheck.ReadWriteSubTree);

                        if (tunerKey == null)
                        {
                            tunerKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\ElvaRia", RegistryKeyPermissionCheck.ReadWriteSubTree);

                            if (tunerKey == null)
                            {
                                tunerKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE", RegistryKeyPermissionCheck.ReadWriteSubTree);

                                if (tunerKey == null)
                                {
                                    return null;
                                }

                                tunerKey = tunerKey.CreateSubKey(@"ElvaRia");
                            }

                            tunerKey = tunerKey.CreateSubKey(@"ElvaRia 24-7");
                        }

                        // Creates the "T<n>" key on first use; reading then returns null because
                        // the key is empty.
                        tunerKey = tunerKey.CreateSubKey("T" + tunerFriendlyID.ToString());
                    }

                    return tunerKey.GetValue(keyName) as string;
                }
                catch (Exception)
                {
                    return null;
                }
                finally
                {
                    if (tunerKey != null)
                    {
                        tunerKey.Close();
                    }
                }
            }

            return null;
        }
    }
}

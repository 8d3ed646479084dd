/*
 * Reads string settings from HKEY_LOCAL_MACHINE and writes one set of exclusion values. The
 * product key is chosen from CVEditPlayer.appSrc: the 24-7 key when the source is the 24-7
 * manager, and the DVR key otherwise. A missing key, missing value or exception makes every reader
 * return null instead of throwing. Each opened key is closed in a finally block. The readers
 * differ in how they convert values: Read uses ToString, while the others use an "as string" cast.
 */
namespace ElvaRia.VelreZa;

using System;
using Microsoft.Win32;

/// <summary>
/// CVEditPlayerRegistryEditor class provides the methods to read from and write to the
/// registry.
/// </summary>
public class CVEditPlayerRegistryEditor
{
    /// <summary>
    /// Never reassigned in this class. ReadElecardMPEGVideoDecoder and DisableDivXToolBarIcon use
    /// Registry.LocalMachine directly, which is the same hive.
    /// </summary>
    private static RegistryKey baseRegistryKey = Registry.LocalMachine;

    ///
    /// Retrieves the given registry key name
    /// 
    /// The name of the Registry Key
    /// RegistryKeValue as a string
    public static String Read(string keyName)
    {
        RegistryKey rk = null;
        String correctSubKey;
        RegistryKey mySubKey;
        String objReadValue;

        objReadValue = null;
        mySubKey = null;
        rk = baseRegistryKey;

        correctSubKey = "SOFTWARE\\ElvaRia\\ElvaRia DVR";
        if (CVEditPlayer.appSrc == ApplicationSource._247Manager)
        {
            correctSubKey = "SOFTWARE\\ElvaRia\\ElvaRia 24-7";
        }

        mySubKey = rk.OpenSubKey(correctSubKey);
        // A missing subkey returns before the try, so the finally block only ever sees an opened
        // key.
        if (mySubKey == null)
        {
            return null;
        }

        try
        {
            // A missing value makes GetValue return null, and calling ToString on it throws. The
            // catch logs this and returns null. A non-string value, such as a DWORD, comes back as
            // its text form.
            objReadValue = mySubKey.GetValue(keyName).ToString();
            return objReadValue;
        }
        catch (Exception ex)
        {
            // Ignore
            Logger.Log(ex.ToString());
            return null;
        }
        finally
        {
            if (mySubKey != null)
            {
                mySubKey.Close();
            }
        }
    }

    public static String ReadAudioDeviceInputChannel()
    {
        // Returns null when the key, the value or the read is missing, so callers must check for
        // null.
        String inputChannel = CVEditPlayerRegistryEditor.Read("AudioDeviceInputChannel");
        return inputChannel;
    }

    /**
     * ReadElecardMPEGVideoDecoder reads the video decoder type from the registry.
     * return - value of the video decoder (string)
     */
    public static String ReadElecardMPEGVideoDecoder()
    {
        RegistryKey rk = null;
        String correctSubKey;
        object objReadValue;

        rk = null;
        objReadValue = null;

        correctSubKey = "SOFTWARE\\ElvaRia\\ElvaRia DVR";
        if (CVEditPlayer.appSrc == ApplicationSource._247Manager)
        {
            correctSubKey = "SOFTWARE\\ElvaRia\\ElvaRia 24-7";
        }

        rk = Registry.LocalMachine.OpenSubKey(correctSubKey);
        if (rk == null)
        {
            return null;
        }

        try
        {
            objReadValue = rk.GetValue("NewVideoDecoder");
            if (objReadValue != null)
            {
                // Unlike Read, a value that is not a registry string becomes null here, because
                // the "as" cast fails instead of converting.
                return objReadValue as string;
            }
            else
            {
                return null;
            }
        }
        catch (Exception)
        {
            // Exceptions are swallowed without logging, unlike in Read.
            return null;
        }
        finally
        {
            if (rk != null)
            {
                rk.Close();
            }
        }
    }

    public static String ReadCVLibraryRegistry(String keyName)
    {
        RegistryKey rk = null;
        object objReadValue = null;

        rk = null;

        try
        {
            // The library root path is opened relative to HKEY_LOCAL_MACHINE. If it is absent the
            // method returns null, and the finally block has nothing to close.
            rk = baseRegistryKey.OpenSubKey(CVEditPlayerConstants.REG_CV_LIBRARY_ROOT);
            if (rk == null)
            {
                return null;
            }

            objReadValue = rk.GetValue(keyName);

            if (objReadValue == null)
            {
                return null;
            }

            return objReadValue as string;
        }
        catch (Exception)
        {
            return null;
        }
        finally
        {
            if (rk != null)
            {
                rk.Close();
            }
        }
    }

    /* DisableDivXToolBarIcon writes string values to Registry
     * to allow hide DivX Player GUI buttons.
     * 
     * The registry addresss:
     * http://labs.divx.com/node/5314/
     * 
     * The registry location
     * 1. HKEY_LOCAL_MACHINE\SOFTWARE\DivXNetworks\DivX\SMExclusions
     * 2. HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\DivXNetworks\DivX\SMExclusions
     */

    public static void DisableDivXToolBarIcon()
    {
        RegistryKey rk = null;

        try
        {
            // Opened with write access. If the key does not exist, nothing is created and the
            // method returns without writing.
            rk = Registry.LocalMachine.OpenSubKey("Software\\DivXNetworks\\DivX\\SMExclusions", true);
            if (rk == null)
            {
                return;
            }

            // Existing values with these names are overwritten. A failure partway through, such as
            // denied access, leaves any earlier writes in place and is silently ignored by the
            // catch.
            rk.SetValue("ElvaRia Server", "MellaLix.exe");
            rk.SetValue("ElvaRia Library", "RenvoVel.exe");
            rk.SetValue("ElvaRia 24-7 Manager", "TalmeNexManager.exe");
        }
        catch (Exception)
        {
            return;
        }
        finally
        {
            if (rk != null)
            {
                rk.Close();
            }
        }
    }
}

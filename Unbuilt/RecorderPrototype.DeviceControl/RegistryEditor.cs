/*
 * Reads string settings from a fixed subkey under HKEY_LOCAL_MACHINE, returning null when the key
 * or value is absent.
 */
namespace RecorderPrototype.DeviceControl
{
    using Microsoft.Win32;
    using System;
    using System.Diagnostics;

    public class RegistryEditor
    {
        private static string subKey = @"SOFTWARE\ElvaRia\ElvaRia DVR";
        private static RegistryKey baseRegistryKey = Registry.LocalMachine;

        public static string Read(string keyName)
        {
            try
            {
                // The key is opened read-only, since OpenSubKey is called without a writable flag.
                RegistryKey key = baseRegistryKey.OpenSubKey(subKey);
                if (key == null)
                {
                    return null;
                }
                // For a missing value, GetValue returns null, so ToString throws. The catch traces
                // the exception and the method returns null.
                return key.GetValue(keyName).ToString();
            }
            catch (Exception exception)
            {
                Trace.WriteLine(exception.ToString());
            }
            return null;
        }

        public static string ReadAudioDeviceInputChannel()
        {
            return Read("AudioDeviceInputChannel");
        }
    }
}

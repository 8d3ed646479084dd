/*
 * Static helpers for locating filters and for choosing an installed device from a list of
 * preferred names.
 */
namespace RecorderPrototype.DeviceControl
{
    using System;

    public partial class DirectShowUtils
    {
        public static unsafe int FindVideoCompressor(IBaseFilter** pF, ushort* bstrName)
        {
            return FindVideoCompressor(pF, bstrName, 0);
        }

        public static DeviceInfo GetInstalledDevice(DeviceInfo[] devices, string[] possibleDevices)
        {
            if ((devices != null) && (devices.Length != 0))
            {
                if ((possibleDevices != null) && (possibleDevices.Length != 0))
                {
                    // Candidates are tried in the order given, so the first candidate that is a
                    // substring of any device name wins. Devices Cam A and Tuner B with candidates
                    // Tuner, then Cam, return Tuner B. Null or empty arrays yield null.
                    for (int i = 0; i < possibleDevices.Length; i++)
                    {
                        string str = possibleDevices[i] as string;
                        for (int j = 0; j < devices.Length; j++)
                        {
                            DeviceInfo info = devices[j];
                            if (info.Name.IndexOf(str) != -1)
                            {
                                return info;
                            }
                        }
                    }
                }
                return null;
            }
            return null;
        }
    }
}

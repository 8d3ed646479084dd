using System;
using System.Collections.Generic;
using Microsoft.Win32;

namespace CaptureAndConvert.Utilities
{
    public partial class RegistryEditor
    {
        /// <summary>
        /// Names of the tuner subkeys with the prefix, for example "Tuner_1", under the
        /// application key.
        /// </summary>
        public List<string> ReadTunerList(string prefix)
        {
            List<string> tuners = new List<string>();
            using (RegistryKey regKey = Registry.LocalMachine.OpenSubKey(DirectShowUtils.appRegistryKey, false))
            {
                if (regKey != null)
                {
                    foreach (string name in regKey.GetSubKeyNames())
                    {
                        if (name.StartsWith(prefix, StringComparison.Ordinal))
                        {
                            tuners.Add(name);
                        }
                    }
                }
            }
            return tuners;
        }

        public string ReadIntelH264EncodeHW()
        {
            return ReadRaw(Constants.REG_INTEL_H264ENCODE_HW) as string;
        }

        public string ReadHVR2200Fallback()
        {
            return ReadRaw(Constants.REG_HVR_2200_FALLBACK) as string;
        }

        /// <summary>
        /// The tuner's live streaming mode; None when none is stored.
        /// </summary>
        public LiveStreamingModes ReadLiveStreamingMode(byte tunerFriendlyID)
        {
            string value = Read(tunerFriendlyID, Constants.REG_LIVE_STREAMING_MODE);
            int mode;
            if (value != null && int.TryParse(value.Trim(), out mode) && Enum.IsDefined(typeof(LiveStreamingModes), mode))
            {
                return (LiveStreamingModes)mode;
            }
            return LiveStreamingModes.None;
        }
    }
}

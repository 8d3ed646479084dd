using System;
using System.Collections.Generic;
using CaptureAndConvert.Graphs;
using CaptureAndConvert.Utilities;
using DirectShowLib;
using Microsoft.Win32;

namespace CaptureAndConvert
{
    /// <summary>
    /// Detection of the tuner cards: the BDA source filters of each card model are looked up among
    /// the installed DirectShow devices, and each one found becomes a CaptureDevice.
    /// </summary>
    public partial class CaptureDeviceFinder
    {
        private static string[] GetBDASources(CV_TUNER tunerName)
        {
            switch (tunerName)
            {
                case CV_TUNER.WINTV_HVR_1300: return Constants.BDASource_HVR1300;
                case CV_TUNER.WINTV_HVR_1700: return Constants.BDASource_HVR1700;
                case CV_TUNER.WINTV_HVR_1975: return Constants.BDASource_HVR1975;
                case CV_TUNER.WINTV_HVR_2200: return Constants.BDASource_HVR2200;
                case CV_TUNER.WINTV_HVR_2205: return Constants.BDASource_HVR2205;
                case CV_TUNER.WINTV_QUAD_HD: return Constants.BDASource_WINTV_quadHD;
                case CV_TUNER.WINTV_NOVA_T_500: return Constants.BDASource_NOVA_T_500;
                case CV_TUNER.WINTV_NOVA_TD_500: return Constants.BDASource_NOVA_TD_500;
                case CV_TUNER.TBS_6205: return Constants.BDASource_TBS_6205_DVBT_T2_TUNER;
                case CV_TUNER.TBS_6280: return Constants.BDASource_TBS_6280_DVBT_T2_TUNER;
                case CV_TUNER.TBS_6285: return Constants.BDASource_TBS_6285_DVBT_T2_TUNER;
                case CV_TUNER.TBS_6904: return Constants.BDASource_TBS_6904_DVBS_S2_TUNER;
                case CV_TUNER.BGT_3620: return Constants.BDASource_BGT_3620_DVBT_T2_TUNER;
                case CV_TUNER.AUDIO_SCIENCE_ASI8821: return Constants.DABSource_AudioScience_ASI8821_TUNER;
                default: return new string[0];
            }
        }

        /// <summary>
        /// The graph class GraphCreator builds for the card by default.
        /// </summary>
        private static Type GetGraphType(CV_TUNER tunerName)
        {
            switch (tunerName)
            {
                case CV_TUNER.WINTV_HVR_1300: return typeof(HVR1300CaptureGraph);
                case CV_TUNER.WINTV_HVR_1700: return typeof(HVR1700CaptureGraph);
                case CV_TUNER.WINTV_HVR_1975: return typeof(HVR1975CaptureGraph);
                case CV_TUNER.WINTV_HVR_2200: return typeof(HVR2200CaptureGraph);
                case CV_TUNER.WINTV_Colossus: return typeof(ColossusCaptureGraph);
                case CV_TUNER.WINTV_Colossus2: return typeof(ColossusCaptureGraph2);
                case CV_TUNER.AUDIO_SCIENCE_ASI8821: return typeof(ASI8821_5500_HPI);
                case CV_TUNER.TBS_6904: return typeof(DVBSCaptureGraph);
                case CV_TUNER.BGT_3620: return typeof(DVBTCaptureGraph_BGT3600);
                default: return typeof(DVBTCaptureGraph);
            }
        }

        /// <summary>
        /// Finds the installed cards of one model. With tunerFriendlyID 0 every card found gets the
        /// next tuner ID; otherwise only the card at that ID is taken, counting past the
        /// numberOfPrecedentDiffTuners cards of other models in front of it.
        /// </summary>
        private void DetectHVRTunerCards(CV_TUNER tunerName, byte tunerFriendlyID, byte liveStreamID, byte numberOfPrecedentDiffTuners)
        {
            LnLog(string.Format("DetectHVRTunerCards: {0}...", tunerName));
            DsDevice[] installed = DsDevice.GetDevicesOfCat(FilterCategory.BDASourceFiltersCategory);
            byte instance = 0;
            foreach (string source in GetBDASources(tunerName))
            {
                string tunerFilterName = source.Split('\\')[0];
                foreach (DsDevice device in installed)
                {
                    if (device.Name != tunerFilterName || IsMaximumNumberOfTunersReached())
                        continue;
                    if (tunerFriendlyID != 0 && instance != tunerFriendlyID - 1 - numberOfPrecedentDiffTuners)
                    {
                        instance++;
                        continue;
                    }
                    byte id = tunerFriendlyID != 0 ? (byte)(tunerFriendlyID - 1) : this.nextTunerId++;
                    DeviceInfo info = GetDeviceInfo(device.DevicePath);
                    CaptureDevice captureDevice = new CaptureDevice(tunerName, id, instance, liveStreamID,
                        GetGraphType(tunerName), info == null ? null : info.DriverVersion);
                    captureDevice.AddFilterInfo(new FilterInfo(FilterCategory.BDASourceFiltersCategory, device.Name, device.DevicePath));
                    captureDevice.TunerDeviceInfo = info;
                    this.devices.Add(captureDevice);
                    RegistryEditor.Instance().Write(captureDevice.FriendlyID, Constants.REG_TUNER_NAME, tunerName.ToString());
                    Log(captureDevice.ToString());
                    instance++;
                }
            }
            LogLn("DetectHVRTunerCards done.");
        }

        /// <summary>
        /// Fills the device list with the PCI devices whose description matches, read from
        /// HKLM\SYSTEM\CurrentControlSet\Enum\PCI; the slot number is the last '&amp;' field of the
        /// instance ID.
        /// </summary>
        private void DetectTunerDeviceInfo(string deviceDescription)
        {
            LnLog(string.Format("DetectTunerDeviceInfo: {0}...", deviceDescription));
            this.tunerDeviceInfoList.Clear();
            using (RegistryKey pci = Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Enum\PCI", false))
            {
                if (pci != null)
                {
                    foreach (string hardwareID in pci.GetSubKeyNames())
                    {
                        using (RegistryKey hw = pci.OpenSubKey(hardwareID, false))
                        {
                            foreach (string instanceID in hw.GetSubKeyNames())
                            {
                                using (RegistryKey inst = hw.OpenSubKey(instanceID, false))
                                {
                                    string desc = inst.GetValue("DeviceDesc") as string;
                                    if (desc == null || desc.IndexOf(deviceDescription, StringComparison.OrdinalIgnoreCase) < 0)
                                        continue;
                                    string[] parts = instanceID.Split('&');
                                    DeviceInfo info = new DeviceInfo();
                                    info.DeviceID = hardwareID + "\\" + instanceID;
                                    info.Description = desc;
                                    info.PciSlotNumber = Convert.ToUInt32(parts[parts.Length - 1], 16);
                                    this.tunerDeviceInfoList.Add(info);
                                }
                            }
                        }
                    }
                }
            }
            this.tunerDeviceInfoList.Sort();
            LogLn(string.Format("DetectTunerDeviceInfo done: {0} found.", this.tunerDeviceInfoList.Count));
        }
    }
}

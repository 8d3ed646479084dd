using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;

using CaptureAndConvert.Utilities;


namespace CaptureAndConvert
{
    /// <summary>
    /// This class finds all installed tuners in the recorder machine.
    /// </summary>
    public partial class CaptureDeviceFinder
    {
        private bool isComplete = false;
        private unsafe void* m_hMachine;
        private List<CaptureDevice> devices; // for client
        private List<DeviceInfo> tunerDeviceInfoList;
        private Byte nextTunerId = 0;

        public List<CaptureDevice> Devices
        {
            get
            {
                if (isComplete == false)
                {
                    return null;
                }
                return this.devices;
            }
        }

        public CaptureDeviceFinder()
        {
            this.isComplete = false;
            this.devices = new List<CaptureDevice>();
            this.tunerDeviceInfoList = new List<DeviceInfo>(16);
            this.nextTunerId = 0;
        }

        /// <summary>
        /// This method scans all TVTuner PCI devices installed in the recorder machine.
        /// The information of tuners are stored to the registry keys.
        /// </summary>
        /// <param name="appSrc">input</param>
        /// <param name="countryCode">input</param>
        public void FindAllTuners(ApplicationSource appSrc, Int32 countryCode)
        {
            // The culture follows the country code so that text written to the log and registry by
            // this thread uses that country's formatting.
            Thread.CurrentThread.CurrentCulture = ALROTIACultureInfo.SetCulture(countryCode);

            Logger.LnLog("CaptureDeviceFinder::FindAllTuners...");
            Logger.Log($"Application source: {appSrc.ToString()}");
            Logger.Log($"Country code: {countryCode.ToString()}");

            // Init must run before ValidateDShowFilters, which reads DirectShowUtils.appSrc to
            // decide whether the decoder checks apply.
            DirectShowUtils.Instance().Init(appSrc, countryCode);
            ValidateDShowFilters();

            // Each detector resets nextTunerId to 0 before it starts, so a repeated scan numbers
            // tuners from the start again.
            switch (appSrc)
            {
                case ApplicationSource.ALROTIAService:
                    FindAllTunersInternalDVR();
                    break;
                case ApplicationSource.OBLETRA:
                    FindAllTunersInternalOBLETRA();
                    break;
                case ApplicationSource.CVLive:
                    FindAllTunersInternalCVLive();
                    break;
                default:
                    DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Detected unsupported application source!");
                    break;
            }

            // Remove the registry tree that is not mounted on the box any longer.
            RegistryEditor.Instance().CheckAndDeleteUnmountedDVR((Byte)this.devices.Count);

            // Devices returns null until this flag is set, so clients never see a list that is
            // only partly filled.
            this.isComplete = true;

            // Set number of precedent different tuners
            if (devices.Count > 0)
            {
                // Tuner friendly IDs are 1-based (1..Count), while the devices list is 0-based.
                // GetNumberOfPrecedentDifferentTuners subtracts 1 from the ID.
                for (Int32 i = 1; i <= this.devices.Count; i++)
                {
                    Byte tunerFriendlyID = (Byte)i;
                    Byte numberOfPrecedentDiffTuners = this.GetNumberOfPrecedentDifferentTuners(tunerFriendlyID);
                    RegistryEditor.Instance().Write(tunerFriendlyID, Constants.REG_PRECEDENT_DIFF_TUNERS_NUMBER, numberOfPrecedentDiffTuners.ToString());
                }
            }

            Int32 numberOfTuners = this.devices.Count;
            Logger.Log($"Detected {numberOfTuners.ToString()} tuners:");
            for (Int32 i = 0; i < this.devices.Count; i++)
            {
                Logger.Log($"{Enum.GetName(typeof(CV_TUNER), this.devices[i].Name)}");
            }

            Logger.LogLn("CaptureDeviceFinder::FindAllTuners DONE.");
        }

        /// <summary>
        /// This method finds a particluar TVTuner PCI device installed in the recorder machine.
        /// The information of the tuner card is stored to the registry keys.
        /// </summary>
        /// <param name="appSrc">input</param>
        /// <param name="countryCode">input</param>
        /// <param name="tunerFriendlyID">input</param>
        /// <param name="numberOfPrecedentDiffTuners">input</param>
        /// <param name="tunerName">input</param>
        public void FindATuner(ApplicationSource appSrc, Int32 countryCode, Byte tunerFriendlyID,
            Byte numberOfPrecedentDiffTuners, CV_TUNER tunerName)
        {
            Thread.CurrentThread.CurrentCulture = ALROTIACultureInfo.SetCulture(countryCode);

            Logger.LnLog("CaptureDeviceFinder::FindATuner...");
            Logger.Log($"Application source: {appSrc.ToString()}");
            Logger.Log($"Country code: {countryCode.ToString()}");
            Logger.Log($"Tuner friendly ID: {tunerFriendlyID.ToString()}");
            Logger.Log($"tunerName: {Enum.GetName(typeof(CV_TUNER), tunerName)}");

            // The ID is checked before Init, so an invalid ID fails before any DirectShow state is
            // set up.
            if (DirectShowUtils.Instance().IsValidTunerFriendlyID(tunerFriendlyID) == false)
            {
                DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Detected invalid tuner friendly ID!");
            }

            DirectShowUtils.Instance().Init(appSrc, countryCode);

            // If the client specifies 0 as numberOfPrecedentDiffTuners,
            // then we need to find the number by checking the registry.
            if (numberOfPrecedentDiffTuners == 0)
            {
                String numOfTunersStr = RegistryEditor.Instance().Read(tunerFriendlyID, Constants.REG_PRECEDENT_DIFF_TUNERS_NUMBER);
                if (string.IsNullOrEmpty(numOfTunersStr) == false)
                {
                    numberOfPrecedentDiffTuners = Convert.ToByte(numOfTunersStr);
                }
            }

            switch (appSrc)
            {
                case ApplicationSource.ALROTIAService:
                    FindATunerInternalALROTIA(tunerFriendlyID, numberOfPrecedentDiffTuners, tunerName);
                    break;
                case ApplicationSource.OBLETRA:
                    FindATunerInternalOBLETRA(tunerFriendlyID, numberOfPrecedentDiffTuners, tunerName);
                    break;
                case ApplicationSource.CVLive:
                    // The CVLive path ignores numberOfPrecedentDiffTuners and tunerName, because
                    // it handles only the HVR-2200.
                    FindATunerInternalCVLive(tunerFriendlyID);
                    break;
                default:
                    DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Detected unsupported application source!");
                    break;
            }

            // The flag is set even when a detector finds nothing, so Devices can then return an
            // empty list.
            this.isComplete = true;
            Logger.LogLn("CaptureDeviceFinder::FindATuner DONE.");
        }

        /// <summary>
        /// This method checks that sound card DirectShow is installed.
        /// </summary>
        public static void CheckSoundCardInstall()
        {
            // This is static and does not touch the finder's state, so it can run before any scan.
            if (false == DirectShowUtils.IsAudioRendererSupported())
            {
                DirectShowUtils.HandleRecorderException(Constants.E_FAIL, Messages.MissingAudioRenderer);
            }
        }

        /// <summary>
        /// This method scans all TV Tuner PCI devices supported
        /// by the DVR service that are installed in the recorder machine.
        /// </summary>
        private void FindAllTunersInternalDVR()
        {
            Logger.LnLog("FindAllTunersInternalDVR...");

            // Search for all tuners
            this.nextTunerId = 0;
            // The order of these calls sets the order of tuner IDs, because each detected card
            // takes the next ID. Reordering them changes the friendly IDs and the precedent counts
            // stored in the registry.
            DetectHVRTunerCards(CV_TUNER.TBS_6205, 0, 0);
            DetectHVRTunerCards(CV_TUNER.TBS_6285, 0, 0);
            DetectHVRTunerCards(CV_TUNER.WINTV_HVR_1700, 0, 0);
            DetectHVRTunerCards(CV_TUNER.WINTV_HVR_1975, 0, 0);
            DetectHVRTunerCards(CV_TUNER.WINTV_HVR_2200, 0, 0);
            DetectHVRTunerCards(CV_TUNER.BGT_3620, 0, 0);
            DetectHVRTunerCards(CV_TUNER.WINTV_Colossus, 0, 0);
            DetectHVRTunerCards(CV_TUNER.WINTV_Colossus2, 0, 0);

            Logger.LogLn("FindAllTunersInternalDVR done.");
        }

        private void FindAllTunersInternalOBLETRA()
        {
            Logger.LnLog("FindAllTunersInternalOBLETRA...");

            // Search for all tuners
            this.nextTunerId = 0;
            // OBLETRA scans a different list of cards, in a different order, from the DVR service.
            // The order matters for the same reason as in the DVR list.
            DetectHVRTunerCards(CV_TUNER.WINTV_QUAD_HD, 0, 0);
            DetectHVRTunerCards(CV_TUNER.TBS_6205, 0, 0);
            DetectHVRTunerCards(CV_TUNER.WINTV_HVR_2200, 0, 0);
            DetectHVRTunerCards(CV_TUNER.BGT_3620, 0, 0);
            DetectHVRTunerCards(CV_TUNER.WINTV_NOVA_TD_500, 0, 0);
            DetectHVRTunerCards(CV_TUNER.WINTV_NOVA_T_500, 0, 0);
            DetectHVRTunerCards(CV_TUNER.TBS_6285, 0, 0);
            DetectHVRTunerCards(CV_TUNER.WINTV_Colossus, 0, 0);
            DetectHVRTunerCards(CV_TUNER.WINTV_Colossus2, 0, 0);

            // Audio capture cards are numbered in the same sequence as tuners, after all the tuner
            // cards.
            DetectHVRTunerCards(CV_TUNER.AUDIO_SCIENCE_ASI8821, 0, 0);
            DetectHVRTunerCards(CV_TUNER.TBS_6904, 0, 0);

            Logger.LogLn("FindAllTunersInternalOBLETRA done.");
        }

        private void FindAllTunersInternalCVLive()
        {
            Logger.LnLog("FindAllTunersInternalCVLive...");

            // Search for the tuner
            this.nextTunerId = 0;
            // CVLive supports a single card model, so the scan covers only the HVR-2200.
            DetectHVRTunerCards(CV_TUNER.WINTV_HVR_2200, 0, 0);

            Logger.LogLn("FindAllTunersInternalCVLive done.");
        }

        private void FindATunerInternalALROTIA(Byte tunerFriendlyID, Byte numberOfPrecedentDiffTuners, CV_TUNER tunerName)
        {
            Logger.LnLog("FindATunerInternalALROTIA...");

            // An unsupported tuner is reported before any detection is attempted.
            if (DirectShowUtils.Instance().TunerSupportALROTIA(tunerName) == false)
            {
                DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Detected unsupported tuner card!");
            }

            // Search for the tuner
            this.DetectHVRTunerCards(tunerName, tunerFriendlyID, 0, numberOfPrecedentDiffTuners);

            Logger.LogLn("FindATunerInternalALROTIA DONE.");
        }

        private void FindATunerInternalOBLETRA(Byte tunerFriendlyID, Byte numberOfPrecedentDiffTuners, CV_TUNER tunerName)
        {
            Logger.LnLog("FindATunerInternalOBLETRA...");

            if (DirectShowUtils.Instance().TunerSupportOBLETRA(tunerName) == false)
            {
                DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Detected unsupported tuner card!");
            }

            // Search for the tuner
            this.DetectHVRTunerCards(tunerName, tunerFriendlyID, 0, numberOfPrecedentDiffTuners);

            Logger.LogLn("FindATunerInternalOBLETRA DONE.");
        }

        private void FindATunerInternalCVLive(Byte tunerFriendlyID)
        {
            Logger.LnLog("FindATunerInternalCVLive...");

            try
            {
                // This fills tunerDeviceInfoList, which GetActualTunerID requires to hold exactly
                // three entries. A failure here is only logged, and GetActualTunerID then raises
                // its own error about the entry count.
                DetectTunerDeviceInfo("Hauppauge WinTV-HVR-2200");
            }
            catch (Exception e)
            {
                Logger.Log($"Encountered an exception in detecting tuner info.\r\n{e.ToString()}");
            }

            // Search for the tuner
            Byte actualTunerID = this.GetActualTunerID((Byte)(tunerFriendlyID - 1), false);
            this.DetectHVRTunerCards(
                CV_TUNER.WINTV_HVR_2200,
                (Byte)(actualTunerID + 1),
                tunerFriendlyID,
                0);

            Logger.LogLn("FindATunerInternalCVLive DONE");
        }

        /// <summary>
        /// Note: PCI device ID + SubISS + SubID + REV + InstanceID are concatenated to
        /// backslash separated device instance id.  e.g.  PCI Device ID: VEN_15C2 & DEV_000B 
        /// & InstanceID: 6&27C47C19&0&0394CAC5& pciSlotNumber: &1. Note that the second 0 
        /// at the end is the PCI slot number.
        /// PCI device ID is found at the registry key: HKLM\SYSTEM\CurrentControlSet\Enum\PCI.
        /// SubISS and Subsystem ID is found at HKLM\SYSTEM\CurrentControlSet\Enum\PCI\DevInstanceID
        /// \DeviceParameters -> BCV Devices -> SubISS & Subsystem ID.
        /// Revision number is found at HKLM\SYSTEM\CurrentControlSet\Enum\PCI\DevInstanceID
        /// \Device Parameters -> BCV Devices -> Revision Number
        /// InstanceID is found at HKLM\SYSTEM\CurrentControlSet\Enum\PCI\SYSTEM\CurrentControlSet
        /// \Enum\PCI
        /// \DevInstanceID
        /// \Device Parameters -> BCV Devices -> Instance Number
        /// Example:
        /// VEN_15C2 & DEV_000B & SUBSYS_B5000070 & REV_00 & 6&27C47C19&0&0394CAC5& & 2
        /// </summary>
        private String GetPCIHardwareDeviceID(String devDisplayName)
        {
            // This returns the text before the first '{'. If there is no '{', it returns the whole
            // name.
            return devDisplayName.Split(@"{".ToCharArray())[0];
        }

        /// <summary>
        /// This method tries to get stream hardware device ID.  Stream
        /// hardware device ID is created by concatenating GUID, PCI device ID
        /// SubID, Rev, InstanceID and  & PCI slot number.  This function only
        /// returns a string of the form PCI device ID + SubID + Rev + InstanceID
        /// It does not include the '&' + PCI slot number at the end.
        /// </summary>
        private String GetStreamHardwareDeviceID(String devDisplayName)
        {
            // This takes the third '#'-separated field and returns its second '&' token. The name
            // must have at least three '#' fields and at least two '&' tokens in that field.
            String[] tmp = devDisplayName.Split('#');
            String[] vendorDevice = tmp[2].Split('&');

            // find PCI device & sub ID.
            return vendorDevice[1];
        }

        private void DetectHVRTunerCards(CV_TUNER tunerName, byte tunerFriendlyID, byte liveStreamID)
        {
            this.DetectHVRTunerCards(tunerName, tunerFriendlyID, liveStreamID, 0);
        }

        /// <summary>
        /// The shortcut for logging a message, with a new line.
        /// </summary>
        /// <param name="msg">output</param>
        private void LnLog(String msg)
        {
            Logger.LnLog(msg);
        }

        /// <summary>
        /// The shortcut for logging a message.
        /// </summary>
        /// <param name="msg">output</param>
        private void Log(String msg)
        {
            Logger.Log(msg);
        }

        /// <summary>
        /// The shortcut for logging a message, with a new line.
        /// </summary>
        /// <param name="msg">output</param>
        private void LogLn(String msg)
        {
            Logger.LogLn(msg);
        }

        /// <summary>
        /// A value of "1" in the table means connected. Any other value is reported as not
        /// connected.
        /// </summary>
        private bool IsFilterConnected(IDictionary dict, String deviceFriendlyName)
        {
            Boolean isConnected = false;
            if (dict == null)
            {
                DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Detected invalid parameter!");
            }
            String status = (String)dict[deviceFriendlyName];
            if (status.Equals("1"))
            {
                Logger.Log($"Skipped {deviceFriendlyName}.");
                isConnected = true;
            }
            else
            {
                Logger.Log($"Not connected: {deviceFriendlyName}.");
            }
            return isConnected;
        }

        private void SetConnectedFilter(IDictionary dict, String deviceFriendlyName)
        {
            if (dict == null)
            {
                DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Detected invalid parameter!");
            }
            // Marking the device as "1" lets a later IsFilterConnected call skip it.
            dict[deviceFriendlyName] = "1";
            Logger.Log($"[{deviceFriendlyName}] is marked as connected.");
        }

        /// <summary>
        /// This method creates a connection status table for every
        /// capture device, each marked as not connected.
        /// </summary>
        private IList InitCaptureDeviceStatusList(String[] deviceArr)
        {
            Logger.LnLog("InitCaptureDeviceStatusList...");

            ArrayList statusArrayList = new ArrayList();

            for (Int32 i = 0; i < deviceArr.Length; i++)
            {
                Hashtable hash = new Hashtable();
                hash.Add(deviceArr[i], "0");
                statusArrayList.Add(hash);
            }

            Logger.LogLn("InitCaptureDeviceStatusList done.");
            return statusArrayList;
        }

        private String[] InitCaptureDevice(Int32 length)
        {
            Logger.LnLog("InitCaptureDevice...");

            // The entries are filled with empty strings, not left null, so later string
            // comparisons on them do not hit a null.
            String[] deviceArr = new String[length];
            for (Int32 i = 0; i < length; i++)
            {
                deviceArr[i] = "";
            }

            Logger.LogLn("InitCaptureDevice done.");
            return deviceArr;
        }

        /// <summary>
        /// The method is for parsing "Video and Audio Capture Sources".
        /// </summary>
        private Hashtable GetUnconnectedCaptureDeviceFilter(IList deviceConnectedStatusList)
        {
            Hashtable statusHashTable;
            IEnumerator myEnumerator = deviceConnectedStatusList.GetEnumerator();
            // This returns the first table holding a "0" value, or null if no table holds one.
            while (myEnumerator.MoveNext())
            {
                statusHashTable = myEnumerator.Current as Hashtable;
                if (statusHashTable != null && statusHashTable.ContainsValue("0"))
                {
                    return statusHashTable;
                }
            }
            return null;
        }

        private byte GetActualTunerID(byte tunerID, bool isNewLiveMachine)
        {
            Logger.LnLog("GetActualTunerID...");
            Byte actualTunerID = tunerID;
            Logger.Log($"tunerID: {tunerID.ToString()}");
            // Valid IDs are 0..5, which is three cards with two tuners each. Tuners 0/1 go to
            // entry 0, 2/3 to entry 1, and 4/5 to entry 2.
            if (tunerID > 5)
            {
                DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Invalid tuner id!");
            }

            // Get current machine assignment of PCI slot numbers to HVR2200 device instances.
            if (this.tunerDeviceInfoList == null || this.tunerDeviceInfoList.Count != 3)
            {
                DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Number of detected tuner devices is invalid!");
            }
            for (Int32 i = 0; i < this.tunerDeviceInfoList.Count; i++)
            {
                if (this.tunerDeviceInfoList[i] == null)
                {
                    DirectShowUtils.HandleRecorderException(
                        Constants.E_FAIL, "GetActualTunerID : tunerDeviceInfoList contains invalid values. Return.");
                }
                else
                {
                    UInt32 pciSlotNumber = this.tunerDeviceInfoList[i].PciSlotNumber;
                    Logger.LnLog($"PCI slot number: {pciSlotNumber.ToString()}");
                }
            }

            // Check whether all of the PCI slot numbers are in the expected order.
            Boolean IsPCISlotNumberMatch = false;
            for (Int32 i = 0; i < this.tunerDeviceInfoList.Count; i++)
            {
                UInt32 expectedPCISlotNumber = this.GetPCISlotNumber(i, isNewLiveMachine);
                Logger.Log($"expectedPCISlotNumber: {expectedPCISlotNumber.ToString()}");
                Logger.Log($"tunerDeviceInfoList->Item[{i.ToString()}]: {this.tunerDeviceInfoList[i].PciSlotNumber.ToString()}");
                if (this.tunerDeviceInfoList[i].PciSlotNumber != expectedPCISlotNumber)
                {
                    Logger.Log($"PCI number index({i.ToString()}) is not equal to {expectedPCISlotNumber.ToString()}.");
                    // The flag becomes true at the first entry whose slot differs from its
                    // expected slot. When it is true, the IDs are remapped below.
                    IsPCISlotNumberMatch = true;
                    break;
                }
            }
            if (!IsPCISlotNumberMatch)
            {
                Logger.LogLn("GetActualTunerID : all PCI slot number are in order.");
                actualTunerID = tunerID;
            }
            else
            {
                switch (tunerID)
                {
                    /// Matching rule:
                    /// 1. If T12 function call ask for 1 and 2 but PCI number was found in the 
                    /// T34 slot, we return 2 for T12 and 3 for T34. 
                    /// 2. If T56 asks for 5 and 6 but PCI number for 5 and 6 was found in the 
                    /// T12 slot, we return 0 for T56 and 1 for T12. 
                    /// 3. If T34 function call ask for 3 and 4 but PCI number 1 and 2 found in T56 slot,
                    /// we return 4 for T34, and 5 for T56.
                    case 0:
                    // Example: if tunerID is 1 and entry 0 sits in the slot expected for pair 3/4,
                    // the result is 3. The position inside the pair is kept, and the ID moves to
                    // the pair that matches that slot.
                    case 1:
                        {
                            UInt32 expectedPCISlotNumber = this.GetExpectedTuner12PCISlotNumber(isNewLiveMachine);
                            DeviceInfo device = tunerDeviceInfoList[0];
                            Logger.Log($"Expected PCI number is {expectedPCISlotNumber.ToString()}");
                            if (device.PciSlotNumber == expectedPCISlotNumber)
                            {
                                Logger.Log($"Actual PCI number [{expectedPCISlotNumber.ToString()}] matchs expected PCI number.");
                            }
                            else if (device.PciSlotNumber == this.GetExpectedTuner34PCISlotNumber(isNewLiveMachine))
                            {
                                actualTunerID = (Byte)(tunerID == 0 ? 2 : 3);
                                Logger.Log($"Actual PCI number [{device.PciSlotNumber.ToString()}] does match expected PCI number. Return {actualTunerID.ToString()}");
                            }
                            else if (device.PciSlotNumber == GetExpectedTuner56PCISlotNumber(isNewLiveMachine))
                            {
                                actualTunerID = (Byte)(tunerID == 0 ? 4 : 5);
                                Logger.Log($"Actual PCI number [{device.PciSlotNumber.ToString()}] does match expected PCI number. Return {actualTunerID.ToString()}");
                            }
                            else
                            {
                                // A slot that matches none of the three expected slots is treated
                                // as an error, not passed through.
                                DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Invalid PCI slot number is allocated to the tuner device!");
                            }
                        } break;
                    case 2:
                    case 3:
                        {
                            UInt32 expectedPCISlotNumber = this.GetExpectedTuner34PCISlotNumber(isNewLiveMachine);
                            DeviceInfo device = tunerDeviceInfoList[1];
                            Logger.Log($"Expected PCI number is {expectedPCISlotNumber.ToString()}");
                            if (device.PciSlotNumber == expectedPCISlotNumber)
                            {
                                Logger.Log($"Actual PCI number [{expectedPCISlotNumber.ToString()}] matchs expected PCI number.");
                            }
                            else if (device.PciSlotNumber == this.GetExpectedTuner12PCISlotNumber(isNewLiveMachine))
                            {
                                actualTunerID = (Byte)(tunerID == 2 ? 0 : 1);
                                Logger.Log($"Actual PCI number [{device.PciSlotNumber.ToString()}] does match expected PCI number. Return {actualTunerID.ToString()}");
                            }
                            else if (device.PciSlotNumber == GetExpectedTuner56PCISlotNumber(isNewLiveMachine))
                            {
                                actualTunerID = (Byte)(tunerID == 2 ? 4 : 5);
                                Logger.Log($"Actual PCI number [{device.PciSlotNumber.ToString()}] does match expected PCI number. Return {actualTunerID.ToString()}");
                            }
                            else
                            {
                                DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Invalid PCI slot number is allocated to the tuner device!");
                            }
                        } break;
                    case 4:
                    case 5:
                        {
                            UInt32 expectedPCISlotNumber = this.GetExpectedTuner56PCISlotNumber(isNewLiveMachine);
                            DeviceInfo device = tunerDeviceInfoList[2];
                            Logger.Log($"Expected PCI number is {expectedPCISlotNumber.ToString()}");
                            if (device.PciSlotNumber == expectedPCISlotNumber)
                            {
                                Logger.Log($"Actual PCI number [{expectedPCISlotNumber.ToString()}] matchs expected PCI number.");
                            }
                            else if (device.PciSlotNumber == this.GetExpectedTuner12PCISlotNumber(isNewLiveMachine))
                            {
                                actualTunerID = (Byte)(tunerID == 4 ? 0 : 1);
                                Logger.Log($"Actual PCI number [{device.PciSlotNumber.ToString()}] does match expected PCI number. Return {actualTunerID.ToString()}");
                            }
                            else if (device.PciSlotNumber == GetExpectedTuner34PCISlotNumber(isNewLiveMachine))
                            {
                                actualTunerID = (Byte)(tunerID == 4 ? 2 : 3);
                                Logger.Log($"Actual PCI number [{device.PciSlotNumber.ToString()}] does match expected PCI number. Return {actualTunerID.ToString()}");
                            }
                            else
                            {
                                DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Invalid PCI slot number is allocated to the tuner device!");
                            }
                        } break;
                    default:
                        // This branch cannot be reached, because IDs above 5 are rejected at the
                        // start of the method.
                        DirectShowUtils.HandleRecorderException(unchecked((Int32)0x80070057), "Invalid tuner id."); break;
                }
            }

            Logger.Log($"Actual tuner id: {actualTunerID.ToString()}");
            Logger.LogLn("GetActualTunerID DONE.");
            return actualTunerID;
        }

        // PCI Slot Number PCI ID Friendly Name
        // 0x80002817 8B 660d87b2-3816-49b4-8fac-bbdd896926b3 Friendly Name: Audio & Video Capture Source 1 Friendly Name: TVAudio - TV Tuner 1 
        // 0x80002818 8B 844543fa-6a0a-4b82-80ac-897a83721bb8 Friendly Name: Audio & Video Capture Source 2 Friendly Name: TVAudio - TV Tuner 2
        // 0x80002819 8B 2c370b71-9854-40f6-9bf6-c69b657b16be Friendly Name: Audio & Video Capture Source 3 Friendly Name: TVAudio - TV Tuner 3 
        // 0x8000281a 8B c838773c-d072-4100-bbf5-d9cf48cb5a8d Friendly Name: Audio & Video Capture Source 4 Friendly Name: TVAudio - TV Tuner 4
        // 0x8000281b 8B a0780827-6b07-40c3-8b23-0b2d5077c3ac Friendly Name: Audio & Video Capture Source 5 Friendly Name: TVAudio - TV Tuner 5
        // 0x8000281c 8B a35bf322-54e3-42c7-9738-b850b7ce9ef0 Friendly Name: Audio & Video Capture Source 6 Friendly Name: TVAudio - TV Tuner 6
        //
        // 0x80003817 0B 8c866c41-b3a0-4fc2-9eb6-04a1fbbaedb9 Friendly Name: Audio & Video Capture Source 1 Friendly Name: vbi 1 Friendly Name: TVAudio - TV Tuner 1
        // 0x80003818 0B 23bf9f5b-63f9-4814-9a39-48787ce9c6d9 Friendly Name: Audio & Video Capture Source 2 Friendly Name: vbi 2 Friendly Name: TVAudio - TV Tuner 2
        // 0x80003819 0B 441b63f4-7bf4-4b24-b360-76c85fe30a86 Friendly Name: Audio & Video Capture Source 3 Friendly Name: vbi 3 Friendly Name: TVAudio - TV Tuner 3
        // 0x8000381a 0B f07e3b26-ea37-43b4-bc35-09c9c1b3a132 Friendly Name: Audio & Video Capture Source 3 Friendly Name: vbi 4 Friendly Name: TVAudio - TV Tuner 4
        // 0x8000381b 0B 9b0e2af4-4054-4992-a6dd-8af77419aa79 Friendly Name: Audio & Video Capture Source 5 Friendly Name: vbi 5 Friendly Name: TVAudio - TV Tuner 5
        // 0x8000381c 0B 5418eb2b-0c04-4e0c-acf8-9df4a9bb08a1 Friendly Name: Audio & Video Capture Source 6 Friendly Name: vbi 6 Friendly Name: TVAudio - TV Tuner 6
        private DeviceInfo GetDeviceInfo(string tvTunerFilterDisplayName)
        {
            Logger.LnLog("Start to locate PCI slot number for tuner filter...");
            Logger.Log($"TV Tuner filter display name: {tvTunerFilterDisplayName}");
            // The method returns null when the name is null, when the list is null, or when no
            // device matches.
            if (tvTunerFilterDisplayName != null)
            {
                // Construct device IDs for every installed tuners.
                List<DeviceInfo> deviceList = this.tunerDeviceInfoList;
                if (deviceList != null)
                {
                    Logger.Log($"Number of installed tuner devices: {deviceList.Count.ToString()}");
                    for (Int32 i = 0; i < this.tunerDeviceInfoList.Count; i++)
                    {
                        DeviceInfo currentDevice = tunerDeviceInfoList[i];
                        if (currentDevice != null)
                        {
                            Logger.Log($"Current tuner device id: {currentDevice.DeviceID}");
                            // Note that the second '&' is the PCI slot number if the device is plugged in.
                            char[] splitChar = @"\&".ToCharArray();
                            // The device ID is split on '\' and '&' so its tokens line up with the
                            // tokens of the filter name.
                            String[] deviceIDTokens = currentDevice.DeviceID.Split(splitChar);

                            // The tvTunerFilterName looks like below:
                            // Friendly Name: Audio & Video Capture Source - TV Tuner - MmDevApi\PCI_VEN_15C2
                            // &DEV_000B&SUBSYS_B5000070&REV_00\{eec8e6bb-8b84-418f-bda5-5bdf516d0c37}%
                            // Since the leading part is not useful, I get the substring after
                            // the first 16 characters. The next split characters are "\" and "#&".
                            String subOfName = tvTunerFilterDisplayName.Substring(16);
                            splitChar = @"\#&".ToCharArray();
                            String[] vendor_device = subOfName.Split(splitChar);

                            int j = 0;
                            // This is a prefix match. Every device-ID token must equal the
                            // filter-name token at the same position, ignoring case. Extra
                            // trailing tokens in the filter name are allowed.
                            for (; j < deviceIDTokens.Length; ++j)
                            {
                                if (deviceIDTokens[j].Equals(vendor_device[j], System.StringComparison.OrdinalIgnoreCase) == false)
                                {
                                    // hardDevID doesn't match for current PCI device id.
                                    // skip...
                                    break;
                                }
                            }
                            if (j == deviceIDTokens.Length)
                            {
                                Logger.Log($"Found the tuner that matches device id: {currentDevice.DeviceID}");
                                // The first matching device in list order is returned.
                                return currentDevice;
                            }
                        }
                    }
                }
            }
            return null;
        }

        private UInt32 GetPCISlotNumber(Int32 pciSlotNumberArrayIndex, bool isNewLiveMachine)
        {
            // Index 0, 1 and 2 match the tuner pairs 1/2, 3/4 and 5/6. Any other index throws
            // directly instead of going through HandleRecorderException.
            switch (pciSlotNumberArrayIndex)
            {
                case 0:
                    return isNewLiveMachine ? Constants.T1_2_PCI_SLOT_NUMBER2 : Constants.T1_2_PCI_SLOT_NUMBER;
                case 1:
                    return isNewLiveMachine ? Constants.T3_4_PCI_SLOT_NUMBER2 : Constants.T3_4_PCI_SLOT_NUMBER;
                case 2:
                    return isNewLiveMachine ? Constants.T5_6_PCI_SLOT_NUMBER2 : Constants.T5_6_PCI_SLOT_NUMBER;
                default:
                    throw new RecorderException(Constants.E_FAIL, "Invalid PCI slot number array index!");
            }
        }

        private UInt32 GetExpectedTuner12PCISlotNumber(bool isNewLiveMachine)
        {
            return isNewLiveMachine ? Constants.T1_2_PCI_SLOT_NUMBER2 : Constants.T1_2_PCI_SLOT_NUMBER;
        }

        private UInt32 GetExpectedTuner34PCISlotNumber(bool isNewLiveMachine)
        {
            return isNewLiveMachine ? Constants.T3_4_PCI_SLOT_NUMBER2 : Constants.T3_4_PCI_SLOT_NUMBER;
        }

        private UInt32 GetExpectedTuner56PCISlotNumber(bool isNewLiveMachine)
        {
            return isNewLiveMachine ? Constants.T5_6_PCI_SLOT_NUMBER2 : Constants.T5_6_PCI_SLOT_NUMBER;
        }

        /// <summary>
        /// This method validates the number of tuners installed in the
        /// PCI bus is larger or equal to the maximum tuners supported
        /// by OBLETRA/DVR/Live.
        /// </summary>
        private bool IsMaximumNumberOfTunersReached()
        {
            // The limit of 16 matches the starting capacity of tunerDeviceInfoList and the check
            // in GetTBSQuadTunerIndex.
            Boolean isMaximumReached = 
                this.devices != null && this.devices.Count >= 16;

            return isMaximumReached;
        }

        /// <summary>
        /// This method finds out the number of precedent different tuners.
        /// Example:
        /// Tuner id |Device    | Number of Diff prec.
        /// -----------------------------------------
        /// 1        |WinTV-2200| 0
        /// 2        |WinTV-2200| 0
        /// 3        |WinTV-2200| 0
        /// 4        |WinTV-2200| 0
        /// 5        |WinTV-2200| 0
        /// 6        |WinTV-2200| 0
        /// 7        |TBS_6205  | 6
        /// 8        |TBS_6205  | 6
        /// </summary>
        private Byte GetNumberOfPrecedentDifferentTuners(Byte tunerFriendlyID)
        {
            Logger.LnLog("GetNumberOfPrecedentDifferentTuners...");

            Byte numberOfPrecedentDiffTuners = 0;

            Int32 i;
            // With one device or none, the result is 0. Otherwise the method counts the devices in
            // front of the first device that has the same model as the given tuner. Example: six
            // HVR-2200 tuners followed by two TBS_6205 tuners give 6 for tuners 7 and 8, and 0 for
            // tuners 1 to 6.
            if (devices.Count > 1)
            {
                for (i = 1; i < devices.Count; i++)
                {
                    Logger.Log($"i: {i.ToString()}");
                    Logger.Log($"TunerDevices.Item(i - 1).Name: {Enum.GetName(typeof(CV_TUNER), devices[i - 1].Name)}");
                    Logger.Log($"TunerDevices.Item(tunerFriendlyID - 1).Name: {Enum.GetName(typeof(CV_TUNER), devices[tunerFriendlyID - 1].Name)}");
                    // The loop stops at the first earlier device of the same model, so only a
                    // leading run of other models is counted.
                    if (devices[i - 1].Name == devices[tunerFriendlyID - 1].Name)
                    {
                        break;
                    }
                    numberOfPrecedentDiffTuners++;
                }
            }

            Logger.Log($"numberOfPrecedentDiffTuners: {numberOfPrecedentDiffTuners.ToString()}");
            return numberOfPrecedentDiffTuners;
        }

        /// <summary>
        /// This method validates that necessary DirectShow filters
        /// have been installed on ElvaRia box.
        /// </summary>
        private void ValidateDShowFilters()
        {
            String expectedFilter;
            List<String> filterArr = new List<String>();
            filterArr.Add(Constants.dShowRuntimeFileName);
            filterArr.Add(Constants.dShowRuntimeFileName2);
            for (Int32 i = 0; i < filterArr.Count; i++)
            {
                expectedFilter = filterArr[i];
                Logger.LnLog(String.Format("Checking '{0}'...", expectedFilter));
                expectedFilter = DirectShowUtils.stockDirectShowPath + expectedFilter;
                // Only the existence of each .ax file under the stock DirectShow path is checked.
                // A missing file is reported with its full path.
                if (!System.IO.File.Exists(expectedFilter))
                {
                    DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL, "Could not find .ax file!", expectedFilter);
                }
            }

            // The MPEG video and audio decoder checks apply only to the DVR service. The DVB-T
            // filters are checked for every application.
            if (DirectShowUtils.appSrc == ApplicationSource.ALROTIAService)
            {
                MPEGVideoDecoderSelector videoDecoderSelector = new MPEGVideoDecoderSelector();
                videoDecoderSelector.SelectDecoder();
                videoDecoderSelector.Validate();
                DirectShowUtils.Instance().ValidateElecardMpegAudioDecoder();
            }

            DirectShowUtils.Instance().ValidateDVBTFilters();
        }

        public static int GetTBSQuadTunerIndex(int numDevices, int k)
        {

            // More than 16 devices is an error.
            if (numDevices > 16)
            {
                Int32 MAX_NUMBER_OF_TUNERS = 16;
                DirectShowUtils.HandleRecorderException(Constants.E_FAIL, $"Maximum number of tuner supported by ElvaRia is {MAX_NUMBER_OF_TUNERS}!");
            }

            // Each quad card has four tuners, so the card count is the device count divided by 4,
            // rounded up. For example, 8 devices give 2 cards, and 9 devices give 3.
            int totalTuners = (int)Math.Ceiling(numDevices * 0.25);

            // The result lies in 1..totalTuners, because a remainder of 0 is returned as
            // totalTuners. With 8 devices, k=3 gives 1 and k=4 gives 2.
            int result = k % totalTuners;

            if (result == 0)
            {
                return totalTuners;
            }
            else
            {
                return result;
            }
        }

        public void Destroy()
        {
            GC.SuppressFinalize(this);
        }
    }
}

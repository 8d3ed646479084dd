/*
 * Describes one capture tuner and works out, once, in its constructor, which inputs it can
 * receive. The constructor stores the identifiers and graph type, then asks the shared
 * DirectShowUtils singleton about each capability. Analogue, DVB-T, DVB-S and DVB-T2 are first
 * gated on the matching CVCultureInfo setting, so a standard the culture turns off stays false
 * whatever the tuner reports. The DVB-T2 check also writes its result back into that shared
 * culture setting. Filter descriptions are added after construction and looked up by category, and
 * GetTunerInput reduces the flags to one preferred input.
 */
using System;
using System.Collections.Generic;
using CaptureAndConvert.Utilities;
using System.Runtime.InteropServices;

namespace CaptureAndConvert
{
    public class CaptureDevice
    {
        // The device id
        private byte id;
        // The device friendly id
        private byte friendlyID;
        // The device instance of same device type
        private byte instance;
        // The capture device type/name
        private CV_TUNER name;
        // The graph type
        private Type graphType;
        // The graph type description
        private string graphTypeDesc;
        // The video/audio filters
        private List<FilterInfo> filters;
        // The device driver version
        private string driverVersion;

        private bool supportExternalInput;

        /// <summary>
        /// Capability flags, filled in by the constructor; no public member changes them
        /// afterwards.
        /// </summary>
        private bool supportAnalogueTV, supportDVBT, supportDVBS, supportDVBT2,
            isUniqueFriendlyDisplayName, supportDABT, supportComposite;

        /// <summary>
        /// Stays null until a caller assigns TunerDeviceInfo.
        /// </summary>
        private DeviceInfo di = null;

        private byte liveStreamID;

        public bool IsUniqueFriendlyDisplayName
        {
            get { return isUniqueFriendlyDisplayName; }
        }

        public bool SupportExternalInput
        {
            get { return supportExternalInput; }
        }

        public bool SupportAnalogueTV
        {
            get { return supportAnalogueTV; }
        }

        public bool SupportDVBT
        {
            get { return supportDVBT; }
        }

        public bool SupportDVBS
        {
            get { return supportDVBS; }
        }

        public bool SupportDVBT2
        {
            get { return supportDVBT2; }
        }

        public bool SupportDABT
        {
            get { return supportDABT; }
        }

        public bool SupportComposite
        {
            get { return supportComposite; }
        }

        public byte Id
        {
            get { return id; }
        }

        public byte FriendlyID
        {
            get { return friendlyID; }
        }

        /// <summary>
        /// Setting Name later does not recompute the capability flags or
        /// IsUniqueFriendlyDisplayName, which were derived from the name passed to the constructor.
        /// </summary>
        public CV_TUNER Name
        {
            get { return name; }
            set { name = value; }
        }

        public byte Instance
        {
            get { return instance; }
        }

        public Type GraphType
        {
            get { return graphType; }
        }

        public string GraphTypeDescription
        {
            get { return graphTypeDesc; }
        }

        public string DriverVersion
        {
            get { return driverVersion; }
            set { }
        }

        public byte LiveStreamID
        {
            get { return liveStreamID; }
            set { liveStreamID = value; }
        }

        public DeviceInfo TunerDeviceInfo
        {
            get { return di; }
            set { di = value; }
        }

        /// <summary>
        /// graphType must not be null, because its ToString is taken for the description.
        /// </summary>
        public CaptureDevice(CV_TUNER deviceName,
            byte deviceID, byte deviceInstance, byte liveStreamId, Type graphType, string driverVersion)
        {
            id = deviceID;
            // The friendly id is one-based, so device 0 shows as 1; the byte cast wraps, so a
            // device id of 255 gives a friendly id of 0.
            friendlyID = (byte)(deviceID + 1);
            instance = deviceInstance;
            name = deviceName;
            this.graphType = graphType;
            graphTypeDesc = graphType.ToString();
            filters = new List<FilterInfo>();
            this.driverVersion = driverVersion;

            // Every flag starts false, so a capability that is not queried below, such as analogue
            // TV when the culture disables it, keeps this value.
            supportExternalInput = false;
            supportAnalogueTV = false;
            supportDVBT = false;
            supportDVBS = false;
            supportDVBT2 = false;
            supportDABT = false;
            supportComposite = false;

            liveStreamID = liveStreamId;

            supportExternalInput = DirectShowUtils.Instance().TunerSupportExternalInput(name);
            // The tuner is asked about analogue TV only when the culture allows it.
            if (DirectShowUtils.Instance().CVCultureInfo.SupportAnalogueTV)
            {
                supportAnalogueTV = DirectShowUtils.Instance().TunerSupportAnalogueTV(
                name);
            }
            // These checks also read the culture settings. The DVB-T2 check never turns that shared
            // setting off, so the order of construction does not affect later devices.
            DoesTunerSupportDVBT();
            DoesTunerSupportDVBS();
            DoesTunerSupportDVBT2();
            supportComposite = DirectShowUtils.Instance().TunerSupportComposite(name);

            // Only the two NOVA 500 models count as having a unique friendly display name.
            isUniqueFriendlyDisplayName = (name == CV_TUNER.WINTV_NOVA_T_500 ||
                name == CV_TUNER.WINTV_NOVA_TD_500);

            // DAB-T is queried without any culture check, unlike the broadcast standards above.
            supportDABT = DirectShowUtils.Instance().TunerSupportDABTOnly(
                name);

            Logger.Log(string.Format("id = {0}, friendlyID = {1}", id, friendlyID));
        }

        /// <summary>
        /// It returns null if the specific filter info is not found
        /// </summary>
        public FilterInfo GetFilterInfo(Guid category)
        {
            // Linear scan in insertion order, so when two entries share a category the one added
            // first is returned.
            for (int index = 0; index < filters.Count; index++)
            {
                if (filters[index].Category == category)
                {
                    return filters[index];
                }
            }

            return null;
        }

        public void AddFilterInfo(FilterInfo info)
        {
            // There is no duplicate check, so a second entry for an existing category can never be
            // returned by GetFilterInfo.
            filters.Add(info);
        }

        public override string ToString()
        {
            // Builds a multi-line description, one labelled value per line, separated by CRLF.
            return string.Format("{0}\r\n{1}\r\n{2}\r\n{3}\r\n{4}\r\n{5}\r\n{6}\r\n{7}\t\t\t\t\t\t\t\r\n{8}\r\n{9}\r\n{10}\r\n{11}\r\n{12}\r\n{13}",
                                "CaptureDevice info:",
                                "Name: " + name.ToString(),
                                "ID: " + id,
                                "Friendly ID: " + friendlyID,
                                "Instance: " + instance,
                                "Graph Type: " + graphType.ToString(),
                                "Graph Desc: " + graphTypeDesc,
                                "Driver: " + driverVersion,
                                "Support External Input: " + supportExternalInput.ToString(),
                                "Support Analogue TV: " + supportAnalogueTV.ToString(),
                                "Support DVB-S: " + supportDVBS.ToString(),
                                "Support DVB-T: " + supportDVBT.ToString(),
                                "Support DVB-T2: " + supportDVBT2.ToString(),
                                "Support DAB-T: " + supportDABT.ToString());
        }

        public override bool Equals(object obj)
        {
            CaptureDevice device = obj as CaptureDevice;
            // Two devices are equal when tuner name, id, graph type and instance match; friendly
            // id, driver version, live stream id and the capability flags are not compared.
            return (device != null && device.name == name && device.id == id
                && device.graphType == graphType && device.instance == instance);
        }

        /// <summary>
        /// Returns true when the registry string equals this tuner's enum name exactly, or a legacy
        /// registry name for one of four models; a WINTV_HVR_1300 device, for example, matches both
        /// "WINTV_HVR_1300" and Constants.LEGACY_TUNER_NAME_HVR1300.
        /// </summary>
        public bool IsSameRegistryTunerName(String registryTunerName)
        {
            Logger.LnLog("IsSameRegistryTunerName...");

            // A null name is logged and treated as no match instead of throwing.
            if (registryTunerName == null)
            {
                Logger.Log("registryTunerName has a NULL reference!");
                return false;
            }

            Logger.Log(string.Format("registryTunerName: {0}",	registryTunerName));

            bool sameTunerName = false;
            // String.Equals here is ordinal and case-sensitive, so a lower-case registry name does
            // not match.
            if (registryTunerName.Equals(name.ToString()))
            {
                sameTunerName = true;
            }
            else
            {
                // Only these four models accept a legacy name; every other tuner must match the
                // enum name itself.
                switch (name)
                {
                    case CV_TUNER.WINTV_HVR_1300:
                        if (registryTunerName.Equals(Constants.LEGACY_TUNER_NAME_HVR1300))
                            sameTunerName = true;
                        break;
                    case CV_TUNER.WINTV_HVR_1700:
                        if (registryTunerName.Equals(Constants.LEGACY_TUNER_NAME_HVR1700))
                            sameTunerName = true;
                        break;
                    case CV_TUNER.WINTV_NOVA_T_500:
                        if (registryTunerName.Equals(Constants.LEGACY_TUNER_NAME_NOVA_T_500))
                            sameTunerName = true;
                        break;
                    case CV_TUNER.WINTV_NOVA_TD_500:
                        if (registryTunerName.Equals(Constants.LEGACY_TUNER_NAME_NOVA_TD_500))
                            sameTunerName = true;
                        break;
                }
            }
            Logger.Log(string.Format("Same tuner name: {0}", sameTunerName.ToString()));

            Logger.LogLn("IsSameRegistryTunerName DONE.");
            return sameTunerName;
        }

        /// <summary>
        /// Picks one input by fixed priority: DVB-T, then DVB-S, then DAB-T, then composite. A
        /// tuner with both DVB-T and DVB-S gives DVBT, and one that supports only analogue, DVB-T2
        /// or external input gives Unknown.
        /// </summary>
        public TunerInput GetTunerInput()
        {
            if (supportDVBT)
                return TunerInput.DVBT;
            if (supportDVBS)
                return TunerInput.DVBS;
            if (supportDABT)
                return TunerInput.DABT;
            if (supportComposite)
                return TunerInput.Composite;

            return TunerInput.Unknown;
        }

        private void CheckTunerFriendlyDisplayName()
        {
            isUniqueFriendlyDisplayName = (name == CV_TUNER.WINTV_NOVA_T_500 ||
                name == CV_TUNER.WINTV_NOVA_TD_500);
        }

        private void DoesTunerSupportExternalInput()
        {
            supportExternalInput = DirectShowUtils.Instance().TunerSupportExternalInput(name);
        }

        private void DoesTunerSupportAnalogueTV()
        {
            if (DirectShowUtils.Instance().CVCultureInfo.SupportAnalogueTV)
            {
                supportAnalogueTV = DirectShowUtils.Instance().TunerSupportAnalogueTV(
                name);
            }
        }

        /// <summary>
        /// Called from the constructor; when the culture disables DVB-T the tuner is not queried at
        /// all.
        /// </summary>
        private void DoesTunerSupportDVBT()
        {
            if (!DirectShowUtils.Instance().CVCultureInfo.SupportDVBT)
            {
                supportDVBT = false;
                return;
            }
            supportDVBT = DirectShowUtils.Instance().TunerSupportDVBT(
                name);
        }

        /// <summary>
        /// Same gate as DVB-T: with DVB-S disabled by the culture the tuner is not queried.
        /// </summary>
        private void DoesTunerSupportDVBS()
        {
            if (!DirectShowUtils.Instance().CVCultureInfo.SupportDVBS)
            {
                supportDVBS = false;
                return;
            }

            supportDVBS = DirectShowUtils.Instance().TunerSupportDVBS(
                name);
        }

        /// <summary>
        /// Also gated by the culture, but unlike the other checks its result feeds back into that
        /// culture setting.
        /// </summary>
        private void DoesTunerSupportDVBT2()
        {
            if (!DirectShowUtils.Instance().CVCultureInfo.SupportDVBT2)
            {
                supportDVBT2 = false;
                return;
            }

            supportDVBT2 = Convert.ToBoolean(DirectShowUtils.Instance().TunerSupportDVBT2(name));
            // Merges the tuner's result into the shared culture setting. A tuner that reports
            // false leaves the setting on, so later devices are still queried.
            DirectShowUtils.Instance().CVCultureInfo.SupportDVBT2 |= supportDVBT2;
        }

        private void DoesTunerSupportDABTOnly()
        {
            supportDABT = DirectShowUtils.Instance().TunerSupportDABTOnly(name);
        }

        private void DoesTunerSupportComposite()
        {
            supportComposite = DirectShowUtils.Instance().TunerSupportComposite(name);
        }
    }
}

/*
 * Models the results of a DVB channel scan. A DvbChannel owns a list of DvbNetwork entries, and
 * each network owns its DvbService list and the tuning parameters for one transport stream; both
 * types are serialized to XML through XmlSerializer attributes. A network must be checked with
 * DetectValidity before it is offered to DvbChannel.AddADVBNetwork, because that method only
 * accepts networks whose IsValid flag is already true. DetectValidity derives the flag from the
 * tuning fields and from how many services are visible. Visible-service totals roll up from
 * services to networks to the channel, counting only valid networks. Mpeg2Section is a separate
 * holder for one section request, including a raw buffer pointer, with helpers that recognise the
 * PAT, NIT and SDT by their fixed PID and table ID pairs.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Diagnostics;
using CaptureAndConvert.Utilities;//Log

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// One transport stream of a DVB network: its identifiers, its terrestrial or satellite tuning
    /// parameters, and the services it carries.
    /// </summary>
    [Serializable]
    public class DvbNetwork
    {
        #region "variables"
        //dvb network stuff
        ushort networkNumber; 

        //dvb service
        ushort transportStreamId; 
        /// <summary>
        /// Created empty in the constructor and exposed only through a getter, so XmlSerializer
        /// fills it by adding items rather than replacing the list.
        /// </summary>
        List<DvbService> dvbServices; 

        ushort originalNetworkId;
        string networkName; 

        //DVBT tuning parameters only
        int frequency; //in kHz
        int bandwidth; //in hz

        ushort mheg5Id;
        int symbolRate;
        Polarisation_CV signalPolarisation;
        ModulationType_CV modulation;
        BinaryConvolutionCodeRate_CV innerFECRate;

        /// <summary>
        /// Set by DetectValidity; it gates AddADVBNetwork and both sub-channel totals.
        /// </summary>
        bool isValid;
        string defaultAuthority;

        //debug
        TextWriterTraceListener logger;
        /// <summary>
        /// Kept in step with symbolRate by the SymbolRate setter and by Clone: a non-zero symbol
        /// rate marks the network as satellite, and this flag picks which tuning check applies.
        /// </summary>
        bool     isDVBS;
        #endregion

        #region "Constructors and overrides"
        public DvbNetwork() 
        {
            networkNumber = 0;
            transportStreamId = 0;
            dvbServices = new List<DvbService>();
            originalNetworkId = 0; 
            networkName = string.Empty;
            frequency = 0;
            bandwidth = 0;
            mheg5Id = 0;
            symbolRate = 0;
            signalPolarisation = Polarisation_CV.POLARISATION_NOT_SET;
            modulation = ModulationType_CV.MOD_NOT_SET;
            innerFECRate = BinaryConvolutionCodeRate_CV.BCC_RATE_NOT_SET;
            isValid = false;
            // Starts empty so that the first assignment through DefaultAuthority is accepted by
            // its write-once rule.
            defaultAuthority = "";
            // While null, every log message from this class goes to the default Logger output
            // instead of a per-network listener.
            logger = null;
            isDVBS = false;
        }

        
        /// <summary>
        /// Network summary followed by the text of each non-null service, with a blank line between
        /// entries; null entries are skipped.
        /// </summary>
        public override string ToString()
        {
            string myStr;
            int i;
            myStr = ToStringNetwork();
            //Services
            if (dvbServices != null && dvbServices.Count > 0)
            {
                 for (i=0; i< dvbServices.Count; i++)
                 {
                     if (dvbServices[i] != null)
                     {
                         myStr = myStr + "\r\n\r\n" + dvbServices[i].ToString();
                     }
                 }
            }
            return myStr;
        }
        #endregion

        #region "Public methods"
        //Detect visibility of dvb services in this network
        //This also set the network validity 
        public void DetectValidity()
        {
            int i;
            int invisibleCount;
            string msg;
            int freq = frequency;

            Log(String.Format("DvbNetwork::DetectValidity on {0} ", freq.ToString()));

            Log(String.Format("Number of Dvb services: {0}", dvbServices.Count));

            // The network is assumed valid, then cleared if the tuning check fails or if no
            // service is visible.
            isValid = true;

            // Counts services whose IsVisible is false; each one is logged as encrypted. The
            // tuning check used just below is chosen by isDVBS, and the satellite check also needs
            // a symbol rate and a polarisation.
            invisibleCount = 0;

            //check network validity first before checking all dvb services
            if ((isDVBS && IsValidDVBSNetwork()) || (!isDVBS && IsValidDVBTNetwork()))
            {
                //Check dvb channel validity
                for (i = 0; i < dvbServices.Count; i++)
                {
                    //count number of encrypted services
                    if (!dvbServices[i].IsVisible)
                    {
                        invisibleCount++;
                        msg = String.Format("Found an encrypted DVB Service: {0}",dvbServices[i].ServiceName);
                        if (logger != null)
                        {
                            CaptureAndConvert.Utilities.Logger.Log(logger, String.Format("{0}", msg));
                        }
                        else
                        {
                            CaptureAndConvert.Utilities.Logger.Log(String.Format("{0}", msg));
                        }
                    }
                }
                msg = String.Format("Number of encrypted DVB services: {0}", invisibleCount);
                if (logger != null)
                {
                    CaptureAndConvert.Utilities.Logger.Log(logger, String.Format("{0}", msg));
                }
                else
                {
                    CaptureAndConvert.Utilities.Logger.Log(String.Format("{0}", msg));
                }
                // Uses >= so that an empty service list also invalidates the network (0 >= 0).
                // With 5 services and 2 invisible, 2 >= 5 fails and the network stays valid.
                if (invisibleCount >= dvbServices.Count)
                {
                    msg = "All DVB services are invisible!!";
                    if (logger != null)
                    {
                        CaptureAndConvert.Utilities.Logger.Log(logger, String.Format("{0}", msg));
                    }
                    else
                    {
                        CaptureAndConvert.Utilities.Logger.Log(String.Format("{0}", msg));
                    }
                    isValid = false;
                }
                
            }
            else
            {
                // When the tuning check fails the services are not examined at all.
                isValid = false;
            }

            // If the tuning check failed, invisibleCount is still zero, so every service is
            // reported as FTA; on a valid network with 5 services and 2 invisible this logs 3.
            int c = dvbServices.Count - invisibleCount;
            msg = String.Format("Number of FTA DVB services: {0}", c.ToString());
            if (logger != null)
            {
                CaptureAndConvert.Utilities.Logger.Log(logger, String.Format("{0}", msg));
            }
            else
            {
                CaptureAndConvert.Utilities.Logger.Log(String.Format("{0}", msg));
            }

            msg = "DvbNetwork::DetectValidity done.";
            if (logger != null)
            {
                CaptureAndConvert.Utilities.Logger.Log(logger, String.Format("{0}", msg));
            }
            else
            {
                CaptureAndConvert.Utilities.Logger.Log(String.Format("{0}", msg));
            }
        }

        /// <summary>
        /// Identity is frequency, bandwidth, ONID and TSID only; name, services, modulation and
        /// validity are ignored, so two scans of the same stream compare equal even if their
        /// service lists differ.
        /// </summary>
        public override bool Equals(object obj)
        {
            DvbNetwork dvbnetwork = obj as DvbNetwork;
            if (dvbnetwork == null)
            {
                return false;
            }
            bool retval = (dvbnetwork.frequency == frequency) && (dvbnetwork.bandwidth == bandwidth) && (dvbnetwork.originalNetworkId == originalNetworkId) && (dvbnetwork.transportStreamId == transportStreamId);

            return retval;
        }

        public string ToStringNetwork()
        {
            // Twelve lines, each ending in CRLF including the last; ToString uses this text, and
            // the validity checks log it whenever they fail.
            string[] lines = new string[12];
            bool dvbsNetwork;

            lines[0] = "Frequency:".PadRight(25) + frequency;
            lines[1] = "Bandwidth:".PadRight(25) + bandwidth;
            lines[2] = "ONID:".PadRight(25) + originalNetworkId;
            lines[3] = "TSID:".PadRight(25) + transportStreamId;
            lines[4] = "Network Name:".PadRight(25) + networkName;
            lines[5] = "MHEG5ID:".PadRight(25) + mheg5Id;
            lines[6] = "SymbolRate:".PadRight(25) + symbolRate;
            lines[7] = "SignalPolarisation:".PadRight(25) + Enum.GetName(typeof(Polarisation_CV), signalPolarisation);
            lines[8] = "ModulationType:".PadRight(25) + Enum.GetName(typeof(ModulationType_CV), modulation);
            lines[9] = "InnerFECRate:".PadRight(25) + Enum.GetName(typeof(BinaryConvolutionCodeRate_CV), innerFECRate);
            lines[10] = "Default Authority:".PadRight(25) + defaultAuthority.ToString();
            dvbsNetwork = isDVBS;
            lines[11] = "Is DVBS:".PadRight(25) + dvbsNetwork.ToString();
            
            return String.Format("{0}\r\n{1}\r\n{2}\r\n{3}\r\n{4}\r\n{5}\r\n{6}\r\n{7}\r\n{8}\r\n{9}\r\n{10}\r\n{11}\r\n", lines);
        }

        /// <summary>
        /// Runs the same tuning check as DetectValidity, without touching isValid or looking at the
        /// services.
        /// </summary>
        public bool IsValidDVBNetwork()
        {
            bool retval;
            if (isDVBS)
            {
                retval = IsValidDVBSNetwork();
            }
            else
            {
                retval = IsValidDVBTNetwork();
            }
            return retval;
        }
        public bool IsValidDVBTNetwork()
        {
            // Terrestrial rule: ONID and TSID must be non-zero, the name must be non-null (an
            // empty name passes) and the frequency must be positive.
            bool bIsValid = ((this.originalNetworkId != 0) && (this.transportStreamId != 0) &&
                        (this.networkName != null) && this.frequency > 0);

            if (!bIsValid)
            {
                Log(ToStringNetwork());
            }

            return bIsValid;
        }
        public bool IsValidDVBSNetwork()
        {
            // The satellite rule adds a positive symbol rate and a polarisation at or after
            // POLARISATION_LINEAR_H in enum order; any value ordered before it fails.
            bool bIsValid = ((this.originalNetworkId != 0) && (this.transportStreamId != 0) &&
                        (this.networkName != null) && this.frequency > 0 &&
                        symbolRate > 0 && signalPolarisation >= Polarisation_CV.POLARISATION_LINEAR_H);

            if (!bIsValid)
            {
                Log(ToStringNetwork());
            }

            return bIsValid;
        }

        public bool IsValidOriginalNetworkID()
        {
            return (this.originalNetworkId != 0);
        }

        public bool IsValidTransportStreamID()
        {
            return (this.transportStreamId != 0);
        }

        public DvbNetwork Clone()
        {
            // Copies scalar settings only, so the clone starts with an empty service list and no
            // logger.
            DvbNetwork myNetwork = new DvbNetwork();

            myNetwork.networkNumber = networkNumber;
            myNetwork.transportStreamId = transportStreamId;
            myNetwork.originalNetworkId = originalNetworkId;
            myNetwork.networkName = networkName;
            myNetwork.frequency = frequency;
            myNetwork.bandwidth = bandwidth;
            myNetwork.mheg5Id = mheg5Id;
            myNetwork.symbolRate = this.symbolRate;
            // Recomputed from the symbol rate rather than copied, matching what the SymbolRate
            // setter does.
            myNetwork.isDVBS = (this.symbolRate > 0);
            myNetwork.signalPolarisation = signalPolarisation;
            myNetwork.modulation = modulation;
            myNetwork.innerFECRate = innerFECRate;
            myNetwork.isValid = this.isValid;
            // Goes through the DefaultAuthority setter; because the new instance's value is empty,
            // the write is accepted, and Constants.CRID_PREFIX is prepended if IsEPGCridValid
            // rejects the current value.
            myNetwork.DefaultAuthority = this.defaultAuthority;

            return myNetwork;
        }
        #endregion

        #region "Properties"
        
        [XmlAttribute(AttributeName = "IsValid")]
        public bool IsValid
        {
            get { return isValid; }
            set { isValid = value; }
        }
        [XmlAttribute(AttributeName = "MHEG5Id")]
        public ushort Mheg5Id
        {
            get { return mheg5Id; }
            set { mheg5Id = value; }
        }
        [XmlAttribute(AttributeName = "SymbolRate")]
        public int SymbolRate
        {
            get { return symbolRate; }
            set {
                // IsDVBS has no setter and is skipped by XmlSerializer, so after deserialization
                // the flag is rebuilt here from the SymbolRate attribute.
                symbolRate = value;
                isDVBS = (value > 0);
            }
        }
        /// <summary>
        /// Readonly decided by the non zero symbol rate
        /// </summary>
        public bool IsDVBS
        {
            get { return isDVBS; }
        }

        [XmlAttribute(AttributeName = "Polarisation")]
        public Polarisation_CV SignalPolarisation
        {
            get { return signalPolarisation; }
            set { signalPolarisation = value; }
        }
        [XmlAttribute(AttributeName = "Modulation")]
        public ModulationType_CV Modulation
        {
            get { return modulation; }
            set { modulation = value; }
        }
        [XmlAttribute(AttributeName = "InnerFECRate")]
        public BinaryConvolutionCodeRate_CV InnerFECRate
        {
            get { return innerFECRate; }
            set { innerFECRate = value; }
        }
        [XmlAttribute(AttributeName = "TSId")]
        public ushort TransportStreamID
        {
            get { return transportStreamId; }
            set { transportStreamId = value; }
        }
        [XmlAttribute(AttributeName = "ONID")]
        public ushort OriginalNetworkID
        {
            get { return originalNetworkId; }
            set { originalNetworkId = value; }
        }
        [XmlAttribute(AttributeName = "Frequency")]
        public int Frequency
        {
            get { return frequency; }
            set { frequency = value; }
        }
        [XmlAttribute(AttributeName = "Bandwidth")]
        public int Bandwidth
        {
            get { return bandwidth; }
            set { bandwidth = value; }
        }

        /// <summary>
        /// DVB Services
        /// </summary>
        [XmlArrayItem(ElementName = "DVBService", IsNullable = true, Type = typeof(DvbService))]
        [XmlArray("DvbServices")]
        public List<DvbService> DvbServices
        {
            get { return dvbServices; }
        }

        [XmlAttribute(AttributeName = "Name")]
        public string NetworkName
        {
            get { return networkName; }
            set { networkName = value; }
        }

        [XmlAttribute(AttributeName = "Number")]
        public ushort NetworkNumber
        {
            get { return networkNumber; }
            set { networkNumber = value; }
        }

        [XmlIgnore]
        public int TotalSubChannelsFound
        {
            // Returns 0 for a network not marked valid, whatever the list holds; otherwise the
            // full count, including invisible and null entries.
            get { return isValid ? (dvbServices != null ? dvbServices.Count : 0): 0; }
        }

        [XmlIgnore]
        public int TotalSubChannelsVisible
        {
            get {
                int visibleSubChannels = 0;
                int i;
                // Only valid networks contribute, and null entries are skipped.
                if (isValid && dvbServices != null)
                {
                    for (i = 0; i < dvbServices.Count; i++)
                    {
                        if (dvbServices[i] != null)
                        {
                            if (dvbServices[i].IsVisible)
                            {
                                visibleSubChannels++;
                            }
                        }
                    }
                }
                return visibleSubChannels; 
            }
        }
        [XmlIgnore]
        public string DefaultAuthority
        {
            get { return defaultAuthority; }
            set
            {
                // Write-once: a value is stored only while the current one is null or empty, and
                // later assignments are ignored. When IsEPGCridValid rejects the value,
                // Constants.CRID_PREFIX is prepended before storing.
                if (String.IsNullOrEmpty(defaultAuthority))
                {
                    if (!DirectShowUtils.Instance().IsEPGCridValid(value))
                    {
                        defaultAuthority = Constants.CRID_PREFIX + value;
                    }
                    else
                    {
                        defaultAuthority = value;
                    }
                }
            }
        }

        [XmlIgnore]
        public TextWriterTraceListener Logger
        {
            get { return logger; }
            set { logger = value; }
        }
        #endregion
        /// <summary>
        /// Sends the message to the per-network listener when one is set, otherwise to the default
        /// Logger output; unlike the Log helpers in the other classes, it does not catch
        /// exceptions.
        /// </summary>
        void Log(string msg)
        {
            if (logger != null)
            {
                CaptureAndConvert.Utilities.Logger.Log(logger, String.Format("{0}", msg));
            }
            else
            {
                CaptureAndConvert.Utilities.Logger.Log(String.Format("{0}", msg));
            }
        }
    }

    [Serializable]
    [XmlRootAttribute("Channel", Namespace = "http://www.elvaria.com.au")]
    public class DvbChannel
    {
        #region "Variables"
        int versionNumber;
        /// <summary>
        /// Filled through AddADVBNetwork, or by XmlSerializer through the getter-only DvbNetworks
        /// list.
        /// </summary>
        List<DvbNetwork> pDvbNetworks;
        TextWriterTraceListener dvbChannelLog;
        #endregion

        #region "Constructor"
        public DvbChannel()
        {
            versionNumber = 1;
            pDvbNetworks = new List<DvbNetwork>();
        }
        #endregion

        #region "Current"
        /// <summary>
        /// Rejects null networks and networks not yet marked valid, returning false; no duplicate
        /// check is made, so the same network can be added twice.
        /// </summary>
        public bool AddADVBNetwork(DvbNetwork dn)
        {
            if (dn != null)
            {
                if (dn.IsValid)
                {
                    pDvbNetworks.Add(dn);
                    return true;
                }
            }
            return false;
        }

        #endregion
        /// <summary>
        /// Whether there are valid dvb networks and services inside
        /// </summary>
        /// <returns></returns>
        public bool IsValid()
        {
            // The channel is valid when at least one entry is non-null and valid, and an empty
            // list returns false at once. With 3 networks of which 1 is null and 1 invalid, 2 < 3,
            // so the result is true.
            int invalidNetworks;
            //Verify we have a network
            Log("DvbChannel::IsValid...");

            Log(String.Format("Number of DVB networks: {0}", pDvbNetworks.Count));

            if (pDvbNetworks.Count == 0)
            {
                //we've found no networks, no point moving on
                return false;
            }
            invalidNetworks = 0;
            foreach (DvbNetwork dvbnetwork in pDvbNetworks)
            {
                if (dvbnetwork == null)
                {
                    invalidNetworks++;
                }
                else
                {
                    if (!dvbnetwork.IsValid)
                    {
                        invalidNetworks++;
                        Log(String.Format("Invalid DVB network: {0}", dvbnetwork.NetworkName));
                    }
                }
            }

            Log(String.Format("Number of invalid DVB networks: {0}", invalidNetworks));

            // When every entry is null or invalid, invalidNetworks equals the count and the result
            // is false.
            if (invalidNetworks >= pDvbNetworks.Count)
            {
                Log("All Dvb networks are invalid.");
                return false;
            }
            return true;
        }

        #region "Properties"

        [XmlArrayItem(ElementName = "DVBNetwork", IsNullable = true, Type = typeof(DvbNetwork))]
        [XmlArray("DvbNetworks")]
        public List<DvbNetwork> DvbNetworks
        {
            get { return pDvbNetworks; }
        }

        [XmlAttribute(AttributeName = "Version")]
        public int VersionNumber
        {
            get { return versionNumber; }
            // Only zero is accepted; any other value, including one read from XML, is ignored, so
            // a deserialized channel keeps 1 unless the attribute says 0.
            set
            {
                if (value == 0)
                {
                    versionNumber = 0;
                }
            }
        }
        [XmlIgnore]
        public TextWriterTraceListener DvbChannelLog
        {
            get { return dvbChannelLog; }
            set { dvbChannelLog = value; }
        }
        [XmlIgnore]
        public int TotalSubChannelsVisible
        {
            get
            {
                int visibleSubChannels = 0;
                int i;
                if (pDvbNetworks != null)
                {
                    for (i = 0; i < pDvbNetworks.Count; i++)
                    {
                        if (pDvbNetworks[i] != null)
                        {
                            // Adds each network's visible total, which is zero for networks not
                            // marked valid.
                            visibleSubChannels = pDvbNetworks[i].TotalSubChannelsVisible + visibleSubChannels;
                        }
                    }
                }
                return visibleSubChannels;
            }
        }
        #endregion

        /// <summary>
        /// Writes only when DvbChannelLog is set, flushing after each line so it reaches the
        /// listener at once; write errors are swallowed.
        /// </summary>
        void Log(String msg)
        {
            try
            {
                if (dvbChannelLog != null && msg != null)
                {
                    dvbChannelLog.WriteLine(msg);
                    dvbChannelLog.Flush();
                }
            }
            catch (Exception)
            {
                //ah well
            }
        }
    }

    /// <summary>
    /// Holds one section request: the PID and table ID to match, a timeout, a raw buffer pointer
    /// and progress flags. The class never allocates or frees the buffer, so whoever sets Buf owns
    /// that memory and must keep it alive while the pointer is in use.
    /// </summary>
    public unsafe class Mpeg2Section
    {
        #region "Variables"
        ushort packetID;
        byte tableID;
        UInt32 timeout;
        byte* buf;
        bool segmented;
        byte versionNumber;
        ushort tableIdExtension;
        bool sectionDone;
        ushort dvbtServiceID;
        #endregion

        #region "Constructors and Destructors"
        public Mpeg2Section()
        {
            packetID = 0;
            tableID = 0;
            timeout = 0;
            buf = null;
            segmented = false;
            versionNumber = 0;
            tableIdExtension = 0;
            sectionDone = false;
            dvbtServiceID = 0;
        }
        #endregion

        #region "Public methods"
        /// <summary>
        /// Whether dvb Service id sis non zero
        /// </summary>
        /// <returns></returns>
        public bool IsValidDvbtServiceID()
        {
            // Reads through the property; zero means no service ID has been set.
            return DvbtServiceID != 0 ? true : false;
        }

        /// <summary>
        /// Whether last captured section is PAT or not
        /// </summary>
        /// <returns></returns>
        public bool IsTable_PAT()
        {         
            // PID 0 with table ID 0 is the MPEG-2 Program Association Table.
            return (packetID == 0 && tableID == 0) ? true : false;
        }

        public bool IsTable_NIT()
        {
            // PID 0x10 with table ID 0x40 is the DVB Network Information Table for the actual
            // network.
            return (packetID == 16 && tableID == 64) ? true : false;
        }

        public bool IsTable_SDT()
        {
            // PID 0x11 with table ID 0x42 is the DVB Service Description Table for the actual
            // transport stream.
            return (packetID == 17 && tableID == 66) ? true : false;
        }

        #endregion

        #region "Properties"
        public ushort PacketID
        {
            get { return packetID; }
            set { packetID = value; }
        }
        /// <summary>
        /// The pointer is exposed as is, with no length or bounds stored here, so callers must know
        /// the valid size from elsewhere.
        /// </summary>
        public byte* Buf
        {
            get { return buf; }
            set { buf = value; }
        }
        public byte TableID
        {
            get { return tableID; }
            set { tableID = value; }
        }
        public UInt32 Timeout
        {
            get { return timeout; }
            set { timeout = value; }
        }
        public bool Segmented
        {
            get { return segmented; }
            set { segmented = value; }
        }
        public byte VersionNumber
        {
            get { return versionNumber; }
            set { versionNumber = value; }
        }
        public ushort TableIdExtension
        {
            get { return tableIdExtension; }
            set { tableIdExtension = value; }
        }
        public bool SectionDone
        {
            get { return sectionDone; }
            set { sectionDone = value; }
        }
        public ushort DvbtServiceID
        {
            get { return dvbtServiceID; }
            set { dvbtServiceID = value; }
        }
        
        #endregion
    }
}

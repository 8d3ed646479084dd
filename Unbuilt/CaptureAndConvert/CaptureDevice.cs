using System;
using System.Collections;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using CaptureAndConvert;
using CaptureAndConvert.Graphs;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert
{
    /// <summary>
    /// The CaptureDevice class is the base class of all
    /// capture devices.  An capture device is a combination of a video/audio 
    /// capture card and the filter graph used for video and(or) audio capturing.
    /// It encapsulates several pieces of information:
    /// 
    /// 1) The card can be identified by a name.  If there are multiple 
    /// instanaces of cards with the same name, A instance number is also 
    /// provided.
    /// 
    /// 2) The encoding capbility of the card. The encoding capability 
    /// includes the following:
    /// - Does the card support digital encoding
    /// - Does the card support hardware encoding
    /// - Does the card support MPEG-1
    /// - Does the card support MPEG-2
    /// - Does the card support DVD ?
    /// - What input devices are supported
    /// - What audio(ie. RCA jack) inputs are supported
    /// - What video(ie. RCA jack or S-Video jack) inputs are supported 
    /// 
    /// 3) The Direct Show Filter Graph which is used to perform video and audio
    /// capturing.
    /// 
    /// 4) Filter graph filters information: The Direct Show filter information
    /// which is needed to render a filter into the given filter graph.
    /// </summary>
    public class CaptureDevice
    {
        /// <summary>
        /// Construct capture device.
        /// </summary>
        /// <param name="deviceName">Capture device name.</param>
        /// <param name="deviceInstance">Capture device instance.</param>
        /// <param name="graphType">The Type of the filter graph to be built for this device. 
        /// The 'graphType' has to derive from either VideoCaptureGraph or AnalogueCaptureGraph.</param>
        public CaptureDevice (string deviceName, int deviceInstance, int registryInstance, Type graphType, 
            string driverVersion, 
            ALROTIACultureInfo dvrCultureInfo, 
            bool isCompositeSupported,
            bool isAnalogueTVSupported,
            bool isDvbtTVSupported, int friendlyID)
        {
            // nextId is public, static and not locked. Ids are unique only while devices are built
            // on one thread and nothing else writes nextId.
            id = nextId++;
            this.friendlyID = friendlyID;

            name  = deviceName;
            instance = deviceInstance;

            this.graphType     = graphType;
            this.graphTypeDesc = graphType.Name;

            filters = new ArrayList();

            this.registryInstance = registryInstance;

            this.driverVersion = driverVersion;          
            this.dvrCultureInfo = dvrCultureInfo;
            this.isCompositeSupported = isCompositeSupported;
            this.isDvbtTVSupported = isDvbtTVSupported;
            // The isAnalogueTVSupported argument is ignored. Analogue TV is always turned off
            // here, both on this device and on the shared culture info.
            this.isAnalogueTVSupported = false;
            this.dvrCultureInfo.IsAnalogueTVSupported = false;

            // This must run after graphType and dvrCultureInfo are set, because it reads both. It
            // may also write IsDvbtTVSupported back to dvrCultureInfo, and that object can be
            // shared with other devices.
            IsGraphSupportDvbtTV();

            captureDeviceDebugName = name + "[" + friendlyID + "]";
            Logger.Log(string.Format("id = {0}, registryInstance = {1}, friendlyID = {2}", id,
                registryInstance, friendlyID));
        }


        public CaptureDevice(string deviceName, int deviceInstance, int registryInstance, Type graphType,
            string driverVersion,
            ALROTIACultureInfo dvrCultureInfo, 
            bool isCompositeSupported,
            bool isAnalogueTVSupported,
            bool isDvbtTVSupported)
        {
            id = nextId++;
            // With no friendly ID given, it defaults to id + 1, so the first device built gets 1.
            friendlyID = id + 1;

            name = deviceName;
            instance = deviceInstance;

            this.graphType = graphType;
            this.graphTypeDesc = graphType.Name;

            filters = new ArrayList();

            this.registryInstance = registryInstance;

            this.driverVersion = driverVersion;
            this.dvrCultureInfo = dvrCultureInfo;
            this.isCompositeSupported = isCompositeSupported;
            this.isDvbtTVSupported = isDvbtTVSupported;
            this.isAnalogueTVSupported = false;
            this.dvrCultureInfo.IsAnalogueTVSupported = false;

            IsGraphSupportDvbtTV();

            captureDeviceDebugName = name + "[" + friendlyID + "]";
            Logger.Log(string.Format("id = {0}, registryInstance = {1}, friendlyID = {2}", id,
                registryInstance, friendlyID));
        }


        public CaptureDevice(string deviceName, int deviceInstance, int registryInstance, Type graphType,
            string driverVersion)
        {
            id = nextId++;
            friendlyID = id + 1;

            name = deviceName;
            instance = deviceInstance;

            this.graphType = graphType;
            this.graphTypeDesc = graphType.Name;

            filters = new ArrayList();

            this.registryInstance = registryInstance;

            this.driverVersion = driverVersion;
            // dvrCultureInfo is null at this point, so it is only written when set.
            // IsGraphSupportDvbtTV treats a null culture info as no DVB-T support.
            this.dvrCultureInfo = null;
            this.isCompositeSupported = false;
            this.isAnalogueTVSupported = false;
            if (this.dvrCultureInfo != null)
                this.dvrCultureInfo.IsAnalogueTVSupported = false;

            IsGraphSupportDvbtTV();

            captureDeviceDebugName = name + "[" + friendlyID + "]";
            Logger.Log(string.Format("id = {0}, registryInstance = {1}, friendlyID = {2}", id,
                registryInstance, friendlyID));
        }
                
        public CaptureDevice(string deviceName, int deviceInstance, int registryInstance, Type graphType)
        {
            id = nextId++;
            friendlyID = id + 1;

            name = deviceName;
            instance = deviceInstance;
            
            this.graphType = graphType;            
            this.graphTypeDesc = graphType.Name;

            filters = new ArrayList();
            
            this.registryInstance = registryInstance;
            driverVersion = "N/A";
            // The culture info is null here, so the assignment below is skipped. The same
            // applies in the next constructor.
            this.dvrCultureInfo = null;
            this.isCompositeSupported = false;
            this.isAnalogueTVSupported = false;
            if (this.dvrCultureInfo != null)
                this.dvrCultureInfo.IsAnalogueTVSupported = false;
            IsGraphSupportDvbtTV();
            captureDeviceDebugName = name + "[" + friendlyID + "]";
            Logger.Log(string.Format("id = {0}, registryInstance = {1}, friendlyID = {2}", id,
                registryInstance, friendlyID));
        }

        public CaptureDevice(string deviceName, int deviceInstance, Type graphType)
        {
            id = nextId++;
            friendlyID = id + 1;

            name = deviceName;
            instance = deviceInstance;

            this.graphType = graphType;
            this.graphTypeDesc = graphType.Name;

            filters = new ArrayList();
            
            driverVersion = "N/A";
            this.dvrCultureInfo = null;
            this.isAnalogueTVSupported = false;
            if (this.dvrCultureInfo != null)
                this.dvrCultureInfo.IsAnalogueTVSupported = false;
            IsGraphSupportDvbtTV();
            captureDeviceDebugName = name + "[" + friendlyID + "]";
            Logger.Log(string.Format("id = {0}, registryInstance = {1}, friendlyID = {2}", id,
                "N/A", friendlyID));
        }

        /// <summary>
        /// Returns a reference to the filter info specified by
        /// the category.  Return null if cannot
        /// find such a filter info in the filter info list.
        /// </summary>        
        public FilterInfo GetFilterInfo(Guid category)
        {
                        
            // Returns the first entry whose category matches, in the order filters were added.
            // Name and instance are not compared.
            for (int index=0; index < filters.Count; index++)
            {
                FilterInfo filter  = (FilterInfo) filters[index];
                if (filter.Category == category)
                {
                    return filter;
                }
            }
            return null;
        }

        //
        // Add the new filter name and instance to the list of filters managed by
        // this instance
        //
        public void AddFilterInfo(FilterInfo info)
        {            
            // Duplicates are accepted. GetFilterInfo sees only the first entry for a category.
            filters.Add(info);
        }

        //
        // Not supported by DVR
        //
        public void IsGraphSupportComposite()
        {            
            isCompositeSupported = false;
        }
        
        /// <summary>
        /// This always reports analogue TV as unsupported, and writes that to the culture info as
        /// well. It throws if dvrCultureInfo is null.
        /// </summary>
        public void IsGraphSupportAnalogueTV()
        {
            isAnalogueTVSupported = false;
            dvrCultureInfo.IsAnalogueTVSupported = false;
        }

        public static int nextId = 0;

        public int Id
        {
            get { return id; }
        }


        public int FriendlyID
        {
            get { return friendlyID; }
        }

        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        public int Instance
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
            set { driverVersion = value;  }
        }
        
        public int RegistryInstance
        {
            get { return registryInstance; }
        }

        /// <summary>
        /// A preset that was previously loaded or has been set for this device
        /// </summary>
        public string Preset
        {
            get { return preset; }
            set { preset = value; }
        }

        public TextWriterTraceListener DVRLog
        {
            get
            {
                return dvrLog;
            }
            set
            {
                dvrLog = value;
            }
        }

        public ALROTIACultureInfo DvrCultureInfo
        {
            get { return dvrCultureInfo; }
            set { dvrCultureInfo = value; }
        }

        public bool IsCompositeSupported
        {
            get { return isCompositeSupported; }
        }

        public bool IsAnalogueTVSupported
        {
            get { return isAnalogueTVSupported; }
        }

        public bool IsDvbtTVSupported
        {
            get { return isDvbtTVSupported; }
        }

        public string CaptureDeviceDebugName
        {
            get
            {
                return captureDeviceDebugName;
            }
        }
                
        /// <summary>
        /// Sets DVB-T support to true only when the culture allows DVB-T and the graph type is one
        /// of the four Nova graphs. Otherwise it clears the flag on both the device and the culture
        /// info, so one unsupported device turns DVB-T off for every device that shares that
        /// culture object.
        /// </summary>
        public void IsGraphSupportDvbtTV()
        {

            if (dvrCultureInfo == null || dvrCultureInfo.IsDvbtTVSupported == false)
            {
                isDvbtTVSupported = false;
                return;
            }

            if (graphType == typeof(NovaT500DvbtCaptureGraph) ||
                graphType == typeof(NovaT500DvbtCaptureGraphNZ) ||
                graphType == typeof(NovaTD500DvbtCaptureGraph) ||
                graphType == typeof(NovaTD500DvbtCaptureGraphNZ))
            {
                isDvbtTVSupported = true;
                dvrCultureInfo.IsDvbtTVSupported = true;
                return;
            }

            isDvbtTVSupported = false;
            dvrCultureInfo.IsDvbtTVSupported = false;
        }

        // Class instance
        private int id;
        private int friendlyID;

        private string name;
        private int instance;
        private Type graphType;
        private string graphTypeDesc;

        private ArrayList filters;

        private string preset;

        private int registryInstance;  

        private string driverVersion;

        private ALROTIACultureInfo dvrCultureInfo;

        private bool isCompositeSupported;
        private bool isAnalogueTVSupported;
        private bool isDvbtTVSupported;

        private string captureDeviceDebugName;

        private TextWriterTraceListener dvrLog = null;
                
    }
}

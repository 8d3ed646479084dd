/*
 * Implements terrestrial (DVB-T) capture on the shared DVB graph, plus Windows Media profile
 * helpers, a tuner-specific scanning subclass and a small analogue channel record.
 * DVBTCaptureGraph builds either a transport-stream graph or an SBE recording graph.
 * PrepareFor247Capture then sets up the sink by record format: the SBE sink for wtv, or a file
 * writer plus PrepareForTSCapture for ts. Its scan hooks turn the culture's DVBT frequency list
 * into transponders, supply the culture's frequency offset, and point at the tuner's FreeView XML
 * file. DVBTCaptureGraph_BGT3600 runs the scan on its own thread, retrying each frequency at plus
 * and minus that offset.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using System.Windows.Forms;
using System.IO;
using System.Threading;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    public partial class DVBTCaptureGraph : DVBCaptureGraph
    {
        protected WMSPlugInProperty wmsPluginProp;
        /// <summary>
        /// Guards base.Dispose so that it runs only once for this class level.
        /// </summary>
        private bool isDisposed;

        // A list of available video inputs
        public override TunerInput[] AvailableVideoInputs
        {
            get
            { return new TunerInput[] { TunerInput.DVBT }; }
        }

        /// <summary>
        /// Creates an instance of DVBTCaptureGraph.
        /// </summary>
        /// <param name="device">A CaptureDevice object that represents an underlying capture device.</param>
        public DVBTCaptureGraph(CaptureDevice device) : base(device, TunerInput.DVBT)
        {
            try
            {
                isDisposed = false;
            }
            catch
            {
                // If construction fails, base-level teardown runs before the exception is
                // rethrown.
                base.Destroy();
                throw;
            }
        }

        /// <summary>
        /// Returns/Sets a CaptureDeviceVideoProperty object that represents the analogoue video quality.
        /// </summary>
        /// <param name="avq">AnalogVideoQuality</param>
        /// <returns>A CaptureDeviceVideoProperty object</returns>
        public override CaptureDeviceVideoProperty GetCaptureDeviceVideoProperty(AnalogueVideoQuality avq)
        {
            // Terrestrial input has no analogue video-quality property, so this always returns
            // null.
            return null;
        }

        /// <summary>
        /// Sets a CaptureDeviceVideoProperty object that represents the analogoue video quality.
        /// </summary>
        /// <param name="avq">AnalogVideoQuality</param>
        /// <param name="lValue"></param>
        public override void SetCaptureDeviceVideoProperty(AnalogueVideoQuality avq, int lValue)
        {
        }

        /// <summary>
        /// Builds the transport-stream path. After the same source chain as the SBE graph,
        /// subtitles are switched off, the network provider is connected to the first demultiplexer
        /// through the infinite tee, and the second demultiplexer is added. ConnectTSCaptureGraph
        /// then wires the rest. PrepareFor247Capture is not called from here.
        /// </summary>
        protected virtual void BuildTSCaptureGraph()
        {
            LnLog("BuildTSCaptureGraph...");

            AddAndInitNetworkProvider();
            AddBDASource();
            AddBDAReceiver();

            pDShowFactory.AddMSMPEGDemux1();
            pDShowFactory.AddMPEG2TransportInfomationFilter();
            pDShowFactory.AddMPEG2SectionsAndTables();
            // Subtitles are turned off before any connection is made, so ConnectTSCaptureGraph
            // sees no subtitle format.
            subtitleFormat = SubtitleEncodingType.none;
            TryConnectNetworkProviderToMSMPEG2Demux(true);
            pDShowFactory.AddMSMPEGDemux2();

            ConnectTSCaptureGraph();

            LogLn("BuildTSCaptureGraph done.");
        }

        protected override void BuildSBECaptureGraph()
        {
            LnLog("BuildSBECaptureGraph...");

            // hr serves only as a flag here: 0 for wtv and 1 for every other format.
            int hr = 0;

            // Step 1. Check and warn user that H.264 video will not be
            //         supported if in dvr-ms format.
            if (recordFormat == DTTRecordFormat.wtv)
                hr = 0;
            else
                hr = 1;
            // H.264 video is passed to HandleRecorderException for any non-wtv format, before any
            // filter is added to the graph.
            if (IsH264Video() && hr != 0)
            {
                HandleRecorderException(unchecked((int)0x80004002), "Could not capture H.264 into dvr-ms container!");   // E_NOINTERFACE
            }

            // Step 2. Build the capture graph.
            AddAndInitNetworkProvider();
            AddBDASource();
            AddBDAReceiver();

            pDShowFactory.AddMSMPEGDemux1();
            pDShowFactory.AddMPEG2TransportInfomationFilter();
            pDShowFactory.AddMPEG2SectionsAndTables();
            AddSBESinkFilter(this.captureDevice.FriendlyID);

            ConnectSBECaptureStream();
            // The graph is started before PrepareFor247Capture. For the ts format, SetTSFileName
            // therefore stops it again to add the file writer.
            Start();
            PrepareFor247Capture();

            LogLn("BuildSBECaptureGraph done.");
        }
        
        /// <summary>
        /// Connects the preview chain in order: network provider to the first demultiplexer through
        /// the infinite tee, demultiplexer to TIF and to sections-and-tables, then to the second
        /// infinite tee, the video decoder, and finally the renderer. Each step expects the filters
        /// of the step before it to be connected.
        /// </summary>
        protected virtual void ConnectPreviewStream()
        {
            try
            {
                LnLog("ConnectPreviewStream...");

                TryConnectNetworkProviderToMSMPEG2Demux(true);
                pDShowFactory.TryConnectMSMPEG2DemuxToTIF();
                pDShowFactory.TryConnectMSMPEG2DemuxToSectionsAndTables();
                pDShowFactory.TryConnectMSMPEG2DemuxToInfiniteTee2();
                pDShowFactory.TryConnectInfiniteTee2ToVideoDecoder();
                pDShowFactory.TryConnectVideoDecoderToVideoRenderer(false);

            }
            catch(Exception ex)
            {
                // The full exception text is logged and the exception is rethrown unchanged, so
                // the completion log below appears only on success.
                LnLog(String.Format("Encountered an exception in ConnectPreviewStream():\r\n{0}", ex.ToString()));
                throw;
            }
            LogLn("ConnectPreviewStream done.");            
        }

        // Prepare for 24x7 capture if needed.
        protected override void PrepareFor247Capture()
        {
            LnLog("PrepareFor247Capture...");

            // Step 1. Check and update file name if needed.
            if (recordFormat == DTTRecordFormat.ts)
                SetTSFileName();

            // For ts, the writer from SetTSFileName is already in the graph when subtitle filters
            // are checked and connected.
            CheckAndConnectSubtitleFilters();

            // Step 2. Configure sink filter.
            switch (recordFormat)
            {
                case DTTRecordFormat.wtv:
                    {
                        string logMsg = null;
                        pDShowFactory.ConfigSBESink(false, captureFilename,
                             ref logMsg);
                        break;
                    }
                // The ts writer was already added in Step 1, and PrepareForTSCapture receives the
                // current pDvbService. Formats other than wtv and ts get no sink configuration.
                case DTTRecordFormat.ts:
                    PrepareForTSCapture(this.pDvbService);
                    break;
            }
            LogLn("PrepareFor247Capture done.");
        }

        protected override void Dispose(bool disposing)
        {
            LnLog("DVBTCaptureGraph::Dispose...");
            // Only the first call forwards to base.Dispose. The flag and graphState are set on
            // every call.
            if (!isDisposed)
            {
                try
                {
                }
                finally
                {
                    base.Dispose(disposing);
                }
            }
            isDisposed = true;
            graphState = GraphState.Disposed;
            LogLn("DVBTCaptureGraph::Dispose done.");
        }

        protected override void TryConnectNetworkProviderToMSMPEG2Demux(bool viaInfiniteTee)
        {
            pDShowFactory.TryConnectDVBTNetworkProviderToMSMPEG2Demux(viaInfiniteTee);
        }

        /// <summary>
        /// Stops the graph and derives a .ts name by swapping the extension of captureFilename; for
        /// example, "rec.wtv" becomes "rec" plus FILE_EXTENSION_TS. It then adds a writer for that
        /// name: the filter from AddCVFileWriter normally, or the one from AddElecardSink when TS
        /// recording with a real-time index is enabled. captureFilename itself is not changed here.
        /// </summary>
        protected void SetTSFileName()
        {
            LnLog("SetTSFileName...");

            Log(String.Format("Current capture file name = [{0}].", captureFilename));

            StopGraph();
            string newFilename = Path.ChangeExtension(this.captureFilename, Constants.FILE_EXTENSION_TS);
            Log(String.Format("Setting .ts file [{0}].", newFilename));

            if (recordFormat == DTTRecordFormat.ts)
            {
                if (!pDShowFactory.DShowUtility.IsTSRecordingWithRealTimeIndexEnabled())
                    this.pDShowFactory.AddCVFileWriter(newFilename);
                else
                    this.pDShowFactory.AddElecardSink(newFilename);
            }

            LogLn("SetTSFileName done.");
        }

        protected override void AddAndInitNetworkProvider()
        {
            LnLog("AddAndInitNetworkProvider...");
            // Reads the tuning space first, then adds the terrestrial network provider.
            GetCVDVBTuningSpaceFromRegistryStore();
            pDShowFactory.AddDVBTNetworkProvider();
            
            // The initial tune request is submitted only after the provider is in the graph.
            SubmitInitTuneRequest();            

            LogLn("AddAndInitNetworkProvider DONE.");
        }

        /// <summary>
        /// The XML path is not used. Frequencies come from the culture settings, and every other
        /// Transponder field keeps its default.
        /// </summary>
        protected override List<Transponder> GetTransponderList(string fullPathToFrequencyXmlFile)
        {
            DirectShowUtils dsUtil = DirectShowUtils.Instance();

            List<Transponder> transponderList = new List<Transponder>();
            List<int> frequencyList = dsUtil.CVCultureInfo.DVBTFrequencyList;
            // Every entry of DVBTFrequencyList is turned into a transponder.
            for (int i = 0; i < frequencyList.Count; i++)
            {
                Transponder transponder = new Transponder();
                transponder.Frequency = frequencyList[i];
                transponderList.Add(transponder);
            }
            return transponderList;
        }

        protected override int GetFrequencyOffsetValue()
        {
            // Used by OnScanAllTVChannels, which retries a failed frequency at plus and minus this
            // value only when it is above zero.
            return DirectShowUtils.Instance().CVCultureInfo.DVBTFrequencyOffset;
        }

        protected override FileInfo GetTunerChannelXmlFile(string frequencyXmlFile)
        {
            // The frequencyXmlFile argument is not used. The result is the FreeView XML file for
            // this tuner's FriendlyID, the same file ValidateDVBChannel checks against.
            return pDShowFactory.DShowUtility.GetFreeViewXMLFileInfo(DirectShowUtils.appSrc, captureDevice.FriendlyID);
        }

        protected override DvbNetwork GetDVBNetwork(Transponder transponder)
        {
            // A terrestrial network needs only the frequency and the bandwidth from
            // GetDvbtBandwidth. Other tuning fields stay at their defaults.
            DvbNetwork network = new DvbNetwork();
            network.Frequency = transponder.Frequency;
            network.Bandwidth = GetDvbtBandwidth();
            return network;
        }

        protected override DvbService GetDVBService(ICVTunerInput tunerInput)
        {
            DvbNetwork oneNetwork = new DvbNetwork();
            // The input's Frequency is cast to int, and a new DvbService wraps a freshly built
            // network rather than reusing the input object.
            oneNetwork.Frequency = (int)tunerInput.Frequency;
            oneNetwork.Bandwidth = GetDvbtBandwidth();
            return new DvbService(oneNetwork);
        }

        protected override void ValidateDVBChannel()
        {
            // Skipped while isScanningTv is set. Otherwise pDvbService is checked against this
            // tuner's FreeView XML file.
            if (!isScanningTv)
            {
                pDShowFactory.DShowUtility.ValidateTuningParameters(pDShowFactory.DShowUtility.GetFreeViewXMLFileInfo(DirectShowUtils.appSrc, captureDevice.FriendlyID).FullName,
                    this.pDvbService);
            }
        }

        protected override int GetDVBScanTimeOutValue()
        {
            return DirectShowUtils.Instance().CVCultureInfo.DVBTChannelScanTimeout;
        }

        public new void Destroy()
        {
            // This method hides the base Destroy with new, so finalization is suppressed and then
            // the guarded Dispose(false) runs.
            GC.SuppressFinalize(this);
            Dispose(false);
        }
    }

    public abstract partial class WindowsMediaProfile : IDisposable
    {
        /// <summary>
        /// Stores the pointer to IWMProfileManager interface
        /// </summary>
        protected unsafe IWMProfileManager* pWMProfileManager;

        /// <summary>
        /// Stores the pointer to IWMProfile3 interface
        /// </summary>
        protected unsafe IWMProfile3* pWMProfile3;

        /// <summary>
        /// Stores the pointer to IWMCodecInfo3 interface
        /// </summary>
        protected unsafe IWMCodecInfo3* pWMCodecInfo3;

        /// <summary>
        /// Stores the full path to the certain WM profile
        /// </summary>
        protected string pWMProfileFullPath;

        /// <summary>
        /// Stores the double value of the WM profile out put frame width
        /// </summary>
        protected double prxOutFrameWidth;

        /// <summary>
        /// Stores the integer value of the WM profile out put video frame width
        /// </summary>
        protected int prxOutFrameWidthRounded;

        /// <summary>
        /// Stores the integer value of the WM profile out put video frame height
        /// </summary>
        protected int prxOutFrameHeight;

        /// <summary>
        /// Stores the video stream number in the WM profile
        /// </summary>
        protected ushort videoStreamNumber;

        /// <summary>
        /// Stores the audio stream number in the WM profile
        /// </summary>
        protected ushort audioStreamNumber;

        /// <summary>
        /// Stores the WM profile name for certain video quality setting
        /// </summary>
        protected WMVProfiles profileInUse;

        /// <summary>
        /// Stores the video standard for the video source
        /// </summary>
        protected VideoStandard videoStandard;

        /// <summary>
        /// Stores the video property of the video source
        /// </summary>
        protected VideoProperty srcVideoProperty;

        /// <summary>
        /// Indicates whether the object has been already disposed.
        /// </summary>
        private bool isDisposed;

        /// <summary>
        /// Gets the double value of the WM profile output frame width
        /// </summary>
        public double PrxOutFrameWidth
        {
            get
            { return this.prxOutFrameWidth; }
        }

        /// <summary>
        /// Gets the rounded up value of the WM profile output frame width
        /// </summary>
        public int PrxOutFrameWidthRounded
        {
            get
            { return this.prxOutFrameWidthRounded; }
        }

        /// <summary>
        /// Gets the integer value of the WM profile out put video frame heigth
        /// </summary>
        public int PrxOutFrameHeight
        {
            get
            { return this.prxOutFrameHeight; }
        }

        /// <summary>
        /// Gets the video stream number in the WM profile
        /// </summary>
        public ushort VideoStreamNumber
        {
            get
            { return this.videoStreamNumber; }
        }

        /// <summary>
        /// Gets the audio stream number in the WM profile
        /// </summary>
        public ushort AudioStreamNumber
        {
            get
            { return this.audioStreamNumber; }
        }

        /// <summary>
        /// Gets/sets the WM profile name for certain video quality setting
        /// </summary>
        public WMVProfiles ProfileInUse
        {
            get { return profileInUse; }
            set { profileInUse = value; }
        }

        /// <summary>
        /// Configures and WM profile.
        /// </summary>
        public abstract void ConfigWMProfile();

        /// <summary>
        /// Configures the profile by directly modifying WM Profile object model
        /// </summary>
        public abstract void ConfigWMProfile2();

        /// <summary>
        /// Starts with null interface pointers, a null profile path, a 720 x 576 output frame and
        /// stream numbers of 0. A null path makes the subclasses' ConfigWMProfile2 fall back to a
        /// default file.
        /// </summary>
        public unsafe WindowsMediaProfile(WMVProfiles wmProfile, VideoStandard videoStandard, 
            VideoProperty srcVideoProperty)
        {
            pWMProfileManager = null;
            pWMProfile3 = null;
            pWMCodecInfo3 = null;
            pWMProfileFullPath = null;
            prxOutFrameWidth = 720.0;
            prxOutFrameWidthRounded = 720;
            prxOutFrameHeight = 576;
            videoStreamNumber = 0;
            audioStreamNumber = 0;
            profileInUse = wmProfile;
            this.videoStandard = videoStandard;
            this.srcVideoProperty = srcVideoProperty;
            isDisposed = false;
        }

        /// <summary>
        /// For a profile given by path, profileInUse is fixed to CVSD_2pass. The stored path means
        /// ConfigWMProfile2 in the subclasses saves there instead of to the default location.
        /// </summary>
        public unsafe WindowsMediaProfile(string pWMProfileFullPath, VideoStandard videoStandard,
            VideoProperty srcVideoProperty)
        {
            pWMProfileManager = null;
            pWMProfile3 = null;
            pWMCodecInfo3 = null;
            this.pWMProfileFullPath = pWMProfileFullPath;
            prxOutFrameWidth = 720.0;
            prxOutFrameWidthRounded = 720;
            prxOutFrameHeight = 576;
            videoStreamNumber = 0;
            audioStreamNumber = 0;
            profileInUse = WMVProfiles.CVSD_2pass;
            this.videoStandard = videoStandard;
            this.srcVideoProperty = srcVideoProperty;
            isDisposed = false;
        }

        /// <summary>
        /// Leaves every field at its CLR default: null pointers and path, zero numbers, default
        /// enum values, and isDisposed false.
        /// </summary>
        public WindowsMediaProfile()
        {
        }

        public virtual void Dispose()
        {
            // Walks the stack one frame up only to log the caller's name. This costs a stack trace
            // on every call.
            MethodBase method = new StackTrace().GetFrame(1).GetMethod();
            Logger.Log(String.Format("WindowsMediaProfile::Dispose() is invoked by {0}:", method.Name));

            // Dispose(true) runs before finalization is suppressed, in the usual dispose-pattern
            // order.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void PrintWMMediaType(_WMMediaType amType)
        {
            DirectShowUtils.Instance().PrintWMMediaType(amType);
        }

        protected virtual void HandleWMException(int hr, string errMsg)
        {
            DirectShowUtils.Instance();
            DirectShowUtils.HandleRecorderException(hr, errMsg);
        }

        /// <summary>
        /// Logs a string.  A new log file will be created at DVR's startup.
        /// </summary>
        /// <param name="msg">msg</param>
        protected void Log(string msg)
        {
            Logger.Log(msg);
        }

        /// <summary>
        /// Logs a string and appends it with a line feed ("\r\n").  A new log file will be created at DVR's startup.
        /// </summary>
        /// <param name="msg">msg</param>
        protected void LogLn(string msg)
        {
            Logger.LogLn(msg);
        }

        /// <summary>
        /// Logs a string and prepends it with a line feed ("\r\n").  A new log file will be created at DVR's startup.
        /// </summary>
        /// <param name="msg">msg</param>
        protected void LnLog(string msg)
        {
            Logger.LnLog(msg);
        }

        /// <summary>
        /// Suppresses finalization, then calls Dispose(false). The subclasses hide this with new
        /// versions that do the same.
        /// </summary>
        public void Destroy()
        {
            GC.SuppressFinalize(this);
            Dispose(false);
        }

    }

    public class WMProfileCVLiveDVBT : WindowsMediaProfile
    {
        protected bool isWMSBufferEnabled;

        protected byte tunerFriendlyID;

        public WMProfileCVLiveDVBT(WMVProfiles wmProfile, VideoStandard videoStandard,
            VideoProperty srcVideoProperty, bool isWMSBufferEnabled, byte tunerFriendlyID)
                : base(wmProfile, videoStandard, srcVideoProperty)
        {

            try
            {
                this.isWMSBufferEnabled = isWMSBufferEnabled;
                this.tunerFriendlyID = tunerFriendlyID;
            }
            catch
            {
                base.Destroy();
                throw;
            }
        }

        /// <summary>
        /// Leaves the base fields at CLR defaults, including a null path and tunerFriendlyID 0.
        /// ConfigWMProfile2 would then save to CVLive_DigitalTV0.prx.
        /// </summary>
        public WMProfileCVLiveDVBT() { }

        /// <summary>
        /// Empty. This profile is configured only through ConfigWMProfile2.
        /// </summary>
        public override void ConfigWMProfile()
        {
        }

        /// <summary>
        /// Configures the profile by directly modifying WM Profile object model
        /// </summary>
        public override void ConfigWMProfile2()
        {
            LnLog("ConfigWMProfile2...");

            // Order: Init first, then the audio stream, then the video stream, and SaveWMProfile
            // last.
            this.Init();

            CreateAudioStream();

            CreateVideoStream();

            Log("Save WM profile...");
            if (pWMProfileFullPath == null)
            {
                // With no path given, the default is
                // DVRInstallFolder\CVLive_DigitalTV<tunerFriendlyID>.prx; for example, tuner 3
                // gives CVLive_DigitalTV3.prx. A path passed to the constructor is kept.
                pWMProfileFullPath = Path.Combine(Constants.DVRInstallFolder, String.Concat("CVLive_DigitalTV", tunerFriendlyID.ToString(), ".prx"));
            }
            SaveWMProfile();

            LogLn("ConfigWMProfile2 done.");
        }

        public new void Destroy()
        {
            GC.SuppressFinalize(this);
            Dispose(false);
        }
    }

    public class WMProfileCV247DVBTAudio : WindowsMediaProfile
    {
        protected byte tunerFriendlyID;

        public WMProfileCV247DVBTAudio(WMVProfiles wmProfile, VideoStandard videoStandard,
            VideoProperty srcVideoProperty, byte tunerFriendlyID)
            : base(wmProfile, videoStandard, srcVideoProperty)
        {
            try
            {
                this.tunerFriendlyID = tunerFriendlyID;
            }
            catch
            {
                base.Destroy();
                throw;
            }
        }

        public WMProfileCV247DVBTAudio() { }

        public override void ConfigWMProfile()
        {
        }

        /// <summary>
        /// Configures the profile by directly modifying WM Profile object model
        /// </summary>
        public override void ConfigWMProfile2()
        {
            LnLog("ConfigWMProfile2...");

            // Same sequence as the live profile, but CreateVideoStream is never called.
            this.Init();

            CreateAudioStream();

            Log("Save WM profile...");
            if (pWMProfileFullPath == null)
            {
                // This is the same default file name as in WMProfileCVLiveDVBT, so for one tuner
                // ID both classes save to the same .prx when no path was given.
                pWMProfileFullPath = Path.Combine(Constants.DVRInstallFolder, String.Concat("CVLive_DigitalTV", tunerFriendlyID.ToString(), ".prx"));
            }
            SaveWMProfile();

            LogLn("ConfigWMProfile2 done.");
        }

        public new void Destroy()
        {
            GC.SuppressFinalize(this);
            Dispose(false);
        }
    }

    /// <summary>
    /// Terrestrial graph with its own channel scan. ScanTunerServices starts the graph and a
    /// background thread, and OnScanAllTVChannels walks the frequency list on that thread.
    /// </summary>
    public class DVBTCaptureGraph_BGT3600 : DVBTCaptureGraph
    {
        private bool isDisposed;
        public DVBTCaptureGraph_BGT3600(CaptureDevice device)
            : base(device)
        {
            try
            {
                isDisposed = false;
            }
            catch
            {
                base.Destroy();
                throw;
            }
        }        

        /// <summary>
        /// Returns once the scan thread is started; the scan itself runs on that thread. A new
        /// thread is created only if no earlier scan thread is alive, and it receives a null XML
        /// path, which the DVB-T transponder list does not need.
        /// </summary>
        public override void ScanTunerServices(string fullPathToFrequencyXmlFile)
        {
            LnLog("DVBTCaptureGraph_BGT3600::ScanTunerServices...");

            // Set before the graph starts so that ValidateDVBChannel skips validation while
            // scanning. It is cleared in the scan thread's finally block.
            this.isScanningTv = true;

            Thread threadScanTuner;

            // The same AutoResetEvent goes to StartInternal and, through TunerScanObject, to the
            // scan thread, which closes it when finished.
            AutoResetEvent evtScanNextTvChannel = new AutoResetEvent(false);

            StartInternal(evtScanNextTvChannel);

            //Initlize        
            this.numScannedChannel = 0;

            // Opened here and closed in the scan thread's finally block.
            this.CreateCOMCallbackConnection();

            if (this.tvScanningThread == null ||
                !this.tvScanningThread.IsAlive)
            {
                threadScanTuner = ThreadFactory.CreateThread(new ParameterizedThreadStart(OnScanAllTVChannels));
                this.tvScanningThread = threadScanTuner;
                threadScanTuner.Name = "DVBT Channel Scan Thread";

                TunerScanObject theObj = new TunerScanObject(null, evtScanNextTvChannel);
                this.tvScanningThread.Start(theObj);
                this.Log(String.Format("{0} is started", this.tvScanningThread.Name));
            }
        }

        protected override void Dispose(bool disposing)
        {
            LnLog("DVBTCaptureGraph_BGT3600::Dispose...");
            // Only the first call forwards to base.Dispose. The state is marked Disposed on every
            // call.
            if (!isDisposed)
            {
                base.Dispose(disposing);
            }
            isDisposed = true;
            graphState = GraphState.Disposed;
            LogLn("DVBTCaptureGraph_BGT3600::Dispose done.");
        }

        /// <summary>
        /// Thread body of the scan. For each frequency it tunes through ScanOneDVBChannel, giving
        /// locked frequencies consecutive virtual channel numbers, and reports progress from 0 to
        /// 70 percent. It then stops the graph, logs a summary, and saves channels and registry
        /// flags when the channel data is valid. Its finally block raises END_OF_DIGITALTV_SCANNING
        /// with 1, or 0 if isScanAborted was set.
        /// </summary>
        protected override void OnScanAllTVChannels(object channelScan)
        {
            int progressValue;
            List<Transponder> transponderList = null;
            int totalFrequencies;
            ushort virtualChannelNumber;
            bool lockResult;
            int numberOfConsecutiveFrequencyScanFailures = 0;
            int currentFreqOffset = 0;
            int originalFreq = 0;
            AutoResetEvent evtScanNextTvChannel = null;
            Exception saveEx;
            Exception e = null;
            bool isScanAborted = false;

            try
            {
                LnLog("DVBTCaptureGraph_BGT3600::OnScanAllTVChannels...");

                // channelScan must be a TunerScanObject; a failed cast lands in the generic catch
                // below.
                evtScanNextTvChannel =
                    ((TunerScanObject)channelScan).ScanNextTvChannelEvent;

                string fullPathToFrequencyXmlFile =
                    ((TunerScanObject)channelScan).FullPathToFrequencyXmlFile;

                Log(String.Format("fullPathToFrequencyXmlFile: {0}",
                    (fullPathToFrequencyXmlFile != null) ? fullPathToFrequencyXmlFile : "Not found"));

                this.isTunedToAChannel = false;
                // A fresh DvbChannel collects the scan results. It is logged and saved at the end
                // and set to null in the finally block.
                this.pDvbChannel = new DvbChannel();
                this.pDvbChannel.DvbChannelLog = this.tunerLog;


                progressValue = 0;
                virtualChannelNumber = 0;

                transponderList = GetTransponderList(fullPathToFrequencyXmlFile);

                // The count comes from GetNumberOfChannelToScan for the list size, and the loop
                // indexes transponderList up to it.
                totalFrequencies = pDShowFactory.DShowUtility.GetNumberOfChannelToScan(transponderList.Count);

                Log(String.Format("totalFrequencies: {0}", totalFrequencies));
                // Read once and applied to every frequency's retries.
                currentFreqOffset = GetFrequencyOffsetValue();

                // frequencyIndex advances only at the end of the body, so the rescan branch can
                // hold it on the same entry by decrementing first.
                for (int frequencyIndex = 0; frequencyIndex < totalFrequencies; )
                {
                    // Report the progress.  The process of building channel list is about
                    // 70% of the entire channel scan process.
                    LnLog(String.Format("DVB-T scan: {0}, {1}% done.", frequencyIndex, progressValue));

                    Thread.Sleep(200);
                    // Provisional number that is taken back below when the frequency does not
                    // lock, so numbers stay consecutive across locked frequencies only.
                    virtualChannelNumber++;

                    // Each retry is computed from originalFreq, not from the previous retry's
                    // frequency.
                    originalFreq = transponderList[frequencyIndex].Frequency;                   

                    int nth_try = 0;
                    lockResult = false;
                    // Example with an offset of 167 and 474000: try 1 fails and the frequency
                    // becomes 474167; try 2 fails and it becomes 473833; try 3 fails, it is set to
                    // 473833 again, and the loop ends because nth_try is 3. With an offset of 0 or
                    // less there is exactly one try. The transponder keeps the last adjusted
                    // frequency.
                    do
                    {
                        this.LnLog(String.Format("# Try {0} KHz...", transponderList[frequencyIndex].Frequency));
                        // Step 2. Tune to a channel, insert it to the channel list
                        lockResult = this.ScanOneDVBChannel(
                            virtualChannelNumber,
                            transponderList[frequencyIndex],
                            evtScanNextTvChannel);

                        if (lockResult == false)
                        {
                            nth_try++;
                            Log(String.Format("Error locking channel. scanFailureNumber: {0}",nth_try));
                            if (currentFreqOffset > 0)
                            {
                                Log(String.Format("# Nothing found on {0} KHz.", transponderList[frequencyIndex].Frequency));
                                int newFreqOffset = (nth_try == 1) ? currentFreqOffset : -currentFreqOffset;
                                transponderList[frequencyIndex].Frequency = newFreqOffset + originalFreq;
                            }
                        }
                        // The one-second pause follows every attempt, whether it locked or not.
                        Thread.Sleep(1000);
                    }
                    while ((lockResult == false) && (this.isStopping == false) && (nth_try<3) && (currentFreqOffset>0));

                    // A stop request ends the loop at once. The graph is then stopped and the
                    // method returns with the scan marked aborted.
                    if (this.isStopping == true)
                        break;

                    if (lockResult == false)
                    {
                        numberOfConsecutiveFrequencyScanFailures++;
                        LnLog(String.Format("Nothing found on frequency {0}", transponderList[frequencyIndex].Frequency));

                        Log(String.Format("numberOfFrequencyScanFailuers: {0}", numberOfConsecutiveFrequencyScanFailures));

                        Log(String.Format("numScannedFrequencies: {0}", numScannedFrequencies));

                        string is_ADB_Tuner = (captureDevice.Name == CV_TUNER.BGT_3620) ? "true" : "false";
                        Log(String.Format("is bgt3600 tuner: {0}", is_ADB_Tuner));

                        // Rescan applies only to the BGT_3620 device, while there are fewer than 3
                        // consecutive failures and numScannedFrequencies is at most 4.
                        // frequencyIndex is decremented so the increment below lands on the same
                        // entry; for example, index 2 becomes 1 and then 2 again. The rescan uses
                        // the offset-adjusted frequency left in the list. In every other case the
                        // failure count is reset.
                        if ((captureDevice.Name == CV_TUNER.BGT_3620)
                            && (numberOfConsecutiveFrequencyScanFailures<3)
                            && (numScannedFrequencies<=4))
                        {
                            //scan current frequency again
                            int fi = transponderList[frequencyIndex].Frequency;
                            frequencyIndex--;
                            Log(String.Format("rescan {0}",fi));
                        }
                        else
                        {
                            numberOfConsecutiveFrequencyScanFailures = 0;
                        }
                        // Adjust virtualChannelNumber to the previous value.
                        virtualChannelNumber--;
                    }
                    else
                    {
                        // A lock resets the consecutive-failure count.
                        numberOfConsecutiveFrequencyScanFailures = 0;
                    }


                    // Fire an event to update UI
                    frequencyIndex++;
                    // Progress spans 0 to 70 percent over this loop. For example, index 5 of 50
                    // gives 5 / 50 * 70 = 7. Convert.ToInt16 rounds to the nearest whole number,
                    // with halves going to even, and a rescan repeats the same value.
                    progressValue = System.Convert.ToInt16((double)frequencyIndex / totalFrequencies * 70);
                    this.OnEvent(DIGITALTV_SCANNING_PROGRESS, progressValue, this.numScannedChannel);
                }

                // Data collection done. If user cancels the scan now.
                // It's too late to stop DVBTTuningLib's scan!
                StopGraph();

                // Checked after StopGraph, so the graph is stopped on both paths. Returning here
                // still runs the finally block, which then reports 0.
                if (this.isStopping)
                {
                    isScanAborted = true;
                    this.Log("DVB-T channel scan is interrupted.");
                    return;
                }   

                if (pDvbChannel != null)
                {
                    LnLog("************************************************************");
                    Log("*******\t\t\t\t\t\t     *******");
                    Log("*******\t\t\tScan Summary\t\t     *******");
                    Log("*******\t\t\t\t\t\t     *******");
                    LogLn("************************************************************");

                    for (int i = 0; i < pDvbChannel.DvbNetworks.Count; i++)
                    {
                        // Null entries in DvbNetworks are skipped in the summary.
                        if (pDvbChannel.DvbNetworks[i] != null)
                        {
                            Log("======================================================================================================");
                            Log(pDvbChannel.DvbNetworks[i].ToString());
                            LogLn("======================================================================================================");
                        }
                    }
                }

                // Results count only when the channel object reports IsValid. The next check also
                // requires that no stop was requested since the loop ended.
                bool saveScanContent = (pDvbChannel!=null && pDvbChannel.IsValid()) ? true : false;
                LnLog(String.Format("saveScanContent: {0}",saveScanContent));

                // A null path gives a null name, which this class's GetTunerChannelXmlFile does
                // not use.
                string frequencyXmlFileName = (fullPathToFrequencyXmlFile != null) ? Path.GetFileNameWithoutExtension(fullPathToFrequencyXmlFile) : null;

                FileInfo tunerChannelXMLFileInfo = GetTunerChannelXmlFile(frequencyXmlFileName);

                // HD channels are detected and the registry scan flags written before
                // SaveScannedChannels writes the channel file.
                if (saveScanContent == true && isStopping==false)
                {
                    // Detect HD channels
                    DetectHDChannels();

                    RegistryEditor.Instance().Write(captureDevice.FriendlyID,
                                Constants.REG_TUNER_FREEVIEW_SCAN, "1");

                    RegistryEditor.Instance().CheckAndWriteScanFlag(Enum.GetName(typeof(CV_TUNER), captureDevice.Name));

                    // Save service table to an xml file
                    this.SaveScannedChannels(tunerChannelXMLFileInfo);
                }
                else
                {
                    // Without valid results, the registry flag shows whether a channel file from
                    // an earlier scan exists: "1" if it does, "0" otherwise. The run is marked
                    // aborted either way.
                    string strScanChannleStatus =
                        (tunerChannelXMLFileInfo.Exists) ? "1" : "0";

                    RegistryEditor.Instance().Write(captureDevice.FriendlyID,
                                Constants.REG_TUNER_FREEVIEW_SCAN, strScanChannleStatus);

                    Log(String.Format("Found last channel xml: {0}",tunerChannelXMLFileInfo.Exists));
                    isScanAborted = true;
                }

                // Set progress to 100.
                this.OnEvent(DIGITALTV_SCANNING_PROGRESS, 100, this.numScannedChannel);              

                LogLn("OnScanAllTVChannels(): DVB-T TV scanning is completed.");
            }
            catch (ThreadAbortException)
            {
            }
            catch (Exception ex)
            {
                // Other failures go to HandleTvScanFailure. isScanAborted stays false, so the end
                // event below reports 1.
                e = ex;
                this.HandleTvScanFailure(e);
            }
            finally
            {
                // Runs on every exit from the try, including the early return. It closes the
                // callback connection and the scan event, disposes the SI parser, drops the
                // channel data and clears isScanningTv before raising the end event. A failure
                // here skips the remaining steps and goes to HandleTvScanFailure.
                try
                {
                    this.DisposeCOMCallbackConnection();
                    this.Log("COM call back connection is closed.");

                    if (evtScanNextTvChannel != null)
                    {
                        evtScanNextTvChannel.Close();
                        this.Log("pScanNextTvChannelEvent is closed");
                    }

                    this.DisposeDVBSIParser();

                    this.pDvbChannel = null;

                    this.isScanningTv = false;

                    int resetValue = (isScanAborted == false) ? 1 : 0;
                    this.OnEvent(END_OF_DIGITALTV_SCANNING,
                        resetValue,
                        this.captureDevice.FriendlyID);

                    LogLn("OnScanAllTVChannels done.");
                }
                catch (Exception saveFailure)
                {
                    saveEx = saveFailure;
                    this.HandleTvScanFailure(saveEx);
                }
            }
        }

        public new void Destroy()
        {
            // Hides the base Destroy with new. Finalization is suppressed and the guarded
            // Dispose(false) runs.
            GC.SuppressFinalize(this);
            Dispose(false);
        }
    }

    /// <summary>
    /// Read-only record of an analogue channel number and its video and audio frequencies, set only
    /// in the constructor.
    /// </summary>
    public class AnalogueTVParameter
    {
        int channelNumber;
        int videoSubChannelFreq;
        int audioSubChannelFreq;

        public AnalogueTVParameter(int channelNumber, int videoSubChannelFreq, int audioSubChannelFreq)
        {
            this.channelNumber = channelNumber;
            this.videoSubChannelFreq = videoSubChannelFreq;
            this.audioSubChannelFreq = audioSubChannelFreq;
        }

        public override string ToString()
        {
            // Labels are padded so that "=" lines up. "Channel Number " (15 characters) is padded
            // to 23, and "\r\nVideo frequency " (18 characters, including the two line-break
            // characters) is padded to 25, which leaves the same 23 visible characters.
            return String.Concat(
                "Channel Number ".PadRight(23), "= ", channelNumber,
                "\r\nVideo frequency ".PadRight(25), "= ",  this.videoSubChannelFreq,
                "\r\nAudio frequency ".PadRight(25), "= ",  this.audioSubChannelFreq);
        }

        public int ChannelNumber
        {
            get
            {
                return channelNumber;
            }
        }

        public int VideoSubChannelFreq
        {
            get
            {
                return videoSubChannelFreq;
            }
        }

        public int AudioSubChannelFreq
        {
            get
            {
                return audioSubChannelFreq;
            }
        }

        public void Destroy()
        {
            // Only suppresses finalization; this class holds nothing to dispose.
            GC.SuppressFinalize(this);
        }
    }

}

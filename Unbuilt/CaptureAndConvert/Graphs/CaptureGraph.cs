namespace CaptureAndConvert.Graphs
{
    using System;
    using System.IO;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Threading;

    using CaptureAndConvert;
    using CaptureAndConvert.Utilities;

    /// <summary>
    /// CaptureGraph.cs
    /// 
    /// Builds DirectShow graphs which capture analog Video and Audio signals.
    /// 
    /// It supports both preview and capture modes. Subclasses provide
    /// device specific inputs and settings.
    /// </summary>

    public partial class CaptureGraph : Graph
    {

        #region Class Definitions

        /// <summary>
        /// These values are message identifiers for scanning notifications. They must stay distinct
        /// from one another.
        /// </summary>
        public static int END_OF_DIGITALTV_SCANNING = 32781;
        public static int END_OF_ANALOGUETV_SCANNING = 32782;
        public static int DIGITALTV_SCANNING_PROGRESS = 32783;
        public static int ANALOGUE_SCANNING_PROGRESS = 32784;
        public static int INIT_ANALOGUETV_SCANNING = 32785;

        /// <summary>
        /// A ManualResetEvent created signalled lets waiters on startPreviewEvent continue at once
        /// until something resets it.
        /// </summary>
        private bool isDisposed = false;

        // Preview destination rectangle.
        protected RECT rcDest;

        // Flags which can be queried.
        protected bool isCapturing = false;
        protected bool isScanningTv = false;
        protected bool isPreviewSoundMuted = false;

        // Capture device.
        protected CaptureDevice captureDevice = null;

        // STATE VARIABLES:
        //
        // Preview/Capture window handle
        protected IntPtr previewWindow = IntPtr.Zero;

        /// <summary>
        /// Filename to capture to.
        /// </summary>
        protected string captureFilename = AppDomain.CurrentDomain.BaseDirectory + "\\capture.avi";

        /// <summary>
        /// Media subtype used for the capture format.
        /// </summary>
        protected Guid captureSubtype =
            DirectShowUtils.ConvertGuid(Module1.MEDIASUBTYPE_RGB24);

        protected AudioInput audioInput = AudioInput.StereoRca;
        protected VideoInput videoInput = VideoInput.Composite;

        protected Thread runThread = null;
        protected ManualResetEvent startPreviewEvent;

        // Set of filters we need to access.
        //
        protected IBaseFilter pVideoCapture = null;
        protected IBaseFilter pAudioCapture = null;
        protected IBaseFilter pCrossbar = null;
        protected IBaseFilter pVideoEncoder = null;
        protected IBaseFilter pAudioEncoder = null;
        protected IBaseFilter pMux = null;
        protected IFileSinkFilter pIDumpFileSink = null;
        protected IBaseFilter pFileWriter = null;
        protected IBaseFilter pSmartTee = null;
        protected IBaseFilter pColorSpaceConverter = null;

        // DirectShow utility class reference.
        protected DirectShowUtils pDSUtil = null;

        /// <summary>
        /// auxValue1 and auxValue2 are only reset in this part of the class. Subclasses may use
        /// them.
        /// </summary>
        protected long auxValue1 = 0;
        protected long auxValue2 = 0;
        protected bool vmrIsSet = false;

        #endregion

        #region Properies

        public bool IsScanningTv
        {
            get
            {
                return this.isScanningTv;
            }
        }

        /// <summary>
        /// Get or set the Filename to capture video to.
        /// </summary>
        public virtual String CaptureFilename
        {
            get
            {
                return captureFilename;
            }
            set
            {
                captureFilename = value;
            }

        }

        //----------------------------------------------
        // Indentifies the inputs supported by the card
        // should be overridden.
        //
        public virtual VideoInput[] AvailableVideoInputs
        {
            get
            {
                VideoInput[] retval = new VideoInput[1];
                retval[0] = VideoInput.Composite;

                return retval;
            }
        }

        //----------------------------------------------
        // Indentifies the inputs supported by the card.
        public virtual AudioInput[] AvailableAudioInputs
        {
            get
            {
                AudioInput[] retval = new AudioInput[1];
                retval[0] = AudioInput.StereoRca;

                return retval;
            }
        }

        //----------------------------------------------
        // used by the UI dialog - implementations should override
        // this.
        public virtual VideoInput VideoPanelInput
        {
            get
            {
                return this.videoInput;
            }
            set
            {
                this.videoInput = value;
                // Changing the input reroutes the crossbar at once. Setting this before the
                // crossbar filter exists depends on how SetCrossbarRoute handles a missing filter.
                this.SetCrossbarRoute();
            }

        }

        //----------------------------------------------
        // used by the UI dialog - implementations should override
        // this.
        public virtual AudioInput AudioPanelInput
        {
            get
            {
                return this.audioInput;
            }
            set
            {
                this.audioInput = value;
                this.SetCrossbarRoute();
            }
        }

        /// <summary>
        /// Get or set the preview window handle.
        /// </summary>
        public IntPtr PreviewWindow
        {
            set
            {
                this.previewWindow = value;
            }
            get
            {
                return this.previewWindow;
            }
        }

        /// <summary>
        /// states of the Graph.
        /// </summary>
        public bool IsCapturing
        {
            get
            {
                return this.isCapturing;
            }
        }

        /// <summary>
        /// all get/set Volume
        /// </summary>
        public int AudioVolume
        {
            get
            {
                return GetAudioVolume();
            }
            set
            {
                SetAudioVolume(value);
            }
        }

        #endregion

        #region Constructor

        /// <summary>
        /// Creates the capture graph for the given capture device.
        /// </summary>
        /// <param name="device"></param>
        public CaptureGraph(CaptureDevice device)
        {
            this.isDisposed = false;

            this.isCapturing = false;
            this.isScanningTv = false;
            this.isPreviewSoundMuted = false;

            this.captureDevice = device;
            this.previewWindow = IntPtr.Zero;
            this.vmrIsSet = false;

            // Subtype for capture.
            this.captureSubtype = DirectShowUtils.ConvertGuid(Module1.MEDIASUBTYPE_RGB24);

            this.audioInput = AudioInput.StereoRca;
            this.videoInput = VideoInput.Composite;

            // Thread ref for the Running Graph/Wave Thread.
            this.runThread = null;
            // Manual Preview Start Event
            this.startPreviewEvent = new ManualResetEvent(true);

            this.pVideoCapture = null;
            this.pAudioCapture = null;
            this.pCrossbar = null;
            this.pVideoEncoder = null;
            this.pAudioEncoder = null;
            this.pMux = null;
            this.pIDumpFileSink = null;
            this.pFileWriter = null;
            this.pSmartTee = null;
            this.pColorSpaceConverter = null;

            this.auxValue1 = 0;
            this.auxValue2 = 0;
            this.captureFilename = AppDomain.CurrentDomain.BaseDirectory + "\\capture.avi";

            // DirectShow utility class.
            this.pDSUtil = DirectShowUtils.Instance(this.captureDevice);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Build the Capture/Preview Graph.
        /// </summary>
        public override void BuildCaptureGraph()
        {
            // Building is only allowed from the Created state. A second call, or a call after a
            // capture, is reported through HandleRecorderException with E_FAIL.
            if (this.graphState != GraphState.Created)
            {
                HandleRecorderException(unchecked((int)0x80004005), Messages.InvalidBuildState);
            }

            Log("Building capture graph.");

            // Building is set before any filter is added, so a failure part way leaves the graph
            // in Building and not in Created. A retry then fails the state check above.
            this.graphState = GraphState.Building;

            //-----------------------------------------
            AddCrossbar();
            AddVideoCapture();
            AddAudioCapture();
            AddAudioEncoder();
            AddColorSpaceConverter();

            // Graph snapshot after the filters are added and before any format, input or route is
            // set, so it can be compared with the later snapshots.
            DirectShowUtils.SaveGraphFile(this.pGraph, "capture-1-added.grf");

            //-----------------------------------------
            SetCaptureTvFormat();

            // Set the audio input channel now that the driver has been
            // configured, falling back to "Line-In" if the first name fails.
            string srcPinID = RegistryEditor.ReadAudioDeviceInputChannel();

            // If the registry holds no channel name, "Line In" is tried first.
            if (srcPinID == null)
            {
                srcPinID = "Line In";
            }

            // A RecorderException from the first name leads to one retry with "Line-In". If the
            // retry also throws, that exception reaches the caller and the build stops in the
            // Building state.
            try
            {
                SetAudioInputChannel(srcPinID);
            }
            catch (RecorderException)
            {
                srcPinID = "Line-In";
                SetAudioInputChannel(srcPinID);
            }

            SetCrossbarRoute();

            //-----------------------------------------
            // Add the Mux and File Writer so that their
            // settings can be applied.
            //
            AddMuxAndFileWriter();

            //-----------------------------------------
            SetMuxSettings();
            DirectShowUtils.SaveGraphFile(this.pGraph, "capture-2-init.grf");

            //-----------------------------------------
            // Finally remove the Mux/FileWriter so we
            // are ready to capture again.
            RemoveMuxAndFileWriter();

            DirectShowUtils.SaveGraphFile(this.pGraph, "capture-3-built.grf");

            this.graphState = GraphState.CaptureGraphBuilt;
            Log("CaptureGraph is built.\r\n");
        }

        /// <summary>
        /// Not supported by this graph.
        /// </summary>
        public override void Start()
        {
            // This graph cannot be started generically. StartCapture is the entry point, and any
            // call here is reported as E_FAIL.
            HandleRecorderException(unchecked((int)0x80004005), "Start not implemented.");
        }

       /// <summary>
       /// Start Capturing.
       /// </summary>
       public virtual void StartCapture()
       {
           // The graph is stopped first because the mux and file writer cannot be added while it
           // runs. PrepareForCapture then rebuilds the file output for the current
           // CaptureFilename.
           this.StopGraph();
           this.PrepareForCapture();

           pDSUtil.LogConnectedFiltersInfo2(this, this.pGraph);
           DirectShowUtils.SaveGraphFile(this.pGraph, "capture-start_capture", this.captureDevice.FriendlyID);

           // The state and the IsCapturing flag are set only after StartGraph returns. A failure
           // while starting leaves them unchanged.
           this.StartGraph();

           this.graphState = GraphState.Capturing;
           this.isCapturing = true;

           // Very Handy to know when Composite/Analogue TV is recording
           Log(string.Format("Composite/Analogue TV recording is started on {0} at {1}, {2}",
               this.captureDevice.CaptureDeviceDebugName, DateTime.Now.ToLongTimeString(), DateTime.Now.ToShortDateString()));
       }

       /// <summary>
       /// Build the Capture Graph for DVB-T devices - overridden by DVB-T graphs.
       /// </summary>
       public virtual void StartDVBTCaptureGraph()
       {
       }

       /// <summary>
       /// Stop Capturing.
       /// </summary>
       public virtual void StopCapture()
       {

       }

       /// <summary>
       /// Stop and start a new capture in DVB-T Mode.
       /// </summary>
       public virtual void StopAndStartANewDVBTCapture()
       {

       }

       /// <summary>
       /// Build the TV scanning graph.
       /// </summary>
       public virtual void BuildTvScanGraph()
       {

       }

        /// <summary>
        /// Mute the Preview.
        /// </summary>
        public virtual void SetPreviewMute(bool mute)
        {
            // Level 0 restores the volume to full, not to the level set before muting. Unmuting
            // therefore always returns to full volume.
            int level = 0;

            if (mute == true)
            {
                // -10000 is the lowest volume level, so the preview is silenced without stopping
                // the graph.
                level = -10000;
                this.isPreviewSoundMuted = true;
                Log("Preview audio is muted");
            }
            else
            {
                this.isPreviewSoundMuted = false;
                Log("Preview audio is unmuted");
            }

            this.SetAudioVolume(level);
         }

        public override void Stop()
        {
            // This only raises the stop flag. Tearing down the graph is left to code that reads
            // isStopping.
            this.isStopping = true;
        }
        #endregion

        #region Accessors

        /// <summary>
        /// get the Capturedevice
        /// </summary>
        /// <returns></returns>
        public CaptureDevice GetCaptureDevice()
        {
            return this.captureDevice;
        }

        #endregion

        #region Protected Methods
        /// <summary>
        /// Override this method.
        /// </summary>
        /// <param name="targetFileName"></param>
        protected virtual void AddFileDumper(String targetFileName)
        {
            // This is the main routine to overrride to dump
            // to file.
        }


        //----------------------------------
        // (Re)place this here.
        protected virtual void PrepareForCapture()
        {
            // The file writer is added again on each capture, because BuildCaptureGraph and
            // PrepareForPreview remove it.
            this.AddMuxAndFileWriter();
            this.SetMuxSettings();

            // The state goes back to CaptureGraphBuilt here, not to Capturing. StartCapture sets
            // Capturing once the graph has started.
            this.graphState = GraphState.CaptureGraphBuilt;
        }

        //----------------------------------
        // (Re)place this here.
        protected virtual void PrepareForPreview()
        {
            // Removing the mux and file writer leaves a preview-only graph that writes no file.
            this.RemoveMuxAndFileWriter();

            this.graphState = GraphState.PreviewGraphBuilt;
        }

        //-------------------------------------------------
        // Set the capture card's AUDIO Input channel.
        protected virtual void SetAudioInputChannel(string pinName)
        {
            // A negative HRESULT means failure. It is raised as a RecorderException, which
            // BuildCaptureGraph catches to try the other pin name.
            int hr = DirectShowUtils.SetAudioCaptureDeviceInput(this.pAudioCapture, pinName);
            if (hr < 0)
            {
                HandleRecorderException(hr, "Could not set audio capture input pin.");
            }
        }
        #endregion


        #region Logging

        /// <summary>
        /// The Synchronized attribute locks on this instance, so lines written from the run thread
        /// and from callers do not interleave in the device log.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.Synchronized)]
        protected override void Log(string msg)
        {
            try
            {
                // Logging does nothing when the device has no log or the message is null. Any
                // exception from writing is swallowed, so logging never stops graph work.
                if (this.captureDevice.DVRLog != null && msg != null)
                {
                    this.captureDevice.DVRLog.WriteLine(String.Format("{0} {1}", this.LogPrefix1(), msg));
                    // The log is flushed on every line, so entries survive if the process stops
                    // during capture.
                    this.captureDevice.DVRLog.Flush();
                }
            }
            catch (Exception)
            {
                // Eat the Exception because nobody cares to log Log() exceptions!
            }
        }

        [MethodImplAttribute(MethodImplOptions.Synchronized)]
        protected override void LogLn(string msg)
        {
            try
            {
                if (this.captureDevice.DVRLog != null && msg != null)
                {
                    this.captureDevice.DVRLog.WriteLine(String.Format("{0} {1}\r\n", this.LogPrefix1(), msg));
                    this.captureDevice.DVRLog.Flush();
                }
            }
            catch (Exception)
            {
                // Eat the Exception because nobody cares to log Log() exceptions!
            }
        }

        [MethodImplAttribute(MethodImplOptions.Synchronized)]
        protected override void LnLog(string msg)
        {
            try
            {
                if (this.captureDevice.DVRLog != null && msg != null)
                {
                    this.captureDevice.DVRLog.WriteLine(String.Format("\r\n{0} {1}", this.LogPrefix1(), msg));
                    this.captureDevice.DVRLog.Flush();
                }
            }
            catch (Exception)
            {
                // Eat the Exception because nobody cares to log Log() exceptions!
            }
        }

        protected virtual String LogPrefix1()
        {
            // "*" stands in for the device ID when no device is set. The Log methods themselves
            // read captureDevice.DVRLog without that check.
            return String.Format("[T{0}] [{1},{2}]", this.captureDevice != null ? this.captureDevice.FriendlyID.ToString() : "*", DateTime.Now.ToLongTimeString(), DateTime.Now.ToShortDateString());
        }

        protected virtual String LogPrefix2()
        {
            return String.Format("[T{0}]", this.captureDevice != null ? this.captureDevice.FriendlyID.ToString() : "*");
        }
        #endregion
    }

    /// <summary>
    /// Identifies an MPEG-2 section by service, table and section number.
    /// </summary>
    public class Mpeg2SectionItem
    {
        private UInt16 serviceId;
        private byte tableID;
        private byte sectionNumber;

        #region Constructor
        public Mpeg2SectionItem()
        {
            this.serviceId = 0x0;
            this.tableID = 0x0;
            this.sectionNumber = 0x0;
        }

        #endregion

        #region Public Methods
        private void Log(string msg)
        {
            try
            {
                Logger.Log(msg);
            }
            catch (Exception)
            {
                // Eat the Exception because nobody cares to log Log() exceptions!
            }
        }

        /// <summary>
        /// Two items are equal when service, table and section all match. GetHashCode is not
        /// overridden, so hash-based collections will not treat equal items as the same key.
        /// </summary>
        public override bool Equals(object obj)
        {
            Mpeg2SectionItem that = obj as Mpeg2SectionItem;
            if (that != null && that.serviceId == this.serviceId && that.tableID == this.tableID && that.sectionNumber == this.sectionNumber)
            {
                return true;
            }

            return false;
        } // end Equals

        public override string ToString()
        {
            // Produces "service.table.section", for example 4164.78.2.
            return this.serviceId.ToString() + "." + this.tableID.ToString() + "." + this.sectionNumber.ToString();
        }
        #endregion

        #region Properties
        #region Indentify getter and setter methods

        public UInt16 ServiceId
        {
            get
            {
                return serviceId;
            }

            set
            {
                // ServiceId can be set only while it is still 0. After that, assignments are
                // silently ignored, so a real service ID of 0 can be replaced once.
                if(this.serviceId == 0x0) // This acts as final
                this.serviceId = value;
            }
        }

        public byte TableID
        {
            get
            {
                return this.tableID;
            }
            set
            {
                this.tableID = value;
            }
        }

        public byte SectionNumber
        {
            get
            {
                return this.sectionNumber;
            }
            set
            {
                this.sectionNumber = value;
            }
        }
        #endregion
        #endregion
    }
}

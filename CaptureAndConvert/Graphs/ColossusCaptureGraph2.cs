using System;
using System.IO;
using System.Text;
using System.Threading;
using CaptureAndConvert.Utilities;


namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// HD PVR encoder capture graph 
    /// </summary>
    public class ColossusCaptureGraph2 : Graphs.CaptureGraph
    {
        // ==========================================================

        #region Properties

        // ==========================================================

        /// <summary>
        /// the set of known Hauppauge Siena Video Capture filters: there is 1
        /// </summary>
        public static string[] PossibleVideoDeviceNamePrefixes = new string[] 
        { 
            "Hauppauge Siena Video Capture"
        };

        /// <summary>
        /// the set of known Hauppauge Siena Crossbar filters: there is 1
        /// </summary>
        public static string[] PossibleCrossbarNamePrefixes = new string[] 
        { 
            "Hauppauge Siena Crossbar"
        };

        /// <summary>
        /// the set of known Hauppauge Siena Encoder filters: there is 1
        /// </summary>
        public static string[] PossibleMPEG2EncoderNamePrefixes = new string[] 
        { 
            "Hauppauge Siena Encoder"
        };

        #endregion Properties


        // ==========================================================

        #region Fields

        private bool isDisposed;

        #endregion Fields


        // ==========================================================

        #region Constructors

        // ==========================================================

        /// <summary>
        /// Constructor for the capture graph
        /// </summary>
        /// <param name="device">Device to capture video from</param>
        public ColossusCaptureGraph2(CaptureDevice device)
            : base(device, TunerInput.HDMI)
        {
            // Stays false if anything below throws, so the finally block can tell a partial
            // construction apart from a complete one.
            bool ok = false;

            try
            {
                this.isDisposed = false;

                //
                // construct the default capture filename
                //
                byte csn = this.captureDevice.FriendlyID;
                // The device's FriendlyID goes into the default name so each device gets its own
                // file, for example "capture[2]" plus the WTV extension for device 2.
                this.captureFilename = this.pDShowFactory.DShowUtility.GetFullPathToDefaultCaptureFile("capture"
                    + "[" + csn + "]"
                    + Constants.FILE_EXTENSION_WTV);

                //
                // set default capture values for the graph
                //
                this.previewWidth = Constants.PAL_CaptureFrameWidth;
                // The preview defaults to 720x576. The input defaults to HDMI with 3.5mm stereo
                // audio, both of which appear in the lists of available inputs below.
                this.previewHeight = Constants.PAL_CaptureFrameHeight;
                this.videoInput = TunerInput.HDMI;
                this.audioInput = AudioInput.Stereo35mm;

                // An HDMI input has no channel to tune, so the graph counts as tuned from the
                // start.
                this.isTunedToAChannel = true;

                ok = true;
            }
            finally
            {
                if (!ok)
                {

                }
            }
        }

        #endregion Constructors


        // ==========================================================

        #region Methods

        // ==========================================================

        /// <summary>
        /// Builds the preview and capture filter graph, and connects all the filters
        /// </summary>
        public override void Build()
        {
            this.LnLog("ColossusCaptureGraph2::Build...");

            // Build is only valid from the Null state. A second call to Build, or a call after
            // disposal, is reported through HandleRecorderException.
            if (this.graphState != GraphState.Init)
            {
                this.HandleRecorderException(unchecked((int)0x80004005), Messages.InvalidBuildState);
            }

            this.graphState = GraphState.Building;

            ApplicationSource src = DirectShowUtils.appSrc;

            // Only the ALROTIAService and OBLETRA sources are accepted. Any other source is reported
            // before the graph is built.
            if (!((ApplicationSource.ALROTIAService == src) || (ApplicationSource.OBLETRA == src)))
            {
                this.HandleRecorderException(unchecked((int)0x80004005), 
                    "Detected invalid ApplicationSource value whilst building the graph!");
            }

            // Both accepted sources build the same time-shift preview graph with an SBE sink.
            if (src == ApplicationSource.ALROTIAService)
            {
                // ALROTIA mode
                this.BuildPreviewGraphTimeShiftSBESink();
            }
            else if (src == ApplicationSource.OBLETRA)
            {
                // ALROTIA mode
                this.BuildPreviewGraphTimeShiftSBESink();
            }

            // Built is set only after the preview graph has been built without throwing.
            this.graphState = GraphState.Built;
            this.LogLn("ColossusCaptureGraph2 is built.");
        }

        /// <summary>
        /// Starts the capture graph from immediately capturing from the tuner, so this
        /// should be called any time after a successful call to Build().
        /// </summary>
        public override void StartCapture()
        {
            this.LnLog("ColossusCaptureGraph2::StartCapture...");

            // PrepareForCapture stops the graph and points the SBE sink at the capture file, so it
            // has to run before StartGraph.
            this.PrepareForCapture();
            this.StartGraph();

            if (this.recordFormat == DTTRecordFormat.wtv)
            {
                // The SBE recording, the start tick and the registry entry are only handled when
                // the format is WTV.
                this.pDShowFactory.StartSBERecord();

                // record when we started
                this.startRecordingTimeTick = DateTime.Now.Ticks;

                // The registry stores the current capture file name under this device's
                // FriendlyID, so each device has its own entry.
                RegistryEditor.Instance().Write(this.captureDevice.FriendlyID,
                    Constants.REG_CaptureFileFullName, this.captureFilename);
            }

            this.isPreviewing = true;
            this.isCapturing = true;

            this.LogLn("ColossusCaptureGraph2::StartCapture done.");
        }

        /// <summary>
        /// Stops capture from the tuner
        /// </summary>
        public override void StopCapture()
        {
            this.LnLog("ColossusCaptureGraph2::StopCapture...");

            //
            // stop SBE Record
            //
            if (this.recordFormat == DTTRecordFormat.wtv)
            {
                // A failure while stopping the SBE recording is ignored, so the stop time is still
                // recorded and the graph is still stopped.
                try
                {
                    this.pDShowFactory.StopSBERecord();
                }
                catch (Exception)
                {
                }
            }

            // record when we stopped
            this.stopRecordingTimeTick = DateTime.Now.Ticks;

            // Waits briefly between stopping the SBE recording and stopping the graph.
            Thread.Sleep(100);

            this.StopGraph();

            // isPreviewing is left unchanged; only the capture flag is cleared.
            this.isCapturing = false;

            this.LogLn("ColossusCaptureGraph2::StopCapture done.");
        }

        /// <summary>
        /// Prepares the graph for capture by setting the capture filename before
        /// starting the graph
        /// </summary>
        public override void PrepareForCapture()
        {
            String oldCaptureFilename = null;

            this.LnLog("ColossusCaptureGraph2::PrepareForCapture...");

            // The SBE sink is reconfigured with a stopped graph.
            this.StopGraph();

            // prepare SBE stack
            oldCaptureFilename = null;
            // ConfigSBESink receives the new file name and can hand back the previous one through
            // the ref argument. That returned value is not used here.
            this.pDShowFactory.ConfigSBESink(false, this.captureFilename, ref oldCaptureFilename);

            this.graphState = GraphState.Built;            

            this.LogLn("ColossusCaptureGraph2::PrepareForCapture done.");
        }

        /// <summary>
        /// Connect the graph
        /// </summary>
        protected void ConnectPvrMpegStream()
        {
            this.LnLog("ConnectPvrMpegStream...");

            // The video capture is connected to the hardware muxer first, and then the muxer to
            // the file writer.
            this.pDShowFactory.TryConnectVideoCaptureToHauppaugeColossus2Muxer(false);
            this.pDShowFactory.TryConnectHauppaugeHWMuxerToCVFileWriter();
        }

        /// <summary>
        /// Disposes the capture graph
        /// </summary>
        /// <param name="disposing">true to release managed resources as well</param>
        protected override void Dispose(bool disposing)
        {
            this.LnLog("ColossusCaptureGraph2::ColossusCaptureGraph2...");

            // The base class is disposed only once, even if Dispose runs again. The state and the
            // log lines are updated on every call.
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
            this.isDisposed = true;

            this.graphState = GraphState.Disposed;

            this.LogLn("ColossusCaptureGraph2::ColossusCaptureGraph2 done.");
        }

        #endregion Methods


        // ==========================================================

        #region Property Methods

        // ==========================================================

        /// <summary>
        /// Gets the array of tuner inputs that this encoder supports.
        /// </summary>
        public override TunerInput[] AvailableVideoInputs
        {
            get
            {
                // A new array is returned on each call, so callers can change their copy without
                // affecting this encoder.
                TunerInput[] videoInputs = { TunerInput.Composite, TunerInput.SVideo, TunerInput.HDMI };
                return videoInputs;
            }
        }

        /// <summary>
        /// Gets the array of audio tuners that this encoder supports.
        /// </summary>
        public override AudioInput[] AvailableAudioInputs
        {
            get
            {
                AudioInput[] audioInputs = { AudioInput.Stereo35mm, AudioInput.HDMI };
                return audioInputs;
            }
        }

        /// <summary>
        /// Sets the capture filename and ensures the file extension is the type 
        /// required by this encoder
        /// </summary>
        public override string CaptureFilename
        {
            set
            {
                // ensure the capture file has the right extension, change it if not
                String ext = Constants.FILE_EXTENSION_WTV;

                // Whatever extension the caller passes is replaced. For example "rec.ts" becomes
                // "rec" plus the WTV extension.
                value = Path.ChangeExtension(value, ext);
                this.captureFilename = value;
            }
        }

        #endregion Property Methods

    }
}

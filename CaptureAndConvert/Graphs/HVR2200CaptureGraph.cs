using System;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	/// Class to present a common interface to a Hauppauge HVR-2250 capture device.
	/// </summary>
	public class HVR2200CaptureGraph : AnalogueTvCaptureGraph
	{
		private const int E_FAIL = unchecked((int)0x80004005);

		#region possible friendly names of filters
        public static string[] PossibleVideoDeviceNames = new string[1] { "Hauppauge WinTV-7164 Analog Capture" };
        /// <summary>
        /// The audio name matches the analog capture filter, so the audio is taken from that same
        /// filter.
        /// </summary>
        public static string[] PossibleAudioDeviceNames = new string[1] { "Hauppauge WinTV-7164 Analog Capture" };
        public static string[] PossibleCrossbarNames = new string[1] { "Hauppauge WinTV-7164 Analog Xbar" };
        public static string[] PossibleTvTunerNames = new string[1] { "Hauppauge WinTV-7164 Analog TV Tuner" };
        public static string[] PossibleTvAudioNames = new string[1] { "Hauppauge WinTV-7164 Analog TV Audio" };
        public static string[] PossibleEncoderNames = new string[1] { "Hauppauge WinTV-7164 MPEG2 PS Encoder/Mux" }; 
		#endregion

        #region properties

		private bool isDisposed;
        /// <summary>
        /// useCSC starts as false in the constructor and is never read in this class.
        /// </summary>
        protected bool useCSC;

        public override TunerInput[] AvailableVideoInputs
        {
            get
            {
                return new TunerInput[] {
                                            TunerInput.Composite,
                                            TunerInput.AnalogueTV,
                                            TunerInput.SVideo
                    };
            }
        }

        public override AudioInput[] AvailableAudioInputs
        {
            get
            {
                return new AudioInput[] {
                                            AudioInput.Stereo35mm,
                                            AudioInput.Tv
                    };
            }
        }

        public override string CaptureFilename
        {
            set
            {
                // Under OBLETRA recordings are saved as WTV; under every other source as MPG. The
                // default name set in the constructor is always MPG, because it bypasses this
                // setter.
                if (DirectShowUtils.appSrc == ApplicationSource.OBLETRA)
                    value = System.IO.Path.ChangeExtension(value, Constants.FILE_EXTENSION_WTV);
                else
                    value = System.IO.Path.ChangeExtension(value, Constants.FILE_EXTENSION_MPG);

                captureFilename = value;
            }
        }
		#endregion

        #region constructors
        /// <summary>
        /// Creates a new HVR2200CaptureGraph object that wraps the capture hardware
        /// </summary>
        /// <param name="device">The device to build the graph on</param>
        public HVR2200CaptureGraph(CaptureDevice device, TunerInput videoPanelInput)
            : base(device, videoPanelInput)
		{
			try
			{
				isDisposed = false;
                useCSC = false;
                byte friendlyId = captureDevice.FriendlyID;
                captureFilename = pDShowFactory.DShowUtility.GetFullPathToDefaultCaptureFile(@"capture[" + friendlyId.ToString() + "]" + Constants.FILE_EXTENSION_MPG);

                previewWidth = Constants.PAL_CaptureFrameWidth;
                previewHeight = Constants.PAL_CaptureFrameHeight;
                inputType = 1;
                audioInput = AudioInput.Stereo35mm;
                isTunedToAChannel = true;

                /* create the Announcement File for live streaming |
                 * in the live ASX folder.                         */
                if (DirectShowUtils.appSrc == ApplicationSource.CVLive)
                {
                    // In live mode an announcement file is created for this device's stream. The
                    // streaming port is offset from 8080 by the stream ID, e.g. ID 3 gives port
                    // 8083.
                    pDShowFactory.DShowUtility.CreateAnnouncementFile(fullPathToCVLiveASXFolder,
                                                                captureDevice.LiveStreamID,
                                                                1111,
                                                                DirectShowUtils.Instance().GetTunerInputNameComposite()
                                                                );
                    mjpegIPStreamingPort = captureDevice.LiveStreamID + 8080;
                }
            }
            catch (Exception)
            {
                Dispose();
                throw;
            }
		}


		#endregion

        #region methods

        #region build methods
        /// <summary>
        /// Builds the capture graph to captureAndConvert preview live IPTV in WMV
        /// and to ALROTIAService
        /// </summary>
        public override void Build()
        {
            LnLog("HVR2200CaptureGraph::Build...");

            if (graphState != GraphState.Init)
                HandleRecorderException(E_FAIL, Messages.InvalidBuildState);

            graphState = GraphState.Building;

            // The DVR service and OBLETRA share the time-shift SBE graph, while the live source
            // builds a streaming graph. Any other source is rejected.
            switch (DirectShowUtils.appSrc)
            {
                case ApplicationSource.ALROTIAService:
                case ApplicationSource.OBLETRA:
                    this.BuildPreviewGraphTimeShiftSBESink();
                    break;
                case ApplicationSource.CVLive:
                    this.BuildWMStreamingGraph();
                    break;
                default:
                    HandleRecorderException(E_FAIL, @"Detected invalid ApplicationSource value " +
                                                    "whilst building the graph!");
                    break;
            }

            graphState = GraphState.Built;
            LnLog("HVR2200CaptureGraph::Build DONE.");
        }

        /// <summary>
        /// The graph is stopped before the sink is reconfigured, and only OBLETRA is supported. The
        /// state goes back to Built so that capture can start again.
        /// </summary>
        public override void PrepareForCapture()
        {
            LnLog("HVR2200CaptureGraph::PrepareForCapture...");

            //  Stop the graph while we set up the filters
            //
            StopGraph();

            // Set up the graph and create the filters

            if (DirectShowUtils.appSrc == ApplicationSource.OBLETRA)
                PrepareForCaptureOBLETRA();
            else
                HandleRecorderException(E_FAIL, @"Detected unsupported application source!");
            
            // Are we ready to record 
            graphState = GraphState.Built;
            LogLn("HVR2200CaptureGraph::PrepareForCapture done.");
        }

        public override void StopCapture()
        {
            Exception theExcept = null;

            LnLog("StopCapture...");

            // SBE recording is stopped before the graph, and only for WTV format under the DVR or
            // OBLETRA sources. A failure there is logged and not rethrown, so the graph still stops.
            if ((DirectShowUtils.appSrc == ApplicationSource.ALROTIAService) || (DirectShowUtils.appSrc == ApplicationSource.OBLETRA))
            {
                if (recordFormat == DTTRecordFormat.wtv)
                {
                    try
                    {
                        pDShowFactory.StopSBERecord();
                    }
                    catch (Exception e)
                    {
                        // stop capture even when exception happens
                        theExcept = e;
                        Log(string.Format("Encountered an exception in StopCapture\r\n{0}", theExcept.ToString()));
                    }
                }
            }

            StopGraph();

            // The stop time is recorded even when stopping the SBE recording failed.
            stopRecordingTimeTick = DateTime.Now.Ticks;

            isCapturing = false;
            LogLn("StopCapture done.");
        }

        #endregion
        #region Graph setup assistants

        /// <summary>
        /// Clean up graph.
        /// </summary>
		protected override void Dispose(bool disposing)
		{
			LnLog("HVR2200CaptureGraph::Dispose...");

			// The base class is disposed only once; later calls only update the state.
			if( isDisposed == false )
			{
				// Let the base class dispose its stuff
				base.Dispose(disposing);
			}

			isDisposed = true;
			graphState = GraphState.Disposed;
			LogLn("HVR2200CaptureGraph::Dispose done.");
		}

        /// <summary>
        /// called in PrepareForCapture case: appSrc == OBLETRA
        /// </summary>
        protected void PrepareForCaptureOBLETRA()
        {
            string xmlIFDPath = null;

            LnLog("PrepareForCaptureOBLETRA...");

            /* Set up SBE mux */

            xmlIFDPath = null;

            // The sink is set to write to the current captureFilename. Passing null for the IFD
            // path leaves the factory to fill it in through the ref argument.
            pDShowFactory.ConfigSBESink(false, captureFilename, ref xmlIFDPath);

            LogLn("HVR2200CaptureGraph done.");
        }
		#endregion
        #endregion
    }
}

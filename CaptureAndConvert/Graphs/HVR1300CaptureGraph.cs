/*
 * Configures and builds a DirectShow capture graph for one Hauppauge card on top of the analogue
 * TV graph. The constructor fills in the defaults: a per-device MPG capture file, PAL preview
 * size, 3.5 mm stereo audio and a "tuned" flag. Build must run while the graph is in the Init
 * state and moves it through Building to Built. The time-shift SBE graph is built only under the
 * ALROTIAService source. Dispose passes to the base class once, and the preview renderer is wired
 * only when a preview window exists.
 */
using System;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	/// Class to present a common interface to a Hauppauge HVR-1300 capture device.
	/// </summary>
	public class HVR1300CaptureGraph : AnalogueTvCaptureGraph
	{
		private const int E_FAIL = unchecked((int)0x80004005);

		#region possible friendly names of filters
		public static string[] PossibleVideoDeviceNames = new string[1]{ "Hauppauge WinTV 88x Video Capture" };
		public static string[] PossibleAudioDeviceNames =  new string[1] { "Hauppauge WinTV 88x Audio Capture" };
		public static string[] PossibleCrossbarNames = new string[1] { "Hauppauge WinTV 88x Crossbar" };
		public static string[] PossibleTvTunerNames = new string[1] { "Hauppauge WinTV 88x Tuner" };
		public static string[] PossibleTvAudioNames = new string[1] { "Hauppauge WinTV 88x TvAudio" };
		public static string[] PossibleEncoderNames = new string[1] { "Hauppauge WinTV 88x MPEG Encoder" }; 
		#endregion

        #region properties

		/// <summary>
		/// Separate from the base class's private flag, so this class calls base.Dispose only on
		/// the first call.
		/// </summary>
		private bool isDisposed;

        public override TunerInput[] AvailableVideoInputs
        {
            // Each get returns a new array, so a caller that edits it changes no list held by the
            // graph.
            get { return new TunerInput[] { 
                                            TunerInput.Composite,
                                            TunerInput.AnalogueTV,
                                            TunerInput.SVideo
                                            };
            }
        }

        public override AudioInput[] AvailableAudioInputs
        {
            get { return new AudioInput[] {
                                            AudioInput.Stereo35mm,
                                            AudioInput.Tv
                                            };
            }
        }

        public override string CaptureFilename
        {
            set
            {
                // Any given extension is replaced, so "show.ts" becomes "show" with the MPG
                // extension. The constructor writes captureFilename directly and skips this
                // setter.
                value = System.IO.Path.ChangeExtension(value, Constants.FILE_EXTENSION_MPG);
                captureFilename = value;
            }
        }
		#endregion

        #region constructors
        /// <summary>
        /// Creates a new HVR1300CaptureGraph object that wraps the capture hardware
        /// </summary>
        /// <param name="device">The device to build the graph on</param>
        public HVR1300CaptureGraph(CaptureDevice device, TunerInput videoPanelInput)
            : base(device, videoPanelInput)
		{
			try
			{
				isDisposed = false;
                    byte friendlyId = captureDevice.FriendlyID;
                    // A friendly ID of 2 gives "capture[2]" plus the MPG extension, so each device
                    // gets its own default file.
                    captureFilename = pDShowFactory.DShowUtility.GetFullPathToDefaultCaptureFile(@"capture[" + friendlyId.ToString() + "]" + Constants.FILE_EXTENSION_MPG);

                    previewWidth = Constants.PAL_CaptureFrameWidth;
                    previewHeight = Constants.PAL_CaptureFrameHeight;
                    inputType = 1;
                    audioInput = AudioInput.Stereo35mm;
                    // Set true here so the base StartCapture check passes without tuning a channel
                    // first.
                    isTunedToAChannel = true;
            }
            catch (Exception)
            {
                // After this, the isDisposed guard stops a later Dispose from disposing the base
                // class again.
                Dispose();
                throw;
            }
		}

		#endregion

        #region methods

        #region build methods

        /// <summary>
        /// Builds a capture graph for the device.
        /// </summary>
		public override void Build()
		{
			LnLog("HVR1300CaptureGraph::Build...");

            // Build is valid only from Init; a graph that is built or disposed is reported through
            // HandleRecorderException.
            if (graphState != GraphState.Init)
                HandleRecorderException(E_FAIL, Messages.InvalidBuildState);

            graphState = GraphState.Building;

            // ALROTIAService is the only source handled; any other source goes to
            // HandleRecorderException.
            if (DirectShowUtils.appSrc == ApplicationSource.ALROTIAService)
            {
                this.BuildPreviewGraphTimeShiftSBESink();
            }
            else
                HandleRecorderException(E_FAIL, @"Detected invalid ApplicationSource value " +
                                            "whilst building the graph!");

            graphState = GraphState.Built;
			LogLn("HVR1300CaptureGraph::Build done.");
		}
        #endregion
        #region Graph setup assistants

        /// <summary>
        /// Clean up graph.
        /// </summary>
		protected override void Dispose(bool disposing)
		{
			LnLog("HVR1300CaptureGraph::Dispose...");

			if (isDisposed == false)
			{
				// Let the base class dispose its stuff
				base.Dispose(disposing);
			}

			isDisposed = true;
			// The state is set to Disposed on every call, including repeated ones.
			graphState = GraphState.Disposed;
			LogLn("HVR1300CaptureGraph::Dispose done.");
		}

		/// <summary>
		/// Connect Video Decoder With Video Renderer
		/// </summary>
		protected override void ConnectVideoRenderer()
		{
			LnLog("ConnectVideoRenderer...");
	
            // Both conditions must hold: a preview window handle must be set and previewing must
            // not be disabled for this device. Otherwise no renderer is added.
            if ((previewWindow != IntPtr.Zero) && (!pDShowFactory.DShowUtility.IsPreviewingDisabled(captureDevice.FriendlyID)))
            {
                pDShowFactory.AddVideoRenderer();
                InitVideoRenderer();
                // This card feeds the renderer from its DeviceVideo output.
                pDShowFactory.TryConnectVideoCaptureToVideoRenderer(captureDevice.FriendlyID, HWVideoOutputs.DeviceVideo);
            }

			LogLn("ConnectVideoRenderer done.");
		}
		#endregion
        #endregion
    }
}

using System;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	/// Class to present a common interface to a Hauppauge HVR-1700 capture device.
	/// </summary>
	public class HVR1700CaptureGraph : AnalogueTvCaptureGraph
	{
		private const int E_FAIL = unchecked((int)0x80004005);

		#region possible friendly names of filters
        public static string[] PossibleVideoDeviceNames = new string[1] { "Hauppauge WinTV 885 Video Capture" };
        /// <summary>
        /// The audio name matches the video capture filter name, so the audio is taken from that
        /// same filter.
        /// </summary>
        public static string[] PossibleAudioDeviceNames = new string[1] { "Hauppauge WinTV 885 Video Capture" };
        public static string[] PossibleCrossbarNames = new string[1] { "Hauppauge WinTV 885 Crossbar" };
        public static string[] PossibleTvTunerNames = new string[1] { "Hauppauge WinTV 885 Tuner" };
        public static string[] PossibleTvAudioNames = new string[1] { "Hauppauge WinTV 885 TvAudio" };
        public static string[] PossibleEncoderNames = new string[1] { "Hauppauge WinTV 885 MPEG Encoder" }; 
		#endregion

        #region properties

		private bool isDisposed;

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
                // Any extension given is replaced with .mpg, because this card records MPEG only.
                value = System.IO.Path.ChangeExtension(value, Constants.FILE_EXTENSION_MPG);
                captureFilename = value;
            }
        }
		#endregion

        #region constructors
        /// <summary>
        /// Creates a new HVR1700CaptureGraph object that wraps the capture hardware
        /// </summary>
        /// <param name="device">The device to build the graph on</param>
        public HVR1700CaptureGraph(CaptureDevice device, TunerInput videoPanelInput)
            : base(device, videoPanelInput)
		{
			try
			{
				isDisposed = false;
                // FriendlyID keeps default capture file names apart when several cards are
                // installed.
                byte friendlyId = captureDevice.FriendlyID;
                captureFilename = pDShowFactory.DShowUtility.GetFullPathToDefaultCaptureFile(@"capture[" + friendlyId.ToString() + "]" + Constants.FILE_EXTENSION_MPG);

                previewWidth = Constants.PAL_CaptureFrameWidth;
                previewHeight = Constants.PAL_CaptureFrameHeight;
                inputType = 1;
                audioInput = AudioInput.Stereo35mm;
                // Marked as tuned from the start, so StartCapture does not reject the non-tuner
                // inputs.
                isTunedToAChannel = true;
            }
            catch (Exception)
            {
                Dispose();
                throw;
            }
		}



		#endregion

        #region methods

		#region Build graphs
		public override void Build()
		{
			LnLog("HVR1700CaptureGraph::Build...");

			// Build is valid only from the Created state.
			if (graphState != GraphState.Init)
				HandleRecorderException(E_FAIL, Messages.InvalidBuildState);

			graphState = GraphState.Building;

            // Only the DVR service source is supported; any other source is rejected before the
            // state becomes Built.
            if (DirectShowUtils.appSrc == ApplicationSource.ALROTIAService)
            {
                this.BuildPreviewGraphTimeShiftSBESink();
            }
            else
                HandleRecorderException(E_FAIL, @"Detected invalid ApplicationSource value " +
                                                                            "whilst building the graph!");
            
			graphState = GraphState.Built;
			LogLn("HVR1700CaptureGraph::Build done.");
		}
		#endregion

		/// <summary>
		/// connect MPEG software encoder's core stream/pvr stream pin with video capture's IFD
		/// </summary>
		protected unsafe void ConnectPvrMpegStream()
		{
			LnLog("ConnectPvrMpegStream...");

			// connect video capture device with mux, some video capture devices have
			//   3 output pins: VideoPort, VBI, VIP 2.1, whereas 885's video capture filter
			//   only has one, which is VIP 2.1
			pDShowFactory.TryConnectVideoCaptureToHauppaugeMPEG2Multiplexer(3, 0, false);

			// connect the hardware multiplexer with the file writer
			pDShowFactory.TryConnectHauppaugeHWMuxerToCVFileWriter();

			LogLn("ConnectPvrMpegStream done.");
		}
		#region Graph setup assistants


		/// <summary>
		/// Clean up graph.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			LnLog("HVR1700CaptureGraph::Dispose...");

			// The base class is disposed only once, however often Dispose is called.
			if( isDisposed == false )
			{
				// Let the base class dispose its stuff
				base.Dispose(disposing);
			}

			isDisposed = true;
			graphState = GraphState.Disposed;
			LogLn("HVR1700CaptureGraph::Dispose done.");
		}

		/// <summary>
		/// Connect Video Decoder With Video Renderer
		/// </summary>
		protected override void ConnectVideoRenderer()
		{
			LnLog("ConnectVideoRenderer...");

            if ((previewWindow != IntPtr.Zero) && (!pDShowFactory.DShowUtility.IsPreviewingDisabled(captureDevice.FriendlyID)))
            {
                pDShowFactory.AddVideoRenderer();
                InitVideoRenderer();
                // HVR-1700 previews from the PVR pin, unlike HVR-1300, which uses the device video
                // output.
                pDShowFactory.TryConnectVideoCaptureToVideoRenderer(captureDevice.FriendlyID, HWVideoOutputs.PvrPin);
            }

			LogLn("ConnectVideoRenderer done.");
		}
		#endregion
        #endregion
    }
}

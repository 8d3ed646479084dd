/*
 * Builds and runs a capture graph for the analogue capture, crossbar, tuner and encoder devices
 * named below, and chooses its behaviour from DirectShowUtils.appSrc. ALROTIAService and OBLETRA
 * get a time-shift graph that ends in the stream-buffer sink. CVLive gets a Windows Media
 * streaming graph, and at construction an announcement file and an MJPEG port. The CaptureFilename
 * setter picks the extension by source, but the constructor writes the field directly, so the
 * default name keeps the MPG extension until the setter is used.
 */
using System;
using System.IO;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	///	Provides video capture from the HVR-2205 devices. The Video and Audio devices
	/// get created based on their friendly name as reported by the drivers.
	/// </summary>
	public class HVR2205CaptureGraph : AnalogueTvCaptureGraph
	{
		#region static device name arrays

		public static string[] PossibleVideoDeviceNames =
			{ 
                "Hauppauge WinTV-7164 Analog Capture", 
			};

		public static string[] PossibleAudioDeviceNames =
			{ 
				"Hauppauge WinTV-7164 Analog Capture", 
			};

		public static string[] PossibleCrossbarNames =
			{ 
                "Hauppauge WinTV-7164 Analog Xbar", 
			};

		public static string[] PossibleTvTunerNames =
			{ 
                "Hauppauge WinTV-7164 Analog TV Tuner", 
			};


		public static string[] PossibleTvAudioNames =
			{ 
                "Hauppauge WinTV-7164 Analog TV Audio", 
			};


		public static string[] PossibleEncoderNames =
			{ 
                "Hauppauge WinTV-7164 MPEG2 PS Encoder/Mux", 
			};
		#endregion

		#region variable

		private bool isDisposed = false;

        protected bool useCSC;

		#endregion

		#region constructor/destructor

		/// <summary>
		/// A fresh array is built on each read, so callers cannot change the list that others see.
		/// </summary>
		public override TunerInput[] AvailableVideoInputs
		{
			get
			{
				return new TunerInput[] { TunerInput.Composite, TunerInput.AnalogueTV, TunerInput.SVideo };
			}
		}

		public override AudioInput[] AvailableAudioInputs
		{
			get
			{
				// Audio from the device video card
				return new AudioInput [] { AudioInput.Stereo35mm, AudioInput.Tv };
			}
		}

        /// <summary>
        /// The extension is chosen from appSrc at the moment of assignment: WTV for OBLETRA and MPG
        /// for every other source, so "clip.ts" becomes "clip" with one of those two.
        /// </summary>
        public override string CaptureFilename
        {
            set
            {
                if (DirectShowUtils.appSrc == ApplicationSource.OBLETRA)
                {
                    value = System.IO.Path.ChangeExtension(value, Constants.FILE_EXTENSION_WTV);
                }
                else
                {
                    value = System.IO.Path.ChangeExtension(value, Constants.FILE_EXTENSION_MPG);
                }
                captureFilename = value;
            }
        }

		/// <summary>
		/// failedConstructor stays true if anything in the try block throws, so the finally block
		/// destroys the graph built so far.
		/// </summary>
		public HVR2205CaptureGraph(CaptureDevice device, TunerInput videoPanelInput)
			: base(device, videoPanelInput)
		{
			bool failedConstructor = true;
			try
			{
				isDisposed = false;
				useCSC = false;

                byte friendlyId = captureDevice.FriendlyID;
                captureFilename = this.pDShowFactory.DShowUtility.GetFullPathToDefaultCaptureFile("capture[" + friendlyId + "]" + Constants.FILE_EXTENSION_MPG);
				previewWidth = Constants.PAL_CaptureFrameWidth;
				previewHeight = Constants.PAL_CaptureFrameHeight;
				// inputType is set to analogue TV whatever videoPanelInput the caller passed to
				// the base constructor.
				inputType = (int)CaptureInputType.AnalogueTV;
				audioInput = AudioInput.Stereo35mm;	// default audio input is the soundcard
                isTunedToAChannel = true;

                if (DirectShowUtils.appSrc == ApplicationSource.CVLive)
                {
                    // Create the default announcement file required by WM Encoder
                    this.pDShowFactory.DShowUtility.CreateAnnouncementFile(fullPathToCVLiveASXFolder, captureDevice.LiveStreamID, 1111, DirectShowUtils.Instance().GetTunerInputNameComposite());
                    // The MJPEG port is offset from 8080 by the live stream ID, so ID 3 gives port
                    // 8083 and each stream gets its own port.
                    mjpegIPStreamingPort = captureDevice.LiveStreamID + 8080;
                }

				failedConstructor = false;
			}
			finally
			{
				if (failedConstructor) DestroyGraph();
			}
		}

		#region IDispose members

		/// <summary>
		/// base.Dispose runs only on the first call; later calls skip it but still set the Disposed
		/// state.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			LnLog("HVR2205CaptureGraph::Dispose...");
			if (!this.isDisposed)
			{
				try
				{
					// Cleanup managed resources
				}
				finally
				{
                    // base class will take care of disposing
					base.Dispose(disposing);
				}
			}

            this.isDisposed = true;
			graphState = GraphState.Disposed;

            LogLn("HVR2205CaptureGraph::Dispose done.");
		}

		#endregion // IDispose members

		#endregion // constructor/destructor

		#region Build and Setup

        /// <summary>
        /// Must be called from Init, or an invalid build state is reported. An appSrc other than
        /// the three handled sources is reported as an error.
        /// </summary>
        public override void Build()
        {
            LnLog("HVR2205CaptureGraph::Build...");

            // Ensure the right sequence of graph build requests
            if (graphState != GraphState.Init)
            {
                HandleRecorderException(Constants.E_FAIL, Messages.InvalidBuildState);
            }

            // Set build state
            graphState = GraphState.Building;

            switch (DirectShowUtils.appSrc)
            {
                case ApplicationSource.ALROTIAService:
                    BuildPreviewGraphTimeShiftSBESink();
                    break;
                case ApplicationSource.OBLETRA:
                    BuildPreviewGraphTimeShiftSBESink();
                    break;
                case ApplicationSource.CVLive:
                    BuildWMStreamingGraph();
                    break;
                default:
                    HandleRecorderException(Constants.E_FAIL, "Detected invalid ApplicationSource value whilst building the graph!");
                    break;
            }

            // Move graph to next build State
            graphState = GraphState.Built;

            LnLog("HVR2205CaptureGraph::Build DONE.");
        }

        /// <summary>
        /// This will call SBESinkFilter to:
        ///		- set the filename
        /// </summary>
        public override void PrepareForCapture()
        {
            LnLog("HVR2205CaptureGraph::PrepareForCapture...");

            // The graph is stopped before the sink is configured. Only OBLETRA has a preparation
            // step, so ALROTIAService, CVLive and any other source are reported as unsupported.
            StopGraph();

            switch (DirectShowUtils.appSrc)
            {
                case ApplicationSource.OBLETRA:
                    PrepareForCaptureOBLETRA();
                    break;
                default:
                    HandleRecorderException(Constants.E_FAIL, "Detected unsupported application source!");
                    break;
            }

            // Graph is built, but not running
            graphState = GraphState.Built;

            LogLn("HVR2205CaptureGraph::PrepareForCapture done.");
        }

		/// <summary>
		/// The SBE recording is stopped only for the two sink-based sources and only in WTV format.
		/// An exception there is kept in ex and logged, not rethrown, so StopGraph still runs and
		/// isCapturing is cleared.
		/// </summary>
		public override void StopCapture()
		{
			Exception ex = null;

			LnLog("StopCapture...");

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
						ex = e;
						Log(string.Format("Encountered an exception in StopCapture\r\n{0}", ex.ToString()));
					}
				}
			}

			StopGraph();

            stopRecordingTimeTick = DateTime.Now.Ticks;
			isCapturing = false;

            LogLn("StopCapture done.");
        }
		#endregion // Build and Setup

		#region Playback and Record

        /// <summary>
        /// Points the SBE sink at captureFilename; the report returned through bridgeFullName is
        /// not used afterwards.
        /// </summary>
        protected void PrepareForCaptureOBLETRA()
        {
            string bridgeFullName = null;

            LnLog("PrepareForCaptureOBLETRA...");

            bridgeFullName = null;
            pDShowFactory.ConfigSBESink(
                                       false,
                                       // Full name of output file
                                       captureFilename,
                                       // Output report
                                       ref bridgeFullName);

            LogLn("HVR2205CaptureGraph done.");
        }
		#endregion // Playback and Record

	}
}

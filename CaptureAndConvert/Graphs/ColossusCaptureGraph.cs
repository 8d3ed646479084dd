/*
 * Runs a DirectShow capture graph for the Colossus devices listed below and records to a WTV file
 * through the stream-buffer sink. The constructor fills in defaults. Build must then be called
 * once, from the Init state, to assemble the time-shift sink graph. StartCapture goes through
 * PrepareForCapture, which stops the graph and points the sink at captureFilename, then restarts
 * the graph and starts recording. StopCapture ends the recording and stops the graph again.
 */
using System;
using CaptureAndConvert.Utilities;
using DirectShowLib;
using System.Threading;
using System.IO;

namespace CaptureAndConvert.Graphs
{
	public class ColossusCaptureGraph : CaptureGraph
	{
		public static string[] PossibleVideoDeviceNamePrefixes = 
			{ 
                "Hauppauge Colossus Capture", 
			};

		public static string[] PossibleAudioDeviceNamePrefixes = 
			{ 
                "Hauppauge Colossus Capture", 
			};

		public static string[] PossibleCrossbarNamePrefixes = 
			{ 
                "Hauppauge Colossus Crossbar", 
			};

		public static string[] PossibleMPEG2EncoderNamePrefixes =
			{ 
                "Hauppauge Colossus TS Encoder", 
			};

        public static string[] PossibleMP4EncoderNamePrefixes =
			{ 
                "Hauppauge Colossus MP4 Encoder", 
			};

        #region variables

        private bool isDisposed = false;

        #endregion // variables

		#region constructor/destructor

		/// <summary>
		/// If any assignment below throws, failedConstructor is still true, so the finally block
		/// tears down the partly made graph before the exception leaves the constructor.
		/// </summary>
		public ColossusCaptureGraph(CaptureDevice device)
			: base(device, TunerInput.HDMI)
		{
			bool failedConstructor = true;
			try
			{
	            isDisposed = false;

	            byte friendlyId = captureDevice.FriendlyID;
	            // The default file name includes the device's friendly ID, so ID 2 gives
	            // "capture[2]" followed by the WTV extension, and each device gets its own file.
	            captureFilename = this.pDShowFactory.DShowUtility.GetFullPathToDefaultCaptureFile("capture[" + friendlyId + "]" + Constants.FILE_EXTENSION_WTV);
	            previewWidth = Constants.PAL_CaptureFrameWidth;
	            previewHeight = Constants.PAL_CaptureFrameHeight;
	            videoInput = TunerInput.HDMI;  // default HD input is HDMI
	            audioInput = AudioInput.Stereo35mm;    // default audio input is the 3.5mm jack
	            isTunedToAChannel = true;

				failedConstructor = false;
			}
			finally
			{
				if (failedConstructor) DestroyGraph();
			}
		}

		#region IDispose members

		/// <summary>
		/// The isDisposed guard lets base.Dispose run only on the first call, but every call still
		/// sets the state to Disposed.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
            LnLog("ColossusCaptureGraph::ColossusCaptureGraph...");
            if (!this.isDisposed)
			{
				try
				{
					// no managed resources to free yet
				}
				finally
				{
					base.Dispose(disposing);
				}
			}

			this.isDisposed = true;
			graphState = GraphState.Disposed;

            LogLn("ColossusCaptureGraph::ColossusCaptureGraph done.");
		}

		#endregion // IDispose members

		#endregion // constructor/destructor


		#region Conposite implementation of CaptureGraph

		/// <summary>
		/// A new array is built on each read, so a caller that edits it changes nothing here.
		/// </summary>
		public override TunerInput[] AvailableVideoInputs
		{
			get
			{
				return new TunerInput[]{ TunerInput.Composite, TunerInput.SVideo, TunerInput.HDMI};
			}
		}

		public override AudioInput[] AvailableAudioInputs
		{
			get
			{
                return new AudioInput[] { AudioInput.Stereo35mm, AudioInput.HDMI }; 
			}
		}

        /// <summary>
        /// Path.ChangeExtension replaces any extension the caller gave, so "show.mpg" becomes
        /// "show" with the WTV extension; a null value stays null.
        /// </summary>
        public override string CaptureFilename
        {
            set
            {
                value = System.IO.Path.ChangeExtension(value, Constants.FILE_EXTENSION_WTV);
                captureFilename = value;
            }
        }

		#region Build and Setup

		/// <summary>
		/// Build is one-shot: calling it from any state other than Init is reported as an invalid
		/// build state, and only the two sources in the switch have a graph layout.
		/// </summary>
		public override void Build()
		{
			LnLog("ColossusCaptureGraph::Build...");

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
				case ApplicationSource.OBLETRA:
					BuildPreviewGraphTimeShiftSBESink();
					break;
				default:
					HandleRecorderException(Constants.E_FAIL, "Detected invalid ApplicationSource value whilst building the graph!");
					break;
			}

			// Move graph to next build State
			graphState = GraphState.Built;

			LogLn("ColossusCaptureGraph is built.");
		}

		#endregion // Build and Setup

		#endregion

		#region Preview, Record, Stop

		/// <summary>
		/// Connects the capture filter to the hardware muxer, then the muxer to the file writer;
		/// the results of these calls are not checked here.
		/// </summary>
		protected void ConnectPvrMpegStream()
		{
			LnLog("ConnectPvrMpegStream...");
			this.pDShowFactory.TryConnectVideoCaptureToHauppaugeColossusMuxer(false);
			this.pDShowFactory.TryConnectHauppaugeHWMuxerToCVFileWriter();
		}

		/// <summary>
		/// PrepareForCapture runs before StartGraph, so the sink already has its target file when
		/// the graph starts. The SBE record and the registry write happen only for the WTV format,
		/// but the previewing and capturing flags are set in every case.
		/// </summary>
		public override void StartCapture()
		{
			LnLog("ColossusCaptureGraph::StartCapture...");

			PrepareForCapture();

			StartGraph();

			if (recordFormat == DTTRecordFormat.wtv)
			{
				pDShowFactory.StartSBERecord();

				startRecordingTimeTick = DateTime.Now.Ticks;

                // Store the capture filename information
                RegistryEditor.Instance().Write(captureDevice.FriendlyID, Constants.REG_CaptureFileFullName, captureFilename);
			}
			
			isPreviewing = true;
            isCapturing = true;

            LogLn("ColossusCaptureGraph::StartCapture done.");
        }

		/// <summary>
		/// An exception from stopping the SBE recording is swallowed, so the stop tick, the 100 ms
		/// pause and StopGraph still run and isCapturing is cleared.
		/// </summary>
		public override void StopCapture()
		{
			LnLog("ColossusCaptureGraph::StopCapture...");

			if (recordFormat == DTTRecordFormat.wtv)
			{
				try
				{
					pDShowFactory.StopSBERecord();
				}
				catch (Exception)
				{
				}
			}

            stopRecordingTimeTick = DateTime.Now.Ticks;

            Thread.Sleep(100);

            StopGraph();

			isCapturing = false;

            LogLn("ColossusCaptureGraph::StopCapture done.");
        }

		/// <summary>
		/// This will call SBESinkFilter to:
		///		- set the filename
		/// </summary>
		public override void PrepareForCapture()
		{
			string error;

			LnLog("ColossusCaptureGraph::PrepareForCapture...");

			StopGraph();

            error = null;
			// error starts as null and is passed by reference, but its value is not read after the
			// call.
			pDShowFactory.ConfigSBESink(false, captureFilename, ref error);

			// Graph is built, but not running
			graphState = GraphState.Built;

            LogLn("ColossusCaptureGraph::PrepareForCapture done.");
        }
		#endregion
	}
}

/*
 * Plays back stream-buffer content for one tuner and offers a static check that the DirectShow
 * filters it needs are present. The constructor defaults the capture file to "sbe" with the SBE
 * extension and sets DVB-T video with 3.5mm audio. Build is valid only from Init and only for the
 * ALROTIA source, and it assembles the time-shift graph from a stream-buffer source in
 * separate-process profile mode. Dispose raises isStopping, waits, and joins the run thread before
 * the base releases the graph.
 */
using System;
using System.IO;
using System.Threading;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
	/// The tuner filter system
	/// </summary>
	public class SBESourceGraph : CaptureGraph
	{
		#region Variables

		protected byte tunerFriendlyID;
		protected AudioEncodingType aet;
        private bool isDisposed = false;
		/// <summary>
		/// The extension depends on recordFormat at the moment of assignment: WTV for the wtv
		/// format and TS otherwise. So "clip.wtv" set while another format is active becomes "clip"
		/// with the TS extension, which means recordFormat must be set first.
		/// </summary>
		public override string CaptureFilename
		{
			set
			{
				if (recordFormat == DTTRecordFormat.wtv)
				{
					value = System.IO.Path.ChangeExtension(value, Constants.FILE_EXTENSION_WTV);
				}
				else
				{
					value = System.IO.Path.ChangeExtension(value, Constants.FILE_EXTENSION_TS);
				}
				this.captureFilename = value;
			}
		}
		#endregion

		#region Static members

        public static string[] stockFilterFileNames = {
                                                          Constants.dShowRuntimeFileName,
                                                          Constants.dShowRuntimeFileName2,
                                                          Constants.microsoftDTVDVDAudioDecoderAXFileName,
                                                          Constants.microsoftDTVDVDVideoDecoderAXFileName
                                                      };

        /// <summary>
        /// The same list as above, but without the DTV-DVD audio decoder file.
        /// </summary>
        public static string[] stockFilterFileNames_Server2016 = {
                                                                     Constants.dShowRuntimeFileName,
                                                                     Constants.dShowRuntimeFileName2,
                                                                     Constants.microsoftDTVDVDVideoDecoderAXFileName
                                                                 };
        #endregion

        #region Constructor
        /// <summary>
        /// The base gets a null device and DVB-T input; if any assignment throws, the finally block
        /// destroys the graph built so far.
        /// </summary>
        public SBESourceGraph(byte tunerFriendlyID)
            : base(null, TunerInput.DVBT)
		{
			bool failedConstructor = true;
			try
			{
                this.tunerFriendlyID = tunerFriendlyID;
                this.isDisposed = false;
				// Written to the field directly, so the setter's WTV/TS rule is not applied to
				// this default.
				this.captureFilename = pDShowFactory.DShowUtility.GetFullPathToDefaultCaptureFile("sbe" + Constants.FILE_EXTENSION_SBE);
                previewWidth = Constants.PAL_CaptureFrameWidth;
                previewHeight = Constants.PAL_CaptureFrameHeight;
                videoInput = TunerInput.DVBT;
                audioInput = AudioInput.Stereo35mm;
                this.recordFileExt = Constants.FILE_EXTENSION_SBE;

				failedConstructor = false;
			}
			finally
			{
				if (failedConstructor) DestroyGraph();
			}
		}

        #endregion
		/// <summary>
		/// This method validates the presence of the external filters required in the
		/// product for general CableClip recording, and reports meaningful diagnostics
		/// if they are not registered properly.
		/// </summary>

        public static void ValidateFilters()
        {
            Logger.LnLog("SBESourceGraph::ValidateFilters...");
            // The file list is chosen by operating system. Each name is appended to
            // stockDirectShowPath by plain concatenation, so that path must end with a directory
            // separator.
            if (DirectShowUtils.osDetector.IsWindowsServer2016)
            {
                foreach (string filterFileName in stockFilterFileNames_Server2016)
                {
                    string fullPath = DirectShowUtils.stockDirectShowPath + filterFileName;

                    Logger.LnLog(string.Format("Checking '{0}'...", fullPath));
                    // A missing file is reported through HandleMissingComponentException together
                    // with its full path.
                    if (!System.IO.File.Exists(fullPath))
                    {
                        DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL, "Could not find .ax file!", fullPath);
                    }
                }
            }
            else
            {
                foreach (string filterFileName in stockFilterFileNames)
                {
                    string fullPath = DirectShowUtils.stockDirectShowPath + filterFileName;

                    Logger.LnLog(string.Format("Checking '{0}'...", fullPath));
                    if (!System.IO.File.Exists(fullPath))
                    {
                        DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL, "Could not find .ax file!", fullPath);
                    }
                }
            }

            // After the file checks, an MPEG video decoder is selected and then validated,
            // followed by checks on audio codecs, the AC3 decoder, the MPEG-2 demultiplexer and
            // the stream buffer engine.
            MPEGVideoDecoderSelector mpegVideoDecoderSelector = new MPEGVideoDecoderSelector();

            mpegVideoDecoderSelector.SelectDecoder();
            mpegVideoDecoderSelector.Validate();

            DirectShowUtils.Instance().CheckAudioCodecs();
            DirectShowUtils.Instance().ValidateAC3Decoder();
            DirectShowUtils.Instance().ValidateMPEG2Demultiplexer();
            DirectShowUtils.Instance().ValidateStreamBufferEngine();

            Logger.LogLn("ValidateFilters done.");
        }

		#region Build Graph

        public override void Build()
        {
            LnLog("SBESourceGraph::Build...");

            // Ensure the right sequence of graph build requests
            if (graphState != GraphState.Init)
            {
                HandleRecorderException(Constants.E_FAIL, Messages.InvalidBuildState);
            }

            // Set build state
            graphState = GraphState.Building;

            // Only ALROTIA is handled; any other source, including ALROTIAService and OBLETRA, is
            // reported as an invalid ApplicationSource.
            switch (DirectShowUtils.appSrc)
            {
                case ApplicationSource.ALROTIA:
                    BuildPreviewGraphTimeShiftSBESource(SBEMode.SeparateProcessLoadProfile);
                    break;
                default:
                    HandleRecorderException(Constants.E_FAIL, "Detected invalid ApplicationSource value whilst building the graph!");
                    break;
            }

            LogLn("SBESourceGraph::Build done.");
        }
        #endregion // Build Graph


		#region IDispose members

		protected override void Dispose(bool disposing)
		{
            LnLog("SBESourceGraph::Dispose...");
            if(!this.isDisposed)
			{
                try
                {
                    if (disposing)
                    {
                        // isStopping is raised before the 500 ms wait and before runThread is
                        // joined.
                        this.isStopping = true;

                        // Wait 0.5 second before releasing the run thread
                        Thread.Sleep(500);

                        if (runThread != null)
                        {
                            Log("runThread is not NULL, abort it...");
                            try
                            {
                                Log("SBESourceGraph: wait for runThread to exit...");
                                // Join has no timeout, so Dispose blocks until the run thread
                                // ends; any exception from Join is ignored, and the field is
                                // cleared either way.
                                this.runThread.Join();
                            }
                            catch (Exception)
                            {
                            }

                            runThread = null;
                            Log("SBESourceGraph: runThread is aborted");
                        }
                    }
                }
                finally
                {
                    // Runs in finally, so the base releases the graph even if the wait or the join
                    // throws; the guard limits this to the first call.
                    base.Dispose(disposing);
                }
			}
            this.isDisposed = true;
			graphState = GraphState.Disposed;

            LogLn("SBESourceGraph::Dispose done.");
        }

		#endregion // IDispose members
	}
}

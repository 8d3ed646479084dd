using System;
using System.IO;
using DirectShowLib;
using CaptureAndConvert.Utilities;


namespace CaptureAndConvert.Graphs
{
	/// <summary>
	///  MPEG2AVCConvertGraph - hooks up DirectShow filters to create the .avc stream.
	/// </summary>
	public class MPEG2AVCConvertGraph : ToAVCConvertGraph
	{
		/// <summary>
		/// Checked after the base class has validated its own common files.
		/// </summary>
		public static string[] filterFileNames = {
			Constants.elecardMPEGDemultiplexerAXFileName,
			Constants.ac3DecoderAXFileName,
			Constants.elecardMpegVideoDecoderV34FileName,
		};

		private bool isDisposed;

		
		#region Constructors
		public MPEG2AVCConvertGraph(
			long[] splitPoints, bool[] enabledSegments, string sourceFilename, string targetPath) : base(splitPoints, enabledSegments, sourceFilename, targetPath)
		{
			this.isDisposed = false;
		}

		public MPEG2AVCConvertGraph() : base()
		{
			this.isDisposed = false;
		}
		#endregion
		
		#region Graph Configuration Methods
		/// <summary>
		///  Validates the existence of all required files.
		///  Does not load DirectShow filters.
		/// </summary>
		public override void ValidateConvertGraphFilters()
		{
			string filterFileString;

			LnLog("MPEG2AVCConvertGraph::ValidateConvertGraphFilters...");
			// Runs first, so a missing common file is reported before any file listed here.
			base.ValidateConvertGraphFilters(); //call our parent class to validate common filter files

			// Check all of the required dlls.
			for (int i = 0; i < filterFileNames.Length; i++)
			{
				filterFileString = filterFileNames[i];
				LnLog(string.Format("Checking '{0}'...", filterFileString));
				filterFileString = System.IO.Path.Combine(DirectShowUtils.cvDirectShowPath, filterFileString);
				if (!File.Exists(filterFileString))
				{
					DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL, "Could not find .ax file!", filterFileString);
				}
			} // End for all filters

			// Check the audio codecs.
			pDShowFactory.DShowUtility.CheckAudioCodecs();

			// Validate the AC3 decoder 
			pDShowFactory.DShowUtility.ValidateAC3Decoder();

			// Validate the Demultiplexer.
			pDShowFactory.DShowUtility.ValidateElecardMpegDemultiplexer();
			
			// Check the elecard video decoder.
			Utilities.MPEGVideoDecoderSelector mpegVideoSelector = new Utilities.MPEGVideoDecoderSelector();
			mpegVideoSelector.SelectDecoder();
			mpegVideoSelector.Validate();

			// Check the elecard audio decoder.
			pDShowFactory.DShowUtility.ValidateElecardMpegAudioDecoder();

			// Validate the Elecard StreamCorrector.
			pDShowFactory.DShowUtility.ValidateElecardSteamCorrector();

			// Validate the Elecard YUV2 converter.
			pDShowFactory.DShowUtility.ValidateElecardColorSpaceConverter();

			LogLn("MPEG2AVCConvertGraph::ValidateConvertGraphFilters done.");
		}
		/// <summary>
		/// MPEG graphs connect their filters explicitly through ConnectFilters instead of relying
		/// on automatic graph building.
		/// </summary>
		protected override void BuildFilterGraph()
		{
			LnLog("BuildFilterGraph...");
			// Hook up the separate filters (done explicitly for MPEG, not in graph build)
			ConnectFilters();
			LogLn("BuildFilterGraph done.");
		}

		#endregion

		#region IDisposable Members
		protected override void Dispose(bool disposing)
		{
			LnLog("MPEG2AVCConvertGraph::Dispose...");

			if (this.isDisposed == false)
			{
				try
				{
				}
				finally
				{
					// Call base class implementation.
					base.Dispose(disposing);
				}
			}
			this.isDisposed = true;
			this.graphState = GraphState.Disposed;
			LogLn("MPEG2AVCConvertGraph::Dispose done.");
		}
		#endregion
	}
}

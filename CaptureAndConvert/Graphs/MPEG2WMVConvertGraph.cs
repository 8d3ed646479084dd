using System;
using System.IO;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	///  MPEG2WMVConvertGraph - hooks up DirectShow filters to convert .mpg files to .wmv files.
	/// </summary>
	public class MPEG2WMVConvertGraph : AVI2WMVConvertGraph
	{
		public static string[] stockFilterFileNames = {
			Constants.dShowRuntimeFileName,
			Constants.ASFSupportFileName,
		};

		public static string[] filterFileNames = {
			Constants.elecardMPEGDemultiplexerAXFileName,
			Constants.ac3DecoderAXFileName,
		};

		private bool isDisposed;

		/// <summary>
		/// Always false in both constructors; the flag is not read in this class.
		/// </summary>
		protected bool useCSC = false;

		#region Constructors
		public MPEG2WMVConvertGraph(
			long[] splitPoints, bool[] enabledSegments,
			string sourceFilename, string targetPath) : base(false, splitPoints, enabledSegments, sourceFilename, targetPath)
		{
			this.isDisposed = false;
			this.useCSC = false;
		}

		/// <summary>
		/// Leaves isDisposed and useCSC at their default value of false.
		/// </summary>
		public MPEG2WMVConvertGraph() : base()
		{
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
			string filterDLLString;

			LnLog("MPEG2WMVConvertGraph::ValidateConvertGraphFilters...");

			// Check all of the required dlls.
			for (int i = 0; i < stockFilterFileNames.Length; i++)
			{
				filterDLLString = stockFilterFileNames[i];
				LnLog(string.Format("Checking '{0}'...", filterDLLString));
				// Concatenated rather than combined, unlike cvDirectShowPath below.
				filterDLLString = DirectShowUtils.stockDirectShowPath + filterDLLString;
				if (!File.Exists(filterDLLString))
				{
					DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL, "Could not find .ax file!", filterDLLString);
				}
			} // End for all filters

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
			
			LogLn("MPEG2WMVConvertGraph::ValidateConvertGraphFilters done.");
		}
		#endregion

		#region Windows API
		/// <summary>
		///  Returns the number of seeking interfaces for the stream content.
		/// </summary>
		/// <returns></returns>
		protected override int GetNumberOfSeekingInterfaces()
		{
			switch (streamContent)
			{
				case StreamContent.Audio:
					return 1;
				case StreamContent.Video:
					return 1;
				case StreamContent.AudioVideo:
					return 2;
				default:
					return 0;
			}
		}
		#endregion

		#region IDisposable Members
		protected override void Dispose(bool disposing)
		{
			LnLog("MPEG2WMVConvertGraph::Dispose...");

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
			LogLn("MPEG2WMVConvertGraph::Dispose done.");
		}
		#endregion
	}
}

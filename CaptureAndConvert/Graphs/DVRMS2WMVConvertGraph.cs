using System;
using System.IO;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	///  DVRMS2WMVConvertGraph - hooks up DirectShow filters to convert .dvr-ms files to .wmv files.
	/// </summary>
	public class DVRMS2WMVConvertGraph : AVI2WMVConvertGraph
	{
		/// <summary>
		/// Stock files are looked up in DirectShowUtils.stockDirectShowPath by plain string
		/// concatenation, so that path must end with a separator.
		/// </summary>
		public static string[] stockFilterFileNames = {
			Constants.ASFSupportFileName,
			Constants.dShowEditingFileName,
		};

		/// <summary>
		/// These files are looked up under DirectShowUtils.cvDirectShowPath with Path.Combine,
		/// unlike the stock list.
		/// </summary>
		public static string[] filterFileNames = {
			Constants.CVStreamCorrectorAXFileName,
			Constants.elecardCSCAXFileName,
		};

		private bool isDisposed;

		/// <summary>
		/// Starts as an empty array in the splitting constructor and is never set in the
		/// parameterless one, where it stays null.
		/// </summary>
		protected long[] newTempSplicePoints;
		protected bool[] newTempCreateChapters;
		protected string newTempWMVFile;


		#region Constructors
		/// <summary>
		/// Passes false as the first base argument, as the other WMV graphs do.
		/// </summary>
		public DVRMS2WMVConvertGraph(
			long[] splitPoints, bool[] enabledSegments, 
			string sourceFilename, string targetPath) : base(false, splitPoints, enabledSegments, sourceFilename, targetPath)
		{
			this.isDisposed = false;
			this.newTempSplicePoints = new long[0];
			this.newTempCreateChapters =  new bool[0];
		}

		public DVRMS2WMVConvertGraph()
			: base()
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
			string filterDLLString;

			LnLog("DVRMS2WMVConvertGraph::ValidateConvertGraphFilters...");

			// Check all of the required dlls.
			for (int i = 0; i < stockFilterFileNames.Length; i++)
			{
				filterDLLString = stockFilterFileNames[i];
				LnLog(string.Format("Checking '{0}'...", filterDLLString));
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

			// These calls throw if there is a problem.
			Utilities.MPEGVideoDecoderSelector mpegVideoSelector = new Utilities.MPEGVideoDecoderSelector();
			mpegVideoSelector.SelectDecoder();
			mpegVideoSelector.Validate();
			
			// Check the audio codecs.
			pDShowFactory.DShowUtility.CheckAudioCodecs();

			// Validate the AC3 decoder 
			pDShowFactory.DShowUtility.ValidateAC3Decoder();

			// Check the elecard audio decoder.
			pDShowFactory.DShowUtility.ValidateElecardMpegAudioDecoder();

			// Validate the color space converter.
			pDShowFactory.DShowUtility.ValidateElecardColorSpaceConverter();

            // Validate Steam buffer engine service
            pDShowFactory.DShowUtility.ValidateStreamBufferEngine();
            
            LogLn("DVRMS2WMVConvertGraph::ValidateConvertGraphFilters done.");
		}
		#endregion

		#region Windows API
		/// <summary>
		///  Returns the number of seeking interfaces for the stream content.
		/// </summary>
		/// <returns></returns>
		protected override int GetNumberOfSeekingInterfaces()
		{
			// Audio-only content gets no seeking interface, video gets one and audio plus video
			// gets two; any other value falls back to zero.
			switch (streamContent)
			{
				case StreamContent.Audio:
					return 0;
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
			LnLog("DVRMS2WMVConvertGraph::Dispose...");

			// The guard makes repeated Dispose calls release the base graph only once, but the
			// state is set to Disposed and the log lines are written on every call.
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
			LogLn("DVRMS2WMVConvertGraph::Dispose done.");
		}
		#endregion
	}
}

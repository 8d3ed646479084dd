using System;
using System.IO;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	///  SUBDVBTeletext2SRTGraph- hooks up DirectShow filters to create the .srt stream.
	/// </summary>
	public class SUBDVBTeletext2SRTGraph : ConvertGraph
	{
		public static string[] stockFilterFileNames = {
			Constants.dShowRuntimeFileName,
		};

		public static string[] filterFileNames = {
			Constants.cvPESSubtitleParserAXFileName,
			Constants.CVDVBTTeletextDecoderAXFileName,
		};

		private bool isDisposed;

		#region Constructors
		public SUBDVBTeletext2SRTGraph(
			long[] splitPoints, bool[] enabledSegments,
			string sourceFilename, string targetPath) : base(splitPoints, enabledSegments, sourceFilename, targetPath)
		{
			// Writes a .tmp file instead of a final subtitle extension.
			this.targetFileExtension = ".tmp";
		}

		public SUBDVBTeletext2SRTGraph()
			: base()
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

			LnLog("SUBDVBTeletext2SRTGraph::ValidateConvertGraphFilters...");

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

			LogLn("SUBDVBTeletext2SRTGraph::ValidateConvertGraphFilters done.");
		}
		#endregion

		#region Standard DirectShow Filters Wrapping
		protected virtual void AddFilters()
		{
			/// The input file
			pDShowFactory.AddAsyncFileSource(sourceFilename[0]);

			/// CV PES subtitle parser
			pDShowFactory.AddCVPESSubtitleParser();

			/// The output SRT subtitle file
			string srtFile = targetPath + targetBasename + targetFileExtension;
			Log(string.Format("Setting output file [{0}].", srtFile));
			// Recorded before the decoder is added so the path is tracked as an output even if
			// adding the decoder fails.
			this.outputFileNames.Add(srtFile);

			/// The CV DVB Teletext decoder
			pDShowFactory.AddCVDVBTeletextDecoder(srtFile);
		}
		#endregion

		#region IDisposable Members
		protected override void Dispose(bool disposing)
		{
			LnLog("SUBDVBTeletext2SRTGraph::Dispose...");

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
			LogLn("SUBDVBTeletext2SRTGraph::Dispose done.");
		}
		#endregion
	}
}

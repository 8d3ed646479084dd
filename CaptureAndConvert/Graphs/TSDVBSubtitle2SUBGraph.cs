using System;
using System.IO;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	///  TSDVBSubtitle2SUBGraph- hooks up DirectShow filters to create the .sub stream.
	/// </summary>
	public class TSDVBSubtitle2SUBGraph : ConvertGraph
	{
		public static string[] stockFilterFileNames = {
			Constants.dShowRuntimeFileName,
		};

		public static string[] filterFileNames = {
			Constants.elecardMPEGDemultiplexerAXFileName,
			Constants.cvSubtitleWriterAXFileName,
		};

		private bool isDisposed;

		#region Constructors
		/// <summary>
		/// Passes no split points and a single segment flag that is false by default.
		/// </summary>
		public TSDVBSubtitle2SUBGraph(string sourceFilename, string targetPath) : base(new long[0], new bool[1], sourceFilename, targetPath)
		{
			this.isDisposed = false;
			this.targetFileExtension = Constants.FILE_EXTENSION_SUB;
		}

		public TSDVBSubtitle2SUBGraph() : base()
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

			LnLog("TSDVBSubtitle2SUBGraph::ValidateConvertGraphFilters...");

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

			pDShowFactory.DShowUtility.ValidateElecardMpegDemultiplexer();

			LogLn("TSDVBSubtitle2SUBGraph::ValidateConvertGraphFilters done.");
		}
		#endregion

		#region Standard DirectShow Filters Wrapping
		/// <summary>
		/// The output file is named from targetPath, targetBasename and .sub, joined by
		/// concatenation.
		/// </summary>
		protected virtual void AddFilters()
		{
			/// The input file
			pDShowFactory.AddAsyncFileSource(sourceFilename[0]);

			/// Adds a demultiplexer, useful for video, or video + audio.
			pDShowFactory.AddElecardMPEGDemux();

			// Load the index file.
			pDShowFactory.LoadIndexFile(true, this.splitPoints, this.sourceFilename[0]);

			/// Setup a SUB subtitle writer
			string subFile = targetPath + targetBasename + targetFileExtension;
			Log(string.Format("Setting output file [{0}].", subFile));
			// Added to outputFileNames before the writer filter is created.
			this.outputFileNames.Add(subFile);

			/// Adds the subtitle (.sub) muxer filter.
			pDShowFactory.AddCVSubtitleWriter(subFile);
		}
		#endregion

		#region IDisposable Members
		protected override void Dispose(bool disposing)
		{
			LnLog("TSDVBSubtitle2SUBGraph::Dispose...");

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
			LogLn("TSDVBSubtitle2SUBGraph::Dispose done.");
		}
		#endregion
	}
}

/*
 * Configures conversion of MPEG-2 sources to AVI on top of ConvertGraph. The four-argument
 * constructor fixes the target extension to AVI and sets the muxer interleaving mode and master
 * stream. Validation hands this class's two file lists to the shared ValidateFilterFiles. Dispose
 * lets the base dispose run only on the first call.
 */
using System;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	///  MPEG2AVIConvertGraph - hooks up DirectShow filters to convert MPEG2 files to .avi files.
	/// </summary>
	public class MPEG2AVIConvertGraph : ConvertGraph
	{
		public static string[] stockFilterFileNames = {
		};

		public static string[] filterFileNames = {
			Constants.elecardMPEGDemultiplexerAXFileName,
			Constants.ac3DecoderAXFileName,
			Constants.elecardMpegVideoDecoderV34FileName,
		};
		/// <summary>
		/// NeededFilterNames and NeededFilterCategories are parallel arrays: entry i of each
		/// describes the same filter, so both must keep the same length (five) and order.
		/// </summary>
		public static string[] NeededFilterNames = {
			"MainConcept MPEG Video Splitter",
			"MPEG Video Decoder DVD Filter",
			"Elecard MPEG Demux Filter",
			"Elecard LATM Demultiplexer",
			"Elecard AAC Audio Decoder",
        };
        public static DsGuid[] NeededFilterCategories = {
            FilterCategory.LegacyAmFilterCategory,
            FilterCategory.LegacyAmFilterCategory,
            FilterCategory.LegacyAmFilterCategory,
            FilterCategory.LegacyAmFilterCategory,
            FilterCategory.LegacyAmFilterCategory,
        };
        private bool isDisposed;

		private int divxVersion;
		protected int interleavingMode;
		protected int masterStream;

		public override void ValidateConvertGraphFilters()
		{
		    LnLog("MPEG2AVIConvertGraph::ValidateConvertGraphFilters...");
		    ValidateFilterFiles(filterFileNames, stockFilterFileNames);
		    LogLn("MPEG2AVIConvertGraph::ValidateConvertGraphFilters done.");
		}

		/// <summary>
		/// Only this constructor sets divxVersion 0, interleavingMode 2 and masterStream 1; the
		/// parameterless one leaves the ints at their default 0 and sets no extension here.
		/// </summary>
		public MPEG2AVIConvertGraph(long[] splitPoints, bool[] enabledSegments, string sourceFilename, string targetPath) : base(splitPoints, enabledSegments, sourceFilename, targetPath)
		{
			this.divxVersion = 0;
			this.interleavingMode = 2;
			this.masterStream = 1;
			this.targetFileExtension = Constants.FILE_EXTENSION_AVI;
		}

		public MPEG2AVIConvertGraph() : base()
		{
		}

		/// <summary>
		/// The muxer is initialised first, then a warning is logged when divxVersion is 6 or more;
		/// with the constructor value 0 nothing is logged.
		/// </summary>
		protected virtual void InitFilters()
		{
			// Setup the AVI/MPEG muxer.
			this.InitMux();

			if (this.divxVersion >= 6)
			{
				Log("The DivX 6.0 codec is being used on a MPEG2 file. DivX 6.0 should be set to high-def profile.");
			}
		}

		protected void InitDivx()
		{
			// If we are using the DIVX version 6, print out a warning.
			if (this.divxVersion >= 6)
			{
				Log("The DivX 6.0 codec is being used on a MPEG2 file. DivX 6.0 should be set to high-def profile.");
			}
		}

		#region IDisposable Members
		protected override void Dispose(bool disposing)
		{
			LnLog("MPEG2AVIConvertGraph::Dispose...");

			// The isDisposed check makes base.Dispose run at most once, while the Disposed state
			// is set and the log lines are written on every call.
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
			LogLn("MPEG2AVIConvertGraph::Dispose done.");
		}
		#endregion
	}
}

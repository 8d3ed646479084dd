using System;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	///  TSAVC2AVIConvertGraph- hooks up DirectShow filters to create the .avi stream.
	/// </summary>
	public class TSAVC2AVIConvertGraph : ConvertGraph
	{
		public static string[] stockFilterFileNames = {
		};

		public static string[] filterFileNames = {
			Constants.elecardMPEGDemultiplexerAXFileName,
			Constants.elecardLATMDemultiplexerAXFileName,
		};

        /// <summary>
        /// Entries correspond by index to NeededFilterCategories; keep both arrays the same length
        /// and order.
        /// </summary>
        public static string[] NeededFilterNames = {
			"Hausdorf WMV Decoder",
			"Elecard AVC Video Decoder",
			"Elecard MPEG Demux Filter",
			"Elecard AAC Audio Decoder",
			"Elecard LATM Demultiplexer",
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
		/// <summary>
		/// Only GetCurPos reads this value, and no code here changes it from zero.
		/// </summary>
		protected long curPosition = 0;

		#region Constructors
		public override void ValidateConvertGraphFilters()
		{
		    LnLog("TSAVC2AVIConvertGraph::ValidateConvertGraphFilters...");
		    ValidateFilterFiles(filterFileNames, stockFilterFileNames);
		    LogLn("TSAVC2AVIConvertGraph::ValidateConvertGraphFilters done.");
		}

		public TSAVC2AVIConvertGraph(
			long[] splitPoints, bool[] enabledSegments,
			string sourceFilename, string targetPath) : base(splitPoints, enabledSegments, sourceFilename, targetPath)
		{
			this.isDisposed = false;
			this.divxVersion = 0;
			this.interleavingMode = 2;
			this.masterStream = 1;
			this.targetFileExtension = Constants.FILE_EXTENSION_AVI;
		}

		public TSAVC2AVIConvertGraph() : base()
		{
		}
		#endregion

		#region Windows API
		/// <summary>
		///  Returns the current position of the pin.
		/// </summary>
		/// <returns></returns>
		public long GetCurPos()
		{
			return this.curPosition;
		}
	
		#endregion

		#region Graph Configuration Methods

		// Connects the demuxed audio and video streams to NULL renderers.
		protected void ConnectPreRunGraph()
		{
			LnLog("ConnectPreRunGraph...");

			// Connect source file to the demux.
			pDShowFactory.TryConnectAsyncFileSourceToMPEGDemux(false);

			// Connect the demux to the decoder.
			pDShowFactory.TryConnectElecardMPEGDemuxToVideoDecoder(false);
			
			// Hook up the video decoder to the NULL renderer.
			pDShowFactory.TryConnectVideoDecoderToNULLRenderer1(false);
			
			// Hook up the MPEG2 demux to the LATM demultiplexer.
			pDShowFactory.TryConnectElecardMPEGDemuxToElecardLATMDemux(false);
			
			// Hook up the Elecard LATM demultiplexer to the audio decoder.
			pDShowFactory.TryConnectElecardLATMDemuxToAudioDecoder(false);

			// Hook up the audio decoder to the NULL renderer.
			pDShowFactory.TryConnectAudioDecoderToNUllRenderer2(false);
			
			LogLn("ConnectPreRunGraph done.");
		}

		protected virtual void InitFilters()
		{
			// Setup the AVI/MPEG muxer.
			this.InitMux();

			// If we are using the DIVX version 6, print out a warning.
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
		#endregion

		#region IDisposable Members
		protected override void Dispose(bool disposing)
		{
			LnLog("TSAVC2AVIConvertGraph::Dispose...");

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
			LogLn("TSAVC2AVIConvertGraph::Dispose done.");
		}
		#endregion
	}
}

using System;
using System.IO;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	///  TSAVC2WMVConvertGraph - hooks up DirectShow filters to convert AVC transport streams to .wmv files.
	/// </summary>
	public class TSAVC2WMVConvertGraph : AVI2WMVConvertGraph
	{
		public static string[] stockFilterFileNames = {
			Constants.dShowRuntimeFileName,
			Constants.ASFSupportFileName,
			Constants.microsoftDTVDVDAudioDecoderAXFileName,        // Microsoft DTV-DVD Audio Decoder
			Constants.microsoftDTVDVDVideoDecoderAXFileName,		// Microsoft DTV-DVD Video Decoder		 
		};
		/// <summary>
		/// Unlike the default list, this one has no DTV-DVD audio decoder, so that file is not
		/// required on Windows Server 2016.
		/// </summary>
		public static string[] stockFilterFileNames_Server2016 = {
		    Constants.dShowRuntimeFileName,
		    Constants.ASFSupportFileName,
		    Constants.microsoftDTVDVDVideoDecoderAXFileName,		// Microsoft DTV-DVD Video Decoder		 
        };
        public static string[] filterFileNames = {
			Constants.elecardMPEGDemultiplexerAXFileName,	// Elecard MPEG Demultiplexer
			Constants.elecardLATMDemultiplexerAXFileName,	// Elecard LATM Demultiplexer
		};

		private bool isDisposed;

		#region Constructors
		public TSAVC2WMVConvertGraph(
			long[] splitPoints, bool[] enabledSegments,
			string sourceFilename, string targetPath) : base(false, splitPoints, enabledSegments, sourceFilename, targetPath)
		{
			this.isDisposed = false;
		}
		public TSAVC2WMVConvertGraph() : base()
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

			LnLog("TSAVC2WMVConvertGraph::ValidateConvertGraphFilters...");

		    // Picks the stock file list by operating system; the Elecard files below are checked
		    // on every system.
		    if (DirectShowUtils.osDetector.IsWindowsServer2016)
		    {
		        // Check all of the required dlls.
		        for (int i = 0; i < stockFilterFileNames_Server2016.Length; i++)
		        {
		            // The full path is logged here, while the other graphs log only the bare file
		            // name.
		            filterDLLString = DirectShowUtils.stockDirectShowPath + stockFilterFileNames_Server2016[i];
		            LnLog(string.Format("Checking '{0}'...", filterDLLString));
		            if (!File.Exists(filterDLLString))
		            {
		                DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL, "Could not find .ax file!", filterDLLString);
		            }
		        } // End for all filters

                            
		    }
		    else
		    {
		        // Check all of the required dlls.
		        for (int i = 0; i < stockFilterFileNames.Length; i++)
		        {
		            filterDLLString = DirectShowUtils.stockDirectShowPath + stockFilterFileNames[i];
		            LnLog(string.Format("Checking '{0}'...", filterDLLString));
		            if (!File.Exists(filterDLLString))
		            {
		                DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL, "Could not find .ax file!", filterDLLString);
		            }
		        } // End for all filters
		    }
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

   
			// Checks the Elecard demultiplexer, AVC video decoder, AAC audio decoder and LATM
			// demultiplexer that this pipeline uses.
			pDShowFactory.DShowUtility.ValidateElecardMpegDemultiplexer();
            pDShowFactory.DShowUtility.ValidateElecardAVCVideoDecoder();
			pDShowFactory.DShowUtility.ValidateElecardAACAudioDecoder();
			pDShowFactory.DShowUtility.ValidateElecardLATMDemultiplexer();

			LogLn("TSAVC2WMVConvertGraph::ValidateConvertGraphFilters done.");
		}


		#endregion

		#region IDisposable Members
		protected override void Dispose(bool disposing)
		{
			LnLog("TSAVC2WMVConvertGraph::Dispose...");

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
			LogLn("TSAVC2WMVConvertGraph::Dispose done.");
		}
		#endregion
	}
}

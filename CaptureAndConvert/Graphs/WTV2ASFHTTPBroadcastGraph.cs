/*
 * Graph that feeds a Windows Media writer network sink. It is created either from a tuner friendly
 * ID and source file or from a capture device. On disposal it raises isStopping, disconnects the
 * network sink and waits 500 ms before the base class releases the graph.
 */
using System;
using System.Runtime.InteropServices;
using CaptureAndConvert.Utilities;
using System.Runtime.CompilerServices;
using System.Threading;
using DirectShowLib;

namespace CaptureAndConvert.Graphs
{
	public class WTV2ASFHTTPBroadcastGraph : CaptureGraph
	{
		#region variables

		private bool isDisposed = false;

        #endregion // variables

		#region Static members
        public static string[] stockFilterFileNames = {
														  Constants.dShowRuntimeFileName,
														  Constants.dShowRuntimeFileName2,
														  Constants.microsoftDTVDVDVideoDecoderAXFileName
													  };

        /// <summary>
        /// Holds the same three files as the general list above.
        /// </summary>
        public static string[] stockFilterFileNames_Server2016 = {
														  Constants.dShowRuntimeFileName,
														  Constants.dShowRuntimeFileName2,
														  Constants.microsoftDTVDVDVideoDecoderAXFileName
													  };

        public static string[] NeededFilterNames = new string[] { "Data Col 0_2", "WMAudV9", "WMVideoV9DMO" };
		public static Guid[] NeededFilterCategories = new Guid[] { Guid.Empty, CLSID.CLSID_LegacyAmFilterCategory};
		#endregion // Static members

		#region Private members

		private VideoEncodingType videoEncodingType = VideoEncodingType.other;
		private byte tunerFriendlyID;
        private String sourceFilename;
	
		#endregion // Private members   

		#region Constructor/Destructor

		/// <summary>
		/// The base gets a null device; the tuner ID and the file name are stored only here.
		/// </summary>
		public WTV2ASFHTTPBroadcastGraph(byte tunerFriendlyID, string sourceFilename)
			: base(null, TunerInput.DVBT)
		{
			bool failedConstructor = true;
			try
			{
				this.isDisposed = false;
				this.tunerFriendlyID = tunerFriendlyID;
                this.sourceFilename = sourceFilename;
				failedConstructor = false;
			}
			finally
			{
				if (failedConstructor) DestroyGraph();
			}
		}

		/// <summary>
		/// In this form tunerFriendlyID and sourceFilename keep their defaults of 0 and null.
		/// </summary>
		public WTV2ASFHTTPBroadcastGraph(CaptureDevice device)
			: base(device, TunerInput.DVBT)
		{
			bool failedConstructor = true;
			try
			{
				this.isDisposed = false;
				failedConstructor = false;
			}
			finally
			{
				if (failedConstructor) DestroyGraph();
			}
		}		

		protected virtual int GetNumberOfSeekingInterfaces()
		{
			return 2;
		}

		#region IDispose members

		/// <summary>
		/// When disposing, the network sink is disconnected before the 500 ms wait and before
		/// base.Dispose. The guard makes this happen on the first call only, while the Disposed
		/// state is set every time.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
            LnLog("WTV2ASFHTTPBroadcastGraph::Dispose...");
            if (!isDisposed)
			{
				try
				{
                    if (disposing)
                    {
                        this.isStopping = true;
                        this.pDShowFactory.DisconnectWMWriterNetworkSink();

                        System.Threading.Thread.Sleep(500);                            
                    }
				}
				finally
				{
					base.Dispose(disposing);
				}
			}
			this.isDisposed = true;
			graphState = GraphState.Disposed;

            LogLn("WTV2ASFHTTPBroadcastGraph::Dispose done.");
         }

		#endregion // IDispose members

		#endregion // Constructor/Destructor
	}
}

/*
 * Checks that the DirectShow .ax files an AVC frame-grab graph depends on exist before use, and
 * runs the base disposal once. ValidateConvertGraphFilters picks one of two file sets by
 * useElecardCodec and passes each missing path to HandleMissingComponentException. Dispose always
 * leaves graphState at Disposed.
 */
using System;
using System.IO;
using System.Windows.Forms;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	public class AVCFrameGrabGraph : ConvertGraph
	{
		public static string[] stockFilterFileNames = new string[] {
											Constants.microsoftDTVDVDAudioDecoderAXFileName,
											Constants.microsoftDTVDVDVideoDecoderAXFileName
											};
		public static string[] filterFileNames = {
											Constants.gdclMP4DemuxAxFileName
											};
		public static string[] filterFileNames2 = new string[] {
											Constants.elecardMP4DemultiplexerAXFileName,
											Constants.elecardAVCDecoderHDAXFileName,
											Constants.elecardAACDecoderAXFileName
											};

		private bool isDisposed			= false;
		/// <summary>
		/// Always false in the shown code, so validation checks the stock decoders plus the GDCL
		/// demux.
		/// </summary>
		private bool useElecardCodec	= false;

		#region Constructors

		public AVCFrameGrabGraph( long[] splitPoints, bool[] enabledSegments,
			string sourceFilename, string targetPath ) : base( splitPoints, enabledSegments, sourceFilename, targetPath )
		{
			try
			{
				useElecardCodec = false;
			}
			catch (Exception ex)
			{
				this.Dispose();
				throw ex;
			}
		}

		/// <summary>
		/// Builds nothing extra; useElecardCodec keeps its field initializer value.
		/// </summary>
		public AVCFrameGrabGraph() : base()
		{
		}

		#endregion

		public override void ValidateConvertGraphFilters()
		{
			LnLog("AVCFrameGrabGraph::ValidateConvertGraphFilters...");

			// The Elecard set replaces the stock decoders and the GDCL demux; the two sets are
			// never both checked.
			if ( !useElecardCodec )
			{
				for(int i = 0; i < stockFilterFileNames.Length; i ++)
				{
					// Stock files are joined by plain concatenation, unlike the Path.Combine used
					// below, so stockDirectShowPath has to end with a separator.
					String axPath = DirectShowUtils.stockDirectShowPath + stockFilterFileNames[i];
					LnLog(String.Format( "Checking '{0}'...", axPath ));
					if (!File.Exists( axPath ))
						DirectShowUtils.HandleMissingComponentException((int)Hresults.E_FAIL, "Could not find .ax file!", axPath);
				}

				for(int i = 0; i < filterFileNames.Length; i ++)
				{
					// Bundled filters are looked up under cvDirectShowPath rather than the stock
					// DirectShow folder.
					String axPath = Path.Combine(DirectShowUtils.cvDirectShowPath, filterFileNames[i]);
					LnLog(String.Format( "Checking '{0}'...", axPath ));
					if (!File.Exists( axPath ))
						DirectShowUtils.HandleMissingComponentException((int)Hresults.E_FAIL, "Could not find .ax file!", axPath );
				}
			} 
			else 
			{
				for(int i = 0; i < filterFileNames2.Length; i ++)
				{
					String axPath = Path.Combine(DirectShowUtils.cvDirectShowPath, filterFileNames2[i]);
					LnLog(String.Format( "Checking '{0}'...", axPath ));
					if (!File.Exists( axPath ))
						DirectShowUtils.HandleMissingComponentException((int)Hresults.E_FAIL, "Could not find .ax file!", axPath );
				}
			}

			LogLn("AVCFrameGrabGraph::ValidateConvertGraphFilters done.");
		}

		protected override void Dispose( bool disposing )
		{
			LnLog("AVCFrameGrabGraph::Dispose...");

			// Base disposal runs only on the first call; later calls just log and set the state
			// again.
			if(!isDisposed)
			{
				try
				{
				}
				finally
				{
					base.Dispose( disposing ); // Call base class implementation.
				}
			}

			// This is reached only if base.Dispose returns normally; if it throws, the flag stays
			// false and a later call retries the base disposal.
			isDisposed = true;

			graphState = GraphState.Disposed;

			LogLn("AVCFrameGrabGraph::Dispose done.");
		}
	}
}

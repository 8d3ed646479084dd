/*
 * Converts MP4-family AVC sources to WMV by reusing the AVI-to-WMV graph, including its
 * per-segment transcoding, its second pass and its indexing. The split-point constructor passes
 * false for the base's useFrames flag and switches the decoder selector to the native MPEG
 * decoder. ValidateConvertGraphFilters checks the same filter files as the AVC-to-AVC graph but
 * does not call the base validation. The number of seeking interfaces follows the stream content.
 */
using System;
using System.IO;
using System.Windows.Forms;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	public class AVC2WMVConvertGraph : AVI2WMVConvertGraph
	{
		public static string[]		stockFilterFileNames = new string[] {
											Constants.microsoftDTVDVDVideoDecoderAXFileName,
											Constants.microsoftDTVDVDAudioDecoderAXFileName
											};

		public static string[]		stockFilterFileNames_Server2016 = new string[]
		{
			Constants.microsoftDTVDVDVideoDecoderAXFileName
		};

		public static string[]		filterFileNames = {
											Constants.gdclMP4DemuxAxFileName
											};
		public static string[]		filterFileNames2 = new string[] {
											Constants.elecardMP4DemultiplexerAXFileName,
											Constants.elecardAVCDecoderHDAXFileName,
											Constants.elecardAACDecoderAXFileName
											};

		#region Private Data Members

		private bool				isDisposed			= false;

		#endregion

		#region Constructors

		/// <summary>
		/// A failure here disposes the graph and rethrows, so no half-built instance escapes.
		/// </summary>
		public AVC2WMVConvertGraph( long[] splitPoints, bool[] enabledSegments,
			string sourceFilename, string targetPath) : base(false, splitPoints, enabledSegments, sourceFilename, targetPath )
		{
			try
			{
				isDisposed = false;

				// Runs after the base constructors, so it replaces any decoder selection they
				// made.
				pDShowFactory.VideoDecoderSelector.VideoDecoderToUse = MPEGVideoDecoder.MS_MPEG_NATIVE;
			}
			catch (Exception ex)
			{
				this.Dispose();
				throw ex;
			}
		}

		public AVC2WMVConvertGraph() : base()
		{
			try
			{
				isDisposed = false;
				// Only the parameterless constructor sets isUsingGDCLDemux.
				isUsingGDCLDemux = false;
			}
			catch (Exception ex)
			{
				this.Dispose();
				throw ex;
			}
		}

		#endregion

		#region Data Members

		private MPEGVideoDecoder	videoDecoderToUse;

		private bool isUsingGDCLDemux;

		#endregion

		#region Overrides of ConvertGraph

		public override void ValidateConvertGraphFilters()
		{
			LnLog("AVC2WMVConvertGraph::ValidateConvertGraphFilters...");

			for (int i = 0; i < filterFileNames.Length; i++)
			{
				String axPath = Path.Combine(DirectShowUtils.cvDirectShowPath, filterFileNames[i]);
				LnLog(String.Format("Checking '{0}'...", axPath));
				if (!File.Exists( axPath ))
					DirectShowUtils.HandleMissingComponentException((int)Hresults.E_FAIL, "Could not find .ax file!", axPath);
			}

			// With native MP4 decoding, the stock decoders under stockDirectShowPath are required.
			// Otherwise the decoders in filterFileNames2 under cvDirectShowPath are required.
			if (DirectShowUtils.osDetector.SupportNativeMP4VideoDecoder())
			{
				if (DirectShowUtils.osDetector.IsWindowsServer2016)
				{
					for (int i = 0; i < stockFilterFileNames_Server2016.Length; i++)
					{
						// Plain concatenation means stockDirectShowPath must end with a separator,
						// while the other lists use Path.Combine.
						String axPath = DirectShowUtils.stockDirectShowPath + stockFilterFileNames_Server2016[i];
						LnLog(String.Format("Checking '{0}'...", axPath));
						if (!File.Exists( axPath ))
							DirectShowUtils.HandleMissingComponentException((int)Hresults.E_FAIL, "Could not find .ax file!", axPath);
					}
				}
				else
				{
					for (int i = 0; i < stockFilterFileNames.Length; i++)
					{
						String axPath = DirectShowUtils.stockDirectShowPath + stockFilterFileNames[i];
						LnLog(String.Format("Checking '{0}'...", axPath));
						if (!File.Exists( axPath ))
							DirectShowUtils.HandleMissingComponentException((int)Hresults.E_FAIL, "Could not find .ax file!", axPath);
					}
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

			LogLn("AVC2WMVConvertGraph::ValidateConvertGraphFilters done.");
		}

		protected override int GetNumberOfSeekingInterfaces()
		{
			// Video-only content gets 1 interface and audio with video gets 2. Any other content,
			// such as audio only, gets 0.
			switch(streamContent) 
			{
				case StreamContent.Video:      return 1;
				case StreamContent.AudioVideo: return 2;
			}
			return 0;
		}

		/// <summary>
		/// Passes false to the factory method, as the AVC-to-AVC graph does.
		/// </summary>
		protected virtual void TryConnectElecardVideoScalerToVideoEncoder()
		{
			pDShowFactory.TryConnectElecardVideoScalerToVideoEncoder(false);
		}

		protected override void Dispose( bool disposing )
		{
			LnLog("AVC2WMVConvertGraph::Dispose...");

			// The base cleanup runs once, and repeat calls only reset the state to Disposed and
			// log.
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

			isDisposed = true;

			graphState = GraphState.Disposed;

			LogLn("AVC2WMVConvertGraph::Dispose done.");
		}

		#endregion
	}
}

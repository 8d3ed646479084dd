/*
 * Converts MP3 audio into MP4 through ToAVCConvertGraph. Validation runs the base check and then
 * requires each file in stockFilterFileNames under the stock DirectShow path. Encoder performance
 * is always Fast_Speed, and Dispose runs the base cleanup once before marking the graph Disposed.
 */
using System;
using System.IO;
using System.Windows.Forms;
using CaptureAndConvert.Utilities;
using DirectShowLib;

namespace CaptureAndConvert.Graphs
{
	public class MP3ToMP4ConvertGraph : ToAVCConvertGraph
	{
		public static string[]		stockFilterFileNames = new string[]
		{
			Constants.dShowRuntimeFileName,
			Constants.dShowRuntimeFileName2,
			Constants.dShowEditingFileName,
			Constants.mp3DMODecoderAXFileName,
			Constants.ASFSupportFileName
		};

		#region Private Data Members

		private bool				isDisposed			= false;

		#endregion

		#region Constructors

		public MP3ToMP4ConvertGraph( long[] splitPoints, bool[] enabledSegments,
			string sourceFilename, string targetPath ) : base( splitPoints, enabledSegments, sourceFilename, targetPath )
		{
		}

		public MP3ToMP4ConvertGraph()
		{
		}

		#endregion

		#region Overrides of ConvertGraph

		public override void ValidateConvertGraphFilters()
		{
			LnLog("MP3ToMP4ConvertGraph::ValidateConvertGraphFilters...");

			base.ValidateConvertGraphFilters();

			foreach(String fileName in stockFilterFileNames)
			{
				// The log shows only the bare file name. The checked path is stockDirectShowPath
				// joined by concatenation, so that path must end with a separator.
				LnLog(String.Format( "Checking '{0}'...", fileName ));
				String axPath = DirectShowUtils.stockDirectShowPath + fileName;
				if (!File.Exists( axPath ))
					DirectShowUtils.HandleMissingComponentException((int)Hresults.E_FAIL, "Could not find .ax file!", axPath );
			}

			LogLn("MP3ToMP4ConvertGraph::ValidateConvertGraphFilters done.");
		}

		protected override void GetEncoderPerformance()
		{
			// The base choice is never consulted, so every conversion uses Fast_Speed.
			avcEncoderPerformance = H264EncoderPerformance.Fast_Speed;
		}

		protected override void Dispose( bool disposing )
		{
			LnLog("MP3ToMP4ConvertGraph::Dispose...");

			// Repeat calls skip the base cleanup but still log and set the Disposed state.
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

			LogLn("MP3ToMP4ConvertGraph::Dispose done.");
		}

		#endregion
	}
}

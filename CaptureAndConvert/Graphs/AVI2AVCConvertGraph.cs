/*
 * Converts AVI sources to AVC output on top of ToAVCConvertGraph. The split-point constructor
 * records divx6 as the video decoder in use, and BuildFilterGraph hands the whole build to
 * ConnectFilters. Dispose runs the base cleanup once and marks the graph Disposed.
 */
using System;
using System.Windows.Forms;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	public class AVI2AVCConvertGraph : ToAVCConvertGraph
	{
		public static string[]		stockFilterFileNames = new string[] {
											Constants.mp3DecoderAXFileName
											};
		public static string[]		stockFilterFileNames2 = new string[] {
											Constants.mp3DMODecoderAXFileName};
		public static string[]		filterFileNames = {
											Constants.elecardMpegVideoDecoderV34FileName
											};

		private bool isDisposed			= false;

		#region Constructors

		/// <summary>
		/// A failure while setting the decoder disposes the graph and rethrows.
		/// </summary>
		public AVI2AVCConvertGraph( bool useFrames, long[] splitPoints, bool[] enabledSegments,
			string sourceFilename, string targetPath) : base( splitPoints, enabledSegments, sourceFilename, targetPath )
		{
			try
			{
				videoDecoderInUse = VideoDecoder.divx6;
			}
			catch (Exception ex)
			{
				this.Dispose();
				throw ex;
			}
		}

		/// <summary>
		/// The parameterless constructor leaves videoDecoderInUse at its default value.
		/// </summary>
		public AVI2AVCConvertGraph() : base()
		{
		}

		#endregion

		#region Private Data Members

		protected VideoDecoder	videoDecoderInUse;

		#endregion
  
		#region Overrides of ConvertGraph

		protected override void BuildFilterGraph()
		{
			LnLog("BuildFilterGraph...");

			ConnectFilters();
			
			LogLn("BuildFilterGraph done.");
		}

		protected override void Dispose( bool disposing )
		{
			LnLog("AVI2AVCConvertGraph::Dispose...");

			// Later calls skip the base cleanup but still set the Disposed state.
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

			LogLn("AVI2AVCConvertGraph::Dispose done.");
		}

		#endregion
	}
}

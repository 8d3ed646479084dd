/*
 * A playback graph that adds nothing to its base class beyond ignoring index-file requests and
 * guarding its own disposal.
 */
using System.Windows.Forms;

namespace CaptureAndConvert.VelreZa
{
	/// <summary>
	/// Summary for AVIPlaybackGraph
	/// </summary>
	public class AVIPlaybackGraph : CaptureAndConvert.VelreZa.PlaybackGraph
	{
		public AVIPlaybackGraph()
		{
			isDisposed = false;
		}

		public override void UseIndexFile(bool enableIndex)
		{
		}

		protected override void Dispose(bool disposing)
		{
			LnLog("AVIPlaybackGraph::Dispose...");
			// The flag makes base disposal run only once; repeated calls still set the state to
			// Disposed and log.
			if (!isDisposed)
			{
				try
				{
				}
				finally
				{
					base.Dispose(disposing);
				}
			}
			isDisposed = true;
			graphState = 	CaptureAndConvert.Graphs.GraphState.Disposed;
			LogLn("AVIPlaybackGraph::Dispose done.");
		}

		private bool isDisposed;
	}
}

/*
 * Wraps a capture device in a graph whose build step only adds an AVI video encoder filter. It
 * keeps the usual Init-to-Built state checks and disposes the base once.
 */
using System.Windows.Forms;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	/// <summary>
	/// This filter graph allows transforming clips into AVI format.
	/// </summary>
	public class VideoEncoderGraph : CaptureGraph
	{
        private bool isDisposed = false;

		#region Constructor / Destructors

		/// <summary>
		/// Passes TunerInput.Unknown to the base; the finally block destroys the graph if the try
		/// block throws.
		/// </summary>
		public VideoEncoderGraph(CaptureDevice device)
			: base(device, TunerInput.Unknown)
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
		#endregion 

		/// <summary>
		/// Build must start in Init. The state moves to Building before AddAVIVideoEncoder and to
		/// Built after it returns.
		/// </summary>
		public override void Build()
		{
			if(graphState != GraphState.Init)
			{
				HandleRecorderException(Constants.E_FAIL, Messages.InvalidBuildState);					
			}
			graphState = GraphState.Building;

			pDShowFactory.AddAVIVideoEncoder();

			graphState = GraphState.Built;
		}

		#region IDispose members

		/// <summary>
		/// base.Dispose runs only on the first call, but each call leaves the state Disposed.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
            LnLog("VideoEncoderGraph::Dispose...");
            if (!this.isDisposed)
			{
				try
				{
					// no managed resources to free yet
				}
				finally
				{
                    // base class will take care of disposing
					base.Dispose(disposing);
				}
			}

			this.isDisposed = true;
			graphState = GraphState.Disposed;

            LogLn("VideoEncoderGraph::Dispose done.");
		}

		#endregion // IDispose members
    }
}

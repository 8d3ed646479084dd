/*
 * Plays back DVR-MS recordings, leaving building, starting, seeking and cleanup to PlaybackGraph.
 * It turns index-file handling into a no-op and wraps the base disposal in its own once-only
 * guard.
 */
using System.Diagnostics.CodeAnalysis;
using CaptureAndConvert.Utilities;
using CaptureAndConvert.Graphs;
using System.Reflection.Emit;
using System.Runtime.InteropServices;
using Microsoft.VisualC;

namespace CaptureAndConvert.VelreZa
{
    /// <summary>
    /// For playback of DVR-MS recordings.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1001:TypesThatOwnDisposableFieldsShouldBeDisposable")]
    public class DVRMSPlaybackGraph : PlaybackGraph
    {
        // ==========================================================

        #region Constructors

        // ==========================================================

        /// <summary>
        /// default ctor
        /// </summary>
        public DVRMSPlaybackGraph()
        {
            // ok becomes true only once every step of the try block has finished.
            bool ok = false;
            try
            {
                this.isDisposed = false;

                ok = true;
            }
            finally
            {
                // The finally block runs Dispose only when an exception left ok false.
                if (ok == false)
                {
                    // construction was not successfull, perform any cleanup here
                    this.Dispose();
                }
            }
        }

        #endregion Constructors


        // ==========================================================

        #region Methods

        // ==========================================================

        /// <summary>
        /// Apply index
        /// </summary>
        /// <param name="enableIndex">whether to enable index</param>
        public override void UseIndexFile(bool enableIndex)
        {
        }


        /// <summary>
        /// Unlike the base version, this override never changes IsIndexDone when UseIndexFile is
        /// called.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031")]
        [SuppressMessage("Microsoft.Usage", "CA1806")]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            this.LnLog("DVRMSPlaybackGraph::Dispose...");

            // This class keeps its own isDisposed flag, apart from the base class's private one,
            // so base.Dispose runs at most once through this override.
            if (!isDisposed)
            {
                try
                {
                }
                finally
                {
                    // Placing the call in finally means base cleanup still runs if the derived
                    // part throws.
                    base.Dispose(disposing);
                }
            }
            this.isDisposed = true;

            // The state is set to Disposed even on repeated calls.
            this.graphState = GraphState.Disposed;

            this.LogLn("DVRMSPlaybackGraph::Dispose done.");
        }

        #endregion Methods


        // ==========================================================

        #region Fields

        // ==========================================================

        private bool isDisposed;

        #endregion Fields
    }

}

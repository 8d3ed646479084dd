#region Using directives

using System;
using System.Windows.Forms;
using DirectShowLib;
using ElvaRia.ElvaRiaLib;

#endregion

namespace ElvaRia.VelreZa
{
    /// <summary>
    /// provide methods and properties that for playing back ts mpeg files
    /// </summary>
    public class TSMpeg2PlaybackGraph2 : PlaybackGraph
    {
        /// <summary>
        /// Guards against running the base disposal twice.
        /// </summary>
        private bool isDisposed;

        /// <summary>
        /// pre: none
        /// post: a new object is created 
        /// </summary>
        public TSMpeg2PlaybackGraph2() 
        {

            bool success = false;
            try
            {
                isDisposed = false;

                success = true; 
            }
            finally
            {
                // The body cannot throw today, so this cleanup runs only if a step that can fail
                // is added above.
                if (!success) Dispose(); 
            }
        }

        #region Abstract methods implementations

        /// <summary>
        /// Left empty, so a request to use an index file has no effect for this graph.
        /// </summary>
        public override void UseIndexFile(bool enableIndex)
        {
        }

        #endregion

        #region IDisposable Member

        protected override void Dispose(bool disposing)
        {
            LnLog("TSMpeg2PlaybackGraph2::Dispose...");
            // Repeated calls skip the base disposal but still log and set the Disposed state.
            if (!isDisposed)
            {
                try
                {
                    //nothing needs to be done here
                }
                finally
                {
                    // In a finally block so the base always runs, even if cleanup added in the try
                    // throws.
                    base.Dispose(disposing);
                }
            }
            isDisposed = true;
            // Set on every call, so the graph reports Disposed after any Dispose.
            graphState = CVEditPlayerGraphState.Disposed;
            LogLn("TSMpeg2PlaybackGraph2::Dispose done.");
        }
        #endregion
    }
}

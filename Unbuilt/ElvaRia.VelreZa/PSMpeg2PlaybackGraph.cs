#region Using directives

using System;
using System.Windows.Forms;
using DirectShowLib;
using ElvaRia.ElvaRiaLib;

#endregion

namespace ElvaRia.VelreZa
{
    /// <summary>
    /// provide methods and properties that for playing back ps mpeg files
    /// </summary>
    public class PSMpeg2PlaybackGraph : PlaybackGraph
    {
        private bool isDisposed;
        /// <summary>
        /// Set but never read in this class.
        /// </summary>
        private bool exitTSIndex; 

        /// <summary>
        /// pre: none
        /// post: a new object is created 
        /// </summary>
        public PSMpeg2PlaybackGraph() 
        {

            bool success = false;
            try
            {
                isDisposed = false;
                exitTSIndex = false;

                success = true;
            }
            finally
            {
                // The body cannot throw today, so this cleanup runs only if a step that can fail
                // is added above.
                if (!success) Dispose(); 
            }
        }

        #region IDisposable Member

        protected override void Dispose(bool disposing)
        {
            LnLog("PSMpeg2PlaybackGraph::Dispose...");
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
            LogLn("PSMpeg2PlaybackGraph::Dispose done.");
        }
        #endregion
    }
}

#region Using directives

using System;
using System.Windows.Forms;
using DirectShowLib;
using ElvaRia.ElvaRiaLib;

#endregion

namespace ElvaRia.VelreZa
{
    /// <summary>
    /// Provides methods and properties that for playing back wtv files
    /// </summary>
    public class WtvPlaybackGraph : PlaybackGraph
    {
        /// <summary>
        /// Set but never read in this class.
        /// </summary>
        private bool isDisposed; 
        private bool isAC3DecoderInUse; 

        /// <summary>
        /// pre: none
        /// post: a new object is created 
        /// </summary>
        public WtvPlaybackGraph()
        {
            bool success = false;
            try
            {
                isDisposed = false;
                isAC3DecoderInUse = false; 

                success = true;
            }
            finally
            {
                // The body cannot throw today, so this cleanup runs only if a step that can fail
                // is added above.
                if (!success) Dispose(); 
            }
        }

        #region Methods for building the playback graph

        public override void UseIndexFile(bool enableIndex)
        {
        }

        protected override void AddDemuxer()
        {
            //no need to add demuxer since MSFT source filter has 
            //already done that. 
        }

        #endregion

        #region IDisposable implementation

        /// <summary>
        /// Overrides the base disposal; the base is called once, guarded by isDisposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            LnLog("WtvPlaybackGraph::Dispose...");
            // Repeated calls skip the base disposal but still log and set the Disposed state.
            if (!isDisposed)
            {
                try
                {
                    //nothing needs to be done here
                }
                finally
                {
                    // In a finally block so the base always releases its resources, even if
                    // cleanup added in the try throws.
                    base.Dispose(disposing);
                }
            }
            isDisposed = true;
            // Set on every call, so the graph reports Disposed after any Dispose, first or
            // repeated.
            graphState = CVEditPlayerGraphState.Disposed;
            LogLn("WtvPlaybackGraph::Dispose done.");
        }
        #endregion

    }
}

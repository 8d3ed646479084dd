using System.Reflection.Emit;
using System.Runtime.InteropServices;
using Microsoft.VisualC;
using CaptureAndConvert.Utilities;
using CaptureAndConvert.Graphs;
using System.Diagnostics.CodeAnalysis;

namespace CaptureAndConvert.VelreZa
{
    #region WTVPlaybackGraph

    /// <summary>
    /// For playback of WTV recordings.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1001:TypesThatOwnDisposableFieldsShouldBeDisposable")]
    public class WTVPlaybackGraph : PlaybackGraph
    {
        // ==========================================================

        #region Constructors

        // ==========================================================

        /// <summary>
        /// Constructs the graph.
        /// </summary>
        public WTVPlaybackGraph()
        {
            bool ok = false;
            try
            {
                // A video stream is assumed until something clears this flag.
                this.hasVideoStream = true;
                this.isDisposed = false;

                ok = true;
            }
            finally
            {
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
        /// Query if is can play stream in multiple playback rate.
        /// </summary>
        protected void IsMultiplePlaybackRateSupported()
        {
        }

        /// <summary>
        /// Callback function to copy PCMaudio samples from the SampleGrabber
        /// </summary>
        /// <param name="pBuffer">array of raw audio samples</param>
        /// <param name="BufferLen">number of bytes in the array</param>
        unsafe public void SampleGrabberCallBack(
            byte* pBuffer,
            int BufferLen)
        {
            this.LnLog("SampleGrabberCallBack...");

            // A null buffer is skipped. Otherwise BufferLen bytes are appended one at a time, so
            // the shared buffer keeps growing until something clears it.
            if (pBuffer != null)
            {
                int i;

                this.Log(string.Format("BufferLen: {0}", BufferLen.ToString()));
                for (i = 0; i < BufferLen; ++i)
                {
                    rawPCMAudioBuffer.Add(pBuffer[i]);                        
                }
            }            
        }

        /// <summary>
        /// Seeks to the given position
        /// </summary>
        public override long CurrentPositionRef
        {
            set
            {
                this.SeekTo(value);
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1031")]
        [SuppressMessage("Microsoft.Usage", "CA1806")]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            this.LnLog("WTVPlaybackGraph::Dispose...");

            if (!isDisposed)
            {
                try
                {
                    // The handle is freed only if it was allocated, so disposing without one
                    // having been allocated does not throw.
                    if (gch.IsAllocated)
                    {
                        // Free the GCHandle.
                        gch.Free();
                    }
                }
                finally
                {
                    base.Dispose(disposing);
                }
            }
            this.isDisposed = true;

            this.graphState = GraphState.Disposed;

            this.LogLn("WTVPlaybackGraph::Dispose done.");
        }

        #endregion Methods


        // ==========================================================

        #region Fields

        // ==========================================================

        private bool isDisposed;

        /// <summary>
        /// video encoding type
        /// </summary>
        protected VideoEncodingType videoEncodingType;


        /// <summary>
        /// Whether it has video stream
        /// </summary>
        protected bool hasVideoStream;


        // Create a garbage collector handle for this object so that stream updates from 
        // the video decoder continue going to this object even if garbage collector
        // runs.
        protected GCHandle gch;

        #endregion Fields
    }

    #endregion WTVPlaybackGraph
}

/*
 * Playback graph that keeps the file format it is given and overrides the index-file, decoder and
 * demuxer steps with empty bodies. Its Dispose releases base resources once, then marks the graph
 * Disposed.
 */
#region Using directives

using System;
using System.Windows.Forms;
using DirectShowLib;
using ElvaRia.ElvaRiaLib;

#endregion

namespace ElvaRia.VelreZa
{
    /// <summary> 
    /// Intellectual source filter
    /// </summary>
    public class IntelligentPlaybackGraph : PlaybackGraph
    {
        private bool isDisposed;
        private FileFormat fileFormat;

        /// <summary>
        /// pre: none
        /// post: a new object is created 
        /// </summary>
        public IntelligentPlaybackGraph(FileFormat fileFormat )
        {
            // The flag stays false if the try block throws, so the finally block then calls
            // Dispose to release what the base already holds.
            bool success = false; 
            try
            {
                isDisposed = false;
                this.fileFormat = fileFormat;

                success = true; 
            }
            finally 
            {
                if (!success) Dispose(); 
            }
        }

        #region Methods for building the playback graph

        /// <summary>
        /// Not applicable for intelligent source filter 
        /// </summary>
        /// <param name="enableIndex"></param>
        public override void UseIndexFile(bool enableIndex)
        {
            //Not applicable
        }

        /// <summary>
        /// This empty override adds no video decoder, and the two below likewise add no audio
        /// decoder and no demuxer for this graph.
        /// </summary>
        protected override void AddVideoDecoder()
        {
        }

        protected override void AddAudioDecoder()
        {
        }

        protected override void AddDemuxer()
        {
        }

        #endregion

        #region IDisposable implementation

        protected override void Dispose(bool disposing)
        {
            LnLog("IntelligentPlaybackGraph::Dispose..."); 
            if (!isDisposed)
            {
                try
                {
                    //nothing needs to be done here
                }
                finally
                {
                    base.Dispose(disposing);
                }
            }
            // This flag is set outside the guard, so a repeated Dispose call skips base.Dispose
            // yet still logs and leaves the state Disposed.
            isDisposed = true;
            graphState = CVEditPlayerGraphState.Disposed;
            LogLn("IntelligentPlaybackGraph::Dispose done.");
        }
        #endregion
    }
}

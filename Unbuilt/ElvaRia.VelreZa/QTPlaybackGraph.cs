/*
 * Playback graph whose index-file, decoder and demuxer steps are all empty overrides, so it adds
 * no filters of its own. Its disposal is logged with Log.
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
    /// Quick Time Source filter
    /// </summary>
    public class QTPlaybackGraph : PlaybackGraph
    {
        private bool isDisposed; 

        /// <summary>
        /// pre: none
        /// post: a new object is created 
        /// </summary>
        public QTPlaybackGraph()
        {
            // If the try block throws, success stays false and the finally block calls Dispose
            // before the exception leaves the constructor.
            bool success = false;
            try
            {
                isDisposed = false;

                success = true;
            }
            finally
            {
                if (!success) Dispose();
            }
        }

        #region Methods for building the playback graph

        /// <summary>
        /// Not applicable for QT graph 
        /// </summary>
        /// <param name="enableIndex"></param>
        public override void UseIndexFile(bool enableIndex)
        {
            //Not applicable
        }

        /// <summary>
        /// Because these bodies are empty, this class adds no video decoder, no audio decoder and
        /// no demuxer.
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
            Log("Start to dispose QTPlaybackGraph"); 
            // base.Dispose runs only on the first call, while the flag and the Disposed state are
            // set after the guard on every call.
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
            isDisposed = true;
            graphState = CVEditPlayerGraphState.Disposed;
            Log("QTPlaybackGraph is disposed"); 
        }
        #endregion

    }
}

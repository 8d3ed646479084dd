/*
 * Holds the current video object layer, exposed read-only through VideoObject, along with an
 * MPEG-4 flag; Close resets both, and disposal always ends in Close, whether through Dispose() or
 * the finalizer.
 */
using System;

namespace CALVEMEX
{
    sealed class MFVideoReader : IVideoReader, IDisposable
    {
        #region Fields

        VideoObjectLayer _videoObject;
        bool _isMpeg4;

        #endregion // Fields

        #region Construction

        public MFVideoReader() { }

        /// <summary>
        /// IDisposable pattern
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
        {
            // Both branches call Close, so explicit disposal and finalization clear the same
            // state.
            if (disposing)
            {
                // free managed resources
                this.Close();
            }
            else
            {
                this.Close();
            }
        }

        /// <summary>
        /// IDisposable pattern
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            // Close has already run here, so suppressing finalization keeps the finalizer from
            // calling it a second time.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Destructor.
        /// </summary>
        ~MFVideoReader() { Dispose(false); }

        #endregion // Construction

        #region IVideoReader Members

        public VideoObjectLayer VideoObject
        {
            get { return _videoObject; }
        }

        public void Close()
        {
            // After Close or disposal, VideoObject returns the type's default value.
            _videoObject = default(VideoObjectLayer);
            _isMpeg4 = false;
        }

        #endregion
    }
}

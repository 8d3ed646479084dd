#region Using directives

using System.Windows.Forms;
using DirectShowLib;
using ElvaRia.ElvaRiaLib;

#endregion

namespace ElvaRia.VelreZa
{
    /// <summary>
    /// provide methods and properties that for playing back ts h264 files
    /// </summary>
    public class TSH264PlaybackGraph : PlaybackGraph
    {
        #region Member variables

        /// <summary>
        /// Null until assigned; this class holds no other reference to a filter.
        /// </summary>
        private IBaseFilter pLatmDemuxer = null;

        private bool isDisposed;
        /// <summary>
        /// Set but never read in this class.
        /// </summary>
        private bool exitTSIndex;

        #endregion

        /// <summary>
        /// pre: none
        /// post: a new object is created 
        /// </summary>
        public TSH264PlaybackGraph()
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
    }
}

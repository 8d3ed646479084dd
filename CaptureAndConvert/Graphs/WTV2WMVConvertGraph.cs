using System;
using System.Runtime.InteropServices;

using CaptureAndConvert.Utilities;
using DirectShowLib;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// The WTV2WMVConvertGraph class, built from ConvertGraph, converts a WTV to WMV file.
    /// </summary>
    public class WTV2WMVConvertGraph : AVI2WMVConvertGraph
    {
        #region Static readonly attributes
        /// <summary>
        /// Stock filter files expected for WTV to WMV conversion on ordinary systems.
        /// </summary>
        public static string[] stockFilterFileNames = {
                                                Constants.sbeDLLFileName,
                                                Constants.dShowRuntimeFileName,
                                                Constants.dShowRuntimeFileName2,
	                                            Constants.dShowEditingFileName
                                            };
        /// <summary>
        /// Longer list for Server 2016, which adds the MPEG-2 demultiplexer and the splitter files
        /// to the stock set.
        /// </summary>
        public static string[] stockFilterFileNames_Server2016 = {
                                                Constants.sbeDLLFileName,
                                                Constants.dShowRuntimeFileName,
                                                Constants.dShowRuntimeFileName2,
	                                            Constants.dShowEditingFileName,
	                                            Constants.mpeg2DemuxerAXFileName,
	                                            Constants.officialTISplitterFileName
                                            };
        /// <summary>
        /// Filter names matched one to one, by index, with NeededFilterCategories, so both arrays
        /// must keep the same length and order.
        /// </summary>
        public static string[] NeededFilterNames = {
			Constants.mpeg2Demuxer,
			Constants.microsoftDTVDVDVideoDecoder,
			Constants.microsoftDTVDVDAudioDecoder,
			"CyberlinkDTSDecoder"
        };

		/// <summary>
		/// One category per entry in NeededFilterNames; all four are looked up among the DirectShow
		/// filters.
		/// </summary>
		public static Guid[] NeededFilterCategories = {
			FilterCategory.DirectShowFilters,
			FilterCategory.DirectShowFilters,
			FilterCategory.DirectShowFilters,
			FilterCategory.DirectShowFilters
		};
        #endregion

        #region private members
        private bool isDisposed;
        #endregion

        #region Public methods

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="splitPoints">Array of long that are the split points in 100-nanosecond units.</param>
        /// <param name="enabledSegments">Array of bool that indicate which segments are enabled/disabled.</param>
        /// <param name="sourceFilename">string, the source file name.</param>
        /// <param name="targetPath">string, the target WMV file name.</param>
        public WTV2WMVConvertGraph(long[] splitPoints, bool[] enabledSegments, string sourceFilename, string targetPath)
            : base(false, splitPoints, enabledSegments, sourceFilename, targetPath)
        {
            isDisposed = false;
        }
        public WTV2WMVConvertGraph()
        {
            isDisposed = false;
        }

        /// <summary>
        /// Overrides GetNumberOfSeekingInterfaces to return 1 for Video-only and 2 for AudioVideo.
        /// </summary>
        /// <returns>int, either 0, 1, or 2.</returns>
        protected override int GetNumberOfSeekingInterfaces()
        {
            int rv = 0;
            // Audio-only and any other content fall to the default and give 0 seeking interfaces.
            switch (streamContent)
            {
                case StreamContent.Video:
                    {
                        rv = 1;
                        break;
                    }
                case StreamContent.AudioVideo:
                    {
                        rv = 2;
                        break;
                    }
                default:
                    break;
            }
            return rv;
        }

        #endregion

        #region Protected and internally used methods

        protected override void Dispose(bool disposing)
        {
            LnLog("WTV2WMVConvertGraph::Dispose...");

            // The base class is disposed only once however often Dispose is called.
            if (!isDisposed)
            {
                try
                {
                }
                finally
                {
                    base.Dispose(disposing);
                }
            }
            isDisposed = true;
            graphState = GraphState.Disposed;
            LogLn("WTV2WMVConvertGraph::Dispose done.");
        }
        #endregion
    }//END public class WTV2WMVConvertGraph : AVI2WMVConvertGraph
}//END namespace CaptureAndConvert.Graphs

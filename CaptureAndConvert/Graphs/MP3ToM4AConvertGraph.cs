using System;
using System.Runtime.InteropServices;
using System.IO;
using util = CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    public partial class MP3ToM4AConvertGraph : ToAVCConvertGraph
    {
        /// <summary>
        /// Components added for MP3 input on top of the base MP4 checks; names are appended
        /// directly to the stock path.
        /// </summary>
        public static string[] stockFilterFileNames = 
        {
            Constants.dShowRuntimeFileName, 
            Constants.dShowRuntimeFileName2, 
            Constants.dShowEditingFileName,
            Constants.mp3DMODecoderAXFileName,
            Constants.ASFSupportFileName
        };

        private bool isDisposed = false;

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="splitPoints">An array of time points, in units of 100 ns assuming order
        /// by increasing value and no duplicates.  May be null if no "edits" are requested.  Otherwise,
        /// used for segmentation both because it marks boundaries for separate conversions and also
        /// needed because overlays are reset at these points.</param>
        /// <param name="sourceFilename">Input filename</param>
        /// <param name="targetPath">Output path: This could be a filename, if not given then it means 
        /// that the source file extension will be changed to ".mp4", or alternately it could just
        /// be a the output path (i.e., directories only, ex: "C:\Converted".</param>
        /// <remarks>If segmentation points are given must be for 
        /// followed.  The following holds for the various elements of the arrays: there are the same
        /// number of elements in the arrays.  In the split points array, these should be in ascending
        /// order, and the [i+1]-st element of splitPoints must be > the [i] element.  This is checked
        /// in CheckSegmentationParamsOK and will lead to ArgumentExceptions.  If, say, the [i] element
        /// == the [i+1] element, then the system will overwrite the i-th element with 0.  enabledSeg[i]
        /// indicates whether the i-th segment is "enabled", i.e., convert it. 
        /// </remarks>
        public MP3ToM4AConvertGraph(long[] splitPoints, bool[] enabledSegments, string sourceFilename, string targetPath)
            : base(splitPoints, enabledSegments, sourceFilename, targetPath)
        {
        }

        /// <summary>
        /// constructor
        /// </summary>
        public MP3ToM4AConvertGraph()
        {
        }

        /// <summary>
        /// Validate filter graph filters
        /// </summary>
        public override void ValidateConvertGraphFilters()
        {
            LnLog("MP3ToM4AConvertGraph::ValidateConvertGraphFilters...");

            // validate core filters first...
            base.ValidateConvertGraphFilters();

            foreach (string s in stockFilterFileNames)
            {
                LnLog(String.Format("Checking '{0}'...", s));
                string str = util.DirectShowUtils.stockDirectShowPath + s;
                if (!File.Exists(str))
                {
                    util.DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL, "Could not find .ax file!", str);
                }
            }

            LogLn("MP3ToM4AConvertGraph::ValidateConvertGraphFilters done.");
        }

        #region IDisposable Members

        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            LnLog("MP3ToM4AConvertGraph::Dispose...");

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
            this.graphState = GraphState.Disposed;

            LogLn("MP3ToM4AConvertGraph::Dispose done.");
        }

        #endregion
    }
}

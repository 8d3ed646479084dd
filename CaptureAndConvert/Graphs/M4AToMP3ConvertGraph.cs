using System;
using System.Runtime.InteropServices;
using System.IO;
using util = CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    public partial class M4AToMP3ConvertGraph : ToMP3ConvertGraph
    {
        public static string[] stockFilterFileNames =
        {
            Constants.microsoftDTVDVDAudioDecoderAXFileName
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
        /// that the source file extension will be changed to ".mp3", or alternately it could just
        /// be a the output path (i.e., directories only, ex: "C:\Converted".</param>
        /// <remarks>If segmentation points are given must be for 
        /// followed.  The following holds for the various elements of the arrays: there are the same
        /// number of elements in the arrays.  In the split points array, these should be in ascending
        /// order, and the [i+1]-st element of splitPoints must be > the [i] element.  This is checked
        /// in CheckSegmentationParamsOK and will lead to ArgumentExceptions.  If, say, the [i] element
        /// == the [i+1] element, then the system will overwrite the i-th element with 0.  enabledSeg[i]
        /// indicates whether the i-th segment is "enabled", i.e., convert it. 
        /// </remarks>
        public M4AToMP3ConvertGraph(long[] splitPoints, bool[] enabledSegments, string sourceFilename, string targetPath)
            : base(splitPoints, enabledSegments, sourceFilename, targetPath)
        {
        }

        /// <summary>
        /// constructor
        /// </summary>
        public M4AToMP3ConvertGraph()
        {
        }

        /// <summary>
        /// Validate filter graph filters
        /// </summary>
        public override void ValidateConvertGraphFilters()
        {
            LnLog("M4AToMP3ConvertGraph::ValidateConvertGraphFilters...");

            // validate core filters first...
            base.ValidateConvertGraphFilters();

            // The DTV-DVD audio decoder is not required on Windows Server 2016, so it is checked
            // only on other systems.
            if (!util.DirectShowUtils.osDetector.IsWindowsServer2016)
            {
                foreach (string s in stockFilterFileNames)
                {
                    LnLog(String.Format("Checking '{0}'...", s));
                    // The name is appended directly to the stock path, so that path must end with
                    // a separator.
                    string str = util.DirectShowUtils.stockDirectShowPath + s;
                    if (!File.Exists(str))
                    {
                        util.DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL, "Could not find .ax file!", str);
                    }
                }
            }

            LogLn("M4AToMP3ConvertGraph::ValidateConvertGraphFilters done.");
        }

        #region IDisposable Members

        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            LnLog("M4AToMP3ConvertGraph::Dispose...");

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

            LogLn("M4AToMP3ConvertGraph::Dispose done.");
        }

        #endregion
    }
}

using System;
using System.IO;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// The WTV2M4AConvertGraph class, built from ConvertGraph, converts a WTV to M4A file.
    /// </summary>
    public partial class WTV2M4AConvertGraph : ToAVCConvertGraph
    {
        #region Static readonly attributes
        /// <summary>
        /// Each name is appended to the stock DirectShow path and must exist as a file before the
        /// graph is built; a missing one is reported as a missing component with E_FAIL.
        /// </summary>
        public static string[] stockFilterFileNames = {
                                                Constants.sbeDLLFileName,
                                                Constants.dShowRuntimeFileName,
                                                Constants.dShowRuntimeFileName2,
	                                            Constants.dShowEditingFileName
                                            };
        #endregion

        #region protected members
        protected AudioEncodingType aet;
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
        /// <param name="sourceFilename">string, the source WTV/DVR-MS file name.</param>
        /// <param name="targetPath">string, the target M4A file name.</param>
        public WTV2M4AConvertGraph(long[] splitPoints, bool[] enabledSegments, string sourceFilename, string targetPath)
            : base(splitPoints, enabledSegments, sourceFilename, targetPath)
        {
        }

        /// <summary>
        /// Parameterless constructor leaves split points, segments, source and target to the base
        /// class defaults.
        /// </summary>
        public WTV2M4AConvertGraph()
        {
        }

        /// <summary>
        /// Validates all the necessary filters for WTV2M4AConvertGraph.
        /// </summary>
        public override void ValidateConvertGraphFilters()
        {
            // The base class checks its own filters first, so a failure there is reported before
            // any of this list is looked at.
            LnLog("WTV2M4AConvertGraph::ValidateConvertGraphFilters...");
            base.ValidateConvertGraphFilters();

            string pStockFilterPath;
            for (int i = 0; i < stockFilterFileNames.Length; i++)
            {
                pStockFilterPath = stockFilterFileNames[i];
                LnLog(String.Format("Checking '{0}'...", pStockFilterPath));
                // Plain concatenation rather than Path.Combine, so the stock path is expected to
                // end with a separator.
                pStockFilterPath = DirectShowUtils.stockDirectShowPath + pStockFilterPath;
                if (!File.Exists(pStockFilterPath))
                {
                    DirectShowUtils.HandleMissingComponentException((int)Constants.HRESULTCode.E_FAIL, "Could not find .ax file!", pStockFilterPath);
                }
            }

            LogLn("WTV2M4AConvertGraph::ValidateConvertGraphFilters done.");
        }
        #endregion

        #region Protected and internally used methods

        protected override void BuildFilterGraph()
        {
            LnLog("WTV2M4AConvertGraph::BuildFilterGraph...");

            // WTV sources need Vista or later; on older systems the conversion is refused with
            // E_NOTIMPL before any graph work starts.
            if (DirectShowUtils.osDetector.IsVersionEarlierThanVista)
            {
                HandleRecorderException((int)Constants.HRESULTCode.E_NOTIMPL, "WTV files are not supported on an Operating System earlier than Windows Vista.");
            }

            //Setup the source file.
            //Call Super class' method.
            ConnectPreRunGraph(sourceFilename[0]);

            // The pre-run must finish before the M4A chain is added, since a stop request during
            // it is checked right after.
            StartPreRun();

            // A stop requested during the pre-run marks the graph as aborting and skips building
            // the rest of the graph.
            if (isStopping)
            {
                graphState = GraphState.Aborting;
                Log("Aborting conversion...");
            }
            else
            {
                BuildWTVToM4AGraph();

                LogLn("BuildFilterGraph done.");
            }//END else of if(isStopping)
        }

        protected override void Dispose(bool disposing)
        {
            LnLog("WTV2M4AConvertGraph::Dispose...");

            // The flag makes repeated Dispose calls pass through to the base class only once.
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
            // State is set to Disposed on every call, even when the base class was already
            // disposed.
            isDisposed = true;
            graphState = GraphState.Disposed;
            LogLn("WTV2M4AConvertGraph::Dispose done.");
        }
        #endregion
    }//END public class WTV2M4AConvertGraph : ToAVCConvertGraph
}//END namespace CaptureAndConvert.Graphs

using System;
using System.IO;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// The WTV2MP3ConvertGraph class, built from ConvertGraph, converts a WTV to MP3 file.
    /// </summary>
    public partial class WTV2MP3ConvertGraph : ToMP3ConvertGraph
    {
        #region Static readonly attributes
        /// <summary>
        /// Each name is appended to the stock DirectShow path and must exist as a file, otherwise a
        /// missing component is reported with E_FAIL.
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
        /// <param name="sourceFilename">string, the source file name.</param>
        /// <param name="targetPath">string, the target MP3 file name.</param>
        public WTV2MP3ConvertGraph(long[] splitPoints, bool[] enabledSegments, string sourceFilename, string targetPath)
            : base(splitPoints, enabledSegments, sourceFilename, targetPath)
        {
        }

        /// <summary>
        /// Parameterless constructor leaves split points, segments, source and target to the base
        /// class defaults.
        /// </summary>
        public WTV2MP3ConvertGraph()
        {
        }

        /// <summary>
        /// Validates all the necessary filters for WTV2MP3ConvertGraph.
        /// </summary>
        public override void ValidateConvertGraphFilters()
        {
            LnLog("WTV2MP3ConvertGraph::ValidateConvertGraphFilters...");
            // Base filters are checked first, so their failures are reported before this list is
            // checked.
            base.ValidateConvertGraphFilters();

            string pStockFilterPath;
            for (int i = 0; i < stockFilterFileNames.Length; i++)
            {
                pStockFilterPath = stockFilterFileNames[i];
                LnLog(String.Format("Checking '{0}'...", pStockFilterPath));
                // Plain concatenation, so the stock path is expected to end with a separator.
                pStockFilterPath = DirectShowUtils.stockDirectShowPath + pStockFilterPath;
                if (!File.Exists(pStockFilterPath))
                {
                    DirectShowUtils.HandleMissingComponentException((int)Constants.HRESULTCode.E_FAIL, "Could not find .ax file!", pStockFilterPath);
                }
            }

            LogLn("WTV2MP3ConvertGraph::ValidateConvertGraphFilters done.");
        }
        #endregion

        #region Protected and internally used methods

        protected override void BuildFilterGraph()
        {
            LnLog("WTV2MP3ConvertGraph::BuildFilterGraph...");

            // WTV sources need Vista or later; older systems are refused with E_NOTIMPL before any
            // graph is built.
            if (DirectShowUtils.osDetector.IsVersionEarlierThanVista)
            {
                HandleRecorderException((int)Constants.HRESULTCode.E_NOTIMPL, "WTV files are not supported on an Operating System earlier than Windows Vista.");
            }

            //Setup the source file.
            //Call Super class' method.
            ConnectPreRunGraph(sourceFilename[0]);

            // The pre-run runs before the MP3 chain is added, so a stop request raised during it
            // can still cancel the build.
            StartPreRun();

            // If stopping, the state becomes Aborting and the MP3 part of the graph is never
            // built.
            if (isStopping)
            {
                graphState = GraphState.Aborting;
                Log("Aborting conversion...");
            }
            else
            {
                BuildWTV2MP3Graph();

                LogLn("BuildFilterGraph done.");
            }//END else of if(isStopping)
        }

        protected override void Dispose(bool disposing)
        {
            LnLog("WTV2MP3ConvertGraph::Dispose...");

            // Only the first Dispose call reaches the base class; later calls just reset the state
            // and log.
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
            LogLn("WTV2MP3ConvertGraph::Dispose done.");
        }
        #endregion
    }//END public class WTV2MP3ConvertGraph : ToMP3ConvertGraph
}//END namespace CaptureAndConvert.Graphs

using System;
using System.IO;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// The WTVDVBSubtitle2SUBGraph class, built from ConvertGraph, converts WTV DVB Subtitle to SubViewer ".sub" format file.
    /// </summary>
    public class WTVDVBSubtitle2SUBGraph : ConvertGraph
    {
        #region Static readonly attributes
        /// <summary>
        /// Only the stream buffer engine DLL is needed from the stock path.
        /// </summary>
        public static string[] stockFilterFileNames = {
                                                Constants.sbeDLLFileName
                                            };
        /// <summary>
        /// The file dump and subtitle writer filters must both be found under the cv DirectShow
        /// path.
        /// </summary>
        public static string[] filterFileNames = {
			                                    Constants.CVFileDumpAXFileName,
			                                    Constants.cvSubtitleWriterAXFileName
                                            };
        #endregion

        #region private members
        private bool isDisposed;
        private bool isDVBSubtitle;
        #endregion

        #region Public methods

        /// <summary>
        /// Constructor for a convert graph from WTV DVB Subtitle to SubViewer ".sub" format file.
        /// </summary>
        /// <param name="sourceFilename"> The filename of the source data in full path, wtv file in this case.</param>
        /// <param name="targetPath"> The output data path, folder in full path.</param>
        public WTVDVBSubtitle2SUBGraph(string sourceFilename, string targetPath)
            : base(new long[] { }, new bool[] { false }, sourceFilename, targetPath)
        {
            isDisposed = false;
            isDVBSubtitle = false;
            // Output always uses the .sub extension when built through this constructor.
            targetFileExtension = Constants.FILE_EXTENSION_SUB;
        }

        /// <summary>
        /// This constructor leaves isDVBSubtitle and the extension at their defaults, so the .sub
        /// extension is not set here.
        /// </summary>
        public WTVDVBSubtitle2SUBGraph()
            : base()
        {
        }
        
		/// <summary>
		/// Validates all the necessary filters for WTVDVBSubtitle2SUBGraph.
		/// </summary>
		public override void ValidateConvertGraphFilters()
		{
			LnLog("WTVDVBSubtitle2SUBGraph::ValidateConvertGraphFilters...");
			// Make sure all the necessary filters are installed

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

			string pFilterPath;
			for (int i = 0; i < filterFileNames.Length; i++)
			{
				pFilterPath = filterFileNames[i];
				LnLog(String.Format("Checking '{0}'...", pFilterPath));
				pFilterPath = Path.Combine(DirectShowUtils.cvDirectShowPath, pFilterPath);
				if (!File.Exists(pFilterPath))
				{
					DirectShowUtils.HandleMissingComponentException((int)Constants.HRESULTCode.E_FAIL, "Could not find .ax file!", pFilterPath);
				}
			}

			LogLn("WTVDVBSubtitle2SUBGraph::ValidateConvertGraphFilters done.");
		}

        #endregion

        #region Protected and internally used methods

        protected override void Dispose(bool disposing)
        {
            LnLog("WTVDVBSubtitle2SUBGraph::Dispose...");

            // Only the first Dispose call reaches the base class; the state is set to Disposed on
            // every call.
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
            LogLn("WTVDVBSubtitle2SUBGraph::Dispose done.");
        }
        #endregion
    }//END public class WTVDVBSubtitle2SUBGraph : ConvertGraph
}//END namespace CaptureAndConvert.Graphs

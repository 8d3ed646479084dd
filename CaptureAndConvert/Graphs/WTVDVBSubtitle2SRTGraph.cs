/*
 * Builds a conversion graph that pulls DVB subtitles out of a recorded file into a SubRip file.
 * ValidateConvertGraphFilters first checks that the required filter files exist on disk.
 * AddFilters places a stream-buffer source for the first source file at the front of the graph and
 * a teletext decoder at the end. SetOutputVideoFile then picks the output file name and passes it
 * to the base graph, and Dispose tears the graph down once.
 */
using System;
using System.IO;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// The WTVDVBSubtitle2SRTGraph class, built from ConvertGraph, converts WTV DVB Subtitle to SubRip format(.srt) file.
    /// </summary>
    public class WTVDVBSubtitle2SRTGraph : ConvertGraph
    {
        #region Static readonly attributes
        /// <summary>
        /// Looked up in the stock DirectShow folder.
        /// </summary>
        public static string[] stockFilterFileNames = {
                                                Constants.sbeDLLFileName
                                            };
        /// <summary>
        /// Looked up in cvDirectShowPath rather than the stock folder.
        /// </summary>
        public static string[] filterFileNames = {
			                                    Constants.CVDVBTTeletextDecoderAXFileName
                                            };
        #endregion

        #region private members
        /// <summary>
        /// Lets repeated Dispose calls skip the base cleanup.
        /// </summary>
        private bool isDisposed;
        #endregion

        #region Public methods

        public  WTVDVBSubtitle2SRTGraph():base()
        {
		}

        /// <summary>
        /// Unlike the parameterless constructor, this one sets the output extension to SRT.
        /// </summary>
        public WTVDVBSubtitle2SRTGraph(long[] splitPoints, bool[] enabledSegments, string sourceFilename, string targetPath)
            : base(splitPoints, enabledSegments, sourceFilename, targetPath)
        {
            this.targetFileExtension = Constants.FILE_EXTENSION_SRT;
        }

		/// <summary>
		/// Validates all the necessary filters for WTVDVBSubtitle2SRTGraph.
		/// </summary>
		public override void ValidateConvertGraphFilters()
		{
			LnLog("WTVDVBSubtitle2SRTGraph::ValidateConvertGraphFilters...");
			// Make sure all the necessary filters are installed

			string pStockFilterPath;
			for (int i = 0; i < stockFilterFileNames.Length; i++)
			{
				pStockFilterPath = stockFilterFileNames[i];
				LnLog(String.Format("Checking '{0}'...", pStockFilterPath));
				// The folder and file name are joined by plain concatenation, so
				// stockDirectShowPath has to end with a path separator.
				pStockFilterPath = DirectShowUtils.stockDirectShowPath + pStockFilterPath;
				if (!File.Exists(pStockFilterPath))
				{
					// Each missing file in turn is passed to the shared missing-component handler.
					DirectShowUtils.HandleMissingComponentException((int)Constants.HRESULTCode.E_FAIL, "Could not find .ax file!", pStockFilterPath);
				}
			}

			string pFilterPath;
			for (int i = 0; i < filterFileNames.Length; i++)
			{
				pFilterPath = filterFileNames[i];
				LnLog(String.Format("Checking '{0}'...", pFilterPath));
				// Path.Combine adds a separator when the folder lacks one, unlike the stock loop
				// above.
				pFilterPath = Path.Combine(DirectShowUtils.cvDirectShowPath, pFilterPath);
				if (!File.Exists(pFilterPath))
				{
					DirectShowUtils.HandleMissingComponentException((int)Constants.HRESULTCode.E_FAIL, "Could not find .ax file!", pFilterPath);
				}
			}

			LogLn("WTVDVBSubtitle2SRTGraph::ValidateConvertGraphFilters done.");
		}

        /// <summary>
        /// Only the first entry of sourceFilename is used, and the source is added before the
        /// decoder.
        /// </summary>
        protected virtual void AddFilters()
        {
            // Add SBE Source Filter to the front.
            pDShowFactory.AddSBESource(sourceFilename[0]);


            // Add teletext decoder filter to the end
            pDShowFactory.AddCVDVBTeletextDecoder(null);
        }


        protected override void SetOutputVideoFile(string fullPathToOutputVideoFile)
        {
            LnLog("SetOutputVideoFile...");

            // For example, a targetPath of C:\out, a basename of show and the extension .srt give
            // C:\out\show.srt.
            string NewFilename = Path.Combine(targetPath, targetBasename) + targetFileExtension;
            //Generate new filename
            if (outputFileDelimiter.Equals(Constants.VIDEO_CHAPTER_ID_DELIMITER))
            {
                // With the chapter delimiter, this name is replaced by one generated from the
                // basename, the target folder and both the target and SRT extensions.
                NewFilename = pDShowFactory.DShowUtility.GenerateNewFileName(targetBasename,
                                                                             new string[] {targetPath}, 
                                                                             new string[] {targetFileExtension,
                                                                                           Constants.FILE_EXTENSION_SRT}
                                                                             );            
            }

            //Call super class
            base.SetOutputVideoFile(NewFilename);

            LogLn("SetOutputVideoFile DONE.");
        }

        protected override void Dispose(bool disposing)
        {
            LnLog("WTVDVBSubtitle2SRTGraph::Dispose...");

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
            // These run on every call, so a second Dispose still leaves the state as Disposed.
            isDisposed = true;
            graphState = GraphState.Disposed;
            LogLn("WTVDVBSubtitle2SRTGraph::Dispose done.");
        }
        #endregion
    }//END public class WTVDVBSubtitle2SRTGraph : ConvertGraph
}//END namespace CaptureAndConvert.Graphs

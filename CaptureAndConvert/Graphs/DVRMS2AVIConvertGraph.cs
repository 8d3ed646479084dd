/*
 * Defines a conversion graph from a .dvr-ms recording to AVI, whose main logic here is
 * PrepareForConvert. From the per-chapter flags, that method finds the first and last enabled
 * chapter and derives the start and end media times of the span covering them. It also produces a
 * trimmed chapter-flag array and the inner split points shifted so the span starts at zero. These
 * results are exposed through DvrMsSplitPoints and DvrMsCreateChapters.
 * ValidateConvertGraphFilters hands its two file lists to the inherited ValidateFilterFiles, and
 * InitFilters sets up the mux before the codec-version check.
 */
using System;
using System.Text;
using CaptureAndConvert.Utilities;
using DirectShowLib;
using System.Runtime.InteropServices; 

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// Creates a directshow graph for converting a .dvr-ms file to AVI.
    /// </summary>
    public class DVRMS2AVIConvertGraph : ConvertGraph
    {
        ///<summary> An array of file names for DShow 9 ax filters that need to be checked. </summary>
        public static string[] stockFilterFileNames = new string[]
        {
            Constants.dShowRuntimeFileName
        };
        ///<summary> An array of file names for filters that will be used. </summary>
        public static string[] filterFileNames = new string[]
        {
            Constants.cyberLinkMPEGVideoDecoderV31FileName,
            Constants.elecardMpegVideoDecoderV34FileName,
            Constants.vp7VideoDecoderFileName
        };
        public static string[] NeededFilterNames = new string[]
        {
            "CLVSD Video Decoder",
            "ElecardVideoDecoder"
        };
        public static Guid[] NeededFilterCategories = new Guid[]
        {
            FilterCategory.LegacyAmFilterCategory
        };
        private bool isDisposed;
        
        /// <summary>
        /// Both constructors set this to 0, and InitDivx only acts when it is 6 or more.
        /// </summary>
        private int divxVersion;

        /// <summary>
        /// Start and end media times of the kept span, written by PrepareForConvert; they stay 0 if
        /// it returns early because every chapter is unticked.
        /// </summary>
        private long newTempDvrMsStartPos;
        private long newTempDvrMsEndPos;
        private bool isStageOneConversionDone;
        /// <summary>
        /// The parameterised constructor starts both arrays empty rather than null, so
        /// PrepareForConvert can read dvrMsSplitPoints.Length when it copies no inner split points.
        /// </summary>
        private long[] dvrMsSplitPoints;
        private bool[] dvrMsCreateChapters;

        protected int interleavingMode;
        protected int masterStream;

        /// <summary> Current position of the filter graph. </summary>
        protected long curPosition;

        public bool IsStageOneConversionDone
        {
            get { return isStageOneConversionDone; }
        }

        public long[] DvrMsSplitPoints
        {
            get { return dvrMsSplitPoints; }
        }

        public bool[] DvrMsCreateChapters
        {
            get { return dvrMsCreateChapters; }
        }
        
        #region Constructor
        /// <summary>
        /// Passes the decoder list and the stock runtime list to the inherited ValidateFilterFiles,
        /// which does all of the checking.
        /// </summary>
        public override void ValidateConvertGraphFilters()
        {
            LnLog("DVRMS2AVIConvertGraph::ValidateConvertGraphFilters...");
            ValidateFilterFiles(filterFileNames, stockFilterFileNames);
            LogLn("DVRMS2AVIConvertGraph::ValidateConvertGraphFilters done.");
        }

        /// <summary>
        /// The AVI extension is set after the try/catch, so it is assigned only when the defaults
        /// above were set without error.
        /// </summary>
        public DVRMS2AVIConvertGraph(long[] splitPoints, bool[] enabledSegments,
            string sourceFilename, string targetPath)
            : base(splitPoints, enabledSegments, sourceFilename, targetPath)
        {
            try
            {
                divxVersion = 0;

                // Stage one two-stage parameters
                newTempDvrMsStartPos = 0;
                newTempDvrMsEndPos = 0;
                isStageOneConversionDone = false;
                dvrMsSplitPoints = new long[0];
                dvrMsCreateChapters = new bool[0];


                interleavingMode = 2;
                masterStream = 1;

            }
            catch
            {
                Dispose();
                throw;
            }
            #region Set output file extension
            this.targetFileExtension = Constants.FILE_EXTENSION_AVI;
            #endregion

        }

        /// <summary>
        /// Leaves dvrMsSplitPoints, dvrMsCreateChapters and the target extension unset, unlike the
        /// parameterised constructor.
        /// </summary>
        public DVRMS2AVIConvertGraph()
        {
            try
            {
                divxVersion = 0;

                isDisposed = false;
            }
            catch
            {
                Dispose();
                throw;
            } 
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Returns the last value stored in curPosition without querying the graph.
        /// </summary>
        public long GetCurPos()
        {
            return curPosition;
        }

        /// <summary>
        /// The mux is set up before the codec version check.
        /// </summary>
        protected virtual void InitFilters()
        {                        
            // Setting AVI Mux Filter parameters
            InitMux();

            InitDivx();
        }

        /// <summary>
        /// Only writes an advisory log line and changes no settings; with the default divxVersion
        /// of 0, nothing happens.
        /// </summary>
        protected void InitDivx()
        {
            // if using DivX 6, need to use the high-def profile
            if (divxVersion >= 6)
            {
                Log("The DivX 6.0 codec is being used on a MPEG2 file. DivX 6.0 should be set to high-def profile.");
            }             
        }

        /// <summary>
        /// The first call releases the base, and every call marks the graph Disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            LnLog("DVRMS2AVIConvertGraph::Dispose...");

            // Check to see if Dispose has already been called.
            if (!this.isDisposed)
            {
                try
                {
                }
                finally
                {
                    // Release unmanaged resources.
                    base.Dispose(disposing);
                }
            }

            this.isDisposed = true;
            this.graphState = GraphState.Disposed;

            LogLn("DVRMS2AVIConvertGraph::Dispose done.");
        }

        /// <summary>
        /// Chapter i runs from splitPoints[i-1] (or 0 for i = 0) to splitPoints[i] (or
        /// durationMediaTime past the last split point). Example: with splitPoints {100,200,300}
        /// and createChapters {false,true,true,false}, first = 1 and last = 2. The span is then 100
        /// to 300, the chapter flags become {true,true}, and the split points become {200}, shifted
        /// to {100}.
        /// </summary>
        protected void PrepareForConvert()
        {
            // Stage one conversion        
            #region Determine the DVR-MS file video start and end positions

            bool bTrue = true;
            int i;
            int dvrMsCreateChaptersfirstNonZeroIndex = -1;
            int dvrMsCreateChaptersLastNonZeroIndex = -1;

            // Stops at the first enabled chapter; if none is enabled, i ends equal to
            // createChapters.Length.
            for (i = 0; i < createChapters.Length; i++)
            {
                if (createChapters[i] == bTrue)
                    break;
            }

            // When every chapter is unticked, the method returns with the positions and arrays
            // left as they were.
            if (i == createChapters.Length)
            {
                // all chapters are unticked
                Log("All chapters are unticked");
                return;
            }
            else
            {
                dvrMsCreateChaptersfirstNonZeroIndex = i;
                
                Log(string.Format("nonZeroFirstIndex = {0}", i));

                // so we get the last element
                for (i = createChapters.Length - 1; i >= 0; i--)
                {
                    if (createChapters[i] == bTrue)
                        break;
                }

                if (i == -1)
                {
                    this.HandleRecorderException(unchecked((int)0x80004005), "Something is wrong here");
                }

                dvrMsCreateChaptersLastNonZeroIndex = i;

                Log(string.Format("nonZeroLastIndex = {0}", i));

                // elements counts the split points strictly between the first and last enabled
                // chapters, and length counts the chapters kept, one more than elements; in the
                // example, 2 - 1 gives 1 split point and 2 chapters.
                int elements = dvrMsCreateChaptersLastNonZeroIndex - dvrMsCreateChaptersfirstNonZeroIndex;
                int length = elements + 1;
                this.dvrMsCreateChapters = new bool[length];

                Array.Copy(createChapters, dvrMsCreateChaptersfirstNonZeroIndex, this.dvrMsCreateChapters, 0, length);

                int startindex;
                long newStartMediaTime;
                int endIndex;
                long newEndMediaTime;

                // The first kept chapter begins at the split point before it, or at 0 when it is
                // chapter 0.
                if (dvrMsCreateChaptersfirstNonZeroIndex == 0) // can't go negative
                {
                    startindex = 0;
                    newStartMediaTime = 0;
                }
                else
                {
                    startindex = dvrMsCreateChaptersfirstNonZeroIndex - 1;
                    newStartMediaTime = this.splitPoints[startindex];
                }

                this.newTempDvrMsStartPos = newStartMediaTime;

                Log(string.Format("New video start position = {0}, start array index = {1}", newStartMediaTime, startindex));

                // A last chapter index at or past splitPoints.Length means the last kept chapter
                // runs to the end of the recording, so the end is durationMediaTime; endIndex is
                // used only in the log line.
                if (dvrMsCreateChaptersLastNonZeroIndex >= this.splitPoints.Length)
                {
                    if (this.splitPoints.Length == 0)
                        endIndex = 0;
                    else
                        endIndex = this.splitPoints.Length - 1;
                    newEndMediaTime = this.durationMediaTime;
                }
                else
                {
                    // Otherwise the last kept chapter ends at its own split point,
                    // splitPoints[last].
                    endIndex = dvrMsCreateChaptersLastNonZeroIndex;
                    if (this.splitPoints.Length == 0)
                        newEndMediaTime = this.durationMediaTime;
                    else
                        newEndMediaTime = this.splitPoints[dvrMsCreateChaptersLastNonZeroIndex];
                }

                this.newTempDvrMsEndPos = newEndMediaTime;

                Log(string.Format("New video end position = {0}, end array index = {1}", newEndMediaTime, endIndex));

                // copy out split position array
                length = elements;
                // Copies the elements split points that start at index first, which are the
                // boundaries between kept chapters. When elements is 0, dvrMsSplitPoints keeps
                // whatever it held before.
                if (length > 0)
                {
                    long[] newSplitPoints = new long[length];
                    dvrMsSplitPoints = newSplitPoints;
                    Array.Copy(splitPoints, dvrMsCreateChaptersfirstNonZeroIndex, newSplitPoints, 0, length);
                }
            }
            #endregion

            // Add newStartMediaTime to each element in dvrMsSplitPoints
            if (this.dvrMsSplitPoints.Length > 0)
            {
                Log(string.Format("Each element in dvrMsSplitPoints array need to shift by value of {0}",
                    this.newTempDvrMsStartPos));

                for (i = 0; i < this.dvrMsSplitPoints.Length; i++)
                {
                    // Makes each boundary relative to the new start; in the example, 200 - 100 =
                    // 100.
                    this.dvrMsSplitPoints[i] -= this.newTempDvrMsStartPos;
                    Log(string.Format("Shifted split point at {0} = {1}", i, this.dvrMsSplitPoints[i]));
                }
            }
        }
        #endregion
    }
}

/*
 * Defines a graph that only reads an AVI. AddFilters adds the async file source and AVI splitter
 * for the first source file and nothing downstream, and Run is overridden with an empty body. The
 * constructor copies the split points and allocates two zero-filled arrays of the same length, for
 * offsets and frames. Callers read these through SplitPointOffsets and Frames, alongside
 * SplitPoints from the base. ValidateConvertGraphFilters checks that the single DirectShow runtime
 * file exists in the stock folder, and Dispose(bool) releases the base once and marks the graph
 * Disposed.
 */
using System;
using System.IO;

using CaptureAndConvert.Utilities;
using DirectShowLib;


namespace CaptureAndConvert.Graphs
{
    /// <summary> 
    /// Creates a directshow graph that reads an AVI file through the AVI splitter
    /// and keeps track of the frames at the split positions.
    /// </summary>
    
    public class AVIConvertFramesGraph : ConvertGraph
    {

        ///<summary> An array of file names for DShow 9 ax filters that need to be checked. </summary>
        public static string[] stockFilterFileNames = new string[]
        {
            Constants.dShowRuntimeFileName
        };

        /// <summary>
        /// Keeps base.Dispose from running more than once.
        /// </summary>
        private bool isDisposed;

        // The following combination of members defines the splitting positions
        protected long[] splitKeyFrames;
        protected long[] splitPointMediaTime;
        protected long[] splitPointOffsets;
        /// <summary>
        /// One entry per split point; this class writes nothing into it after allocating it, so
        /// until other code fills it, Frames returns all zeros.
        /// </summary>
        protected long[] splicePointInFrame;

        protected int interleavingMode;
        protected int masterStream;

        protected bool usedForDvrms;

        public bool UsedForDvrms
        {
            set { usedForDvrms = value; }
        }

        public long[] SplitPointOffsets
        {
            get { return splitPointOffsets; }
        }

        /// <summary>
        /// Returns the base class's splitPoints array itself, not the private copy held in
        /// splitPointMediaTime.
        /// </summary>
        public long[] SplitPoints
        {
            get { return splitPoints; }
        }

        public long[] Frames
        {
            get { return splicePointInFrame; }
        }

        #region Constructor
        /// <summary>
        /// Runs the base constructor first and then this class's defaults; a failure in the body
        /// disposes the partly built graph and rethrows the same exception.
        /// </summary>
        public AVIConvertFramesGraph(
            long[] splitPoints, bool[] enabledSegments,
            string sourceFilename, string targetPath)
            : base(splitPoints, enabledSegments, sourceFilename, targetPath)
        {
            try
            {
                isDisposed = false;

                splitKeyFrames = null;
                splitPointOffsets = null;

                interleavingMode = 2;
                masterStream = 1;
                usedForDvrms = false;

                targetFileExtension = Constants.FILE_EXTENSION_AVI;

                // populate the split times and offsets
                this.splitPointOffsets = new long[splitPoints.Length];
                this.splitPointMediaTime = new long[splitPoints.Length];
                splitPoints.CopyTo(this.splitPointMediaTime, 0);

                // Sized like splitPoints so that Frames[i] lines up with SplitPoints[i].
                this.splicePointInFrame = new long[splitPoints.Length];
            }
            catch
            {
                Dispose();
                throw;
            }
        }

        /// <summary>
        /// Sets nothing, so SplitPointOffsets and Frames return null for a graph built this way.
        /// </summary>
        public AVIConvertFramesGraph()
        {
        }
        #endregion

        #region Destructor
        /// <summary>
        /// Logs a missed Dispose() call as an error, then releases only unmanaged state through
        /// Dispose(false).
        /// </summary>
        ~AVIConvertFramesGraph()
        {
            Log("*** AVIConvertFramesGraph ERROR: Missing call to Dispose() function! ***");

            Dispose(false);
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Checks a single stock runtime file, with no choice by operating system; the name is
        /// appended to stockDirectShowPath without a separator and reported with its full path if
        /// missing.
        /// </summary>
        public override void ValidateConvertGraphFilters()
        {
            LnLog("AVIConvertFramesGraph::ValidateConvertGraphFilters...");

            string fullPathAndFilename;
            int i;

            for (i = 0; i < stockFilterFileNames.Length; i++)
            {
                fullPathAndFilename = stockFilterFileNames[i];

                LnLog(string.Format("Checking '{0}'...", fullPathAndFilename));

                fullPathAndFilename = DirectShowUtils.stockDirectShowPath + fullPathAndFilename;

                if (!File.Exists(fullPathAndFilename))
                    DirectShowUtils.HandleMissingComponentException(
                        unchecked((int)0x80004005), "Could not find .ax file!",
                        fullPathAndFilename);
            }
            LogLn("AVIConvertFramesGraph::ValidateConvertGraphFilters done.");
        }

        /// <summary>
        /// An empty override, so calling Run on this graph returns at once and ignores
        /// runThreadEvent.
        /// </summary>
        protected override void Run(object runThreadEvent)
        {   
        }
        #endregion

        #region Protected Methods
        /// <summary>
        /// Adds only the file source for sourceFilename[0] and the AVI splitter; no encoder, mux or
        /// writer is added.
        /// </summary>
        protected virtual void AddFilters()
        {
            pDShowFactory.AddAsyncFileSource(sourceFilename[0]);
            pDShowFactory.AddAVISplitter();
        }

        /// <summary>
        /// The first call releases the base, and every call marks the graph Disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            LnLog("AVIConvertFramesGraph::Dispose...");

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

            LogLn("AVIConvertFramesGraph::Dispose done.");
        }


        /// <summary>
        /// Drops the last five characters of targetBasename (which therefore needs at least five)
        /// and appends the extension straight after targetPath.
        /// </summary>
        protected string GetTargetFilenameForDvrms()
        {
            string dvrmsBasename = this.targetBasename.Substring(0, this.targetBasename.Length - 5);

            return (this.targetPath + dvrmsBasename + this.targetFileExtension);
        }
        #endregion
    }
}

/*
 * Defines a conversion graph that reads an AVI through an async file source and the AVI splitter,
 * passes it through an MP3 encoder filter, and writes it with the AVI mux and file writer to the
 * first target file name. ValidateConvertGraphFilters is the check to run before the graph is
 * used. It picks one of two filter file lists by operating system version and MP3 decoder DMO
 * support, and checks that each file exists under the stock DirectShow folder. It then has
 * DirectShowUtils validate the MP3 encoder registry value. The constructor keeps a private copy of
 * the split points plus an offsets array of the same length, and Dispose(bool) releases the base
 * once and marks the graph Disposed.
 */
using System;
using System.IO;
using CaptureAndConvert.Utilities;
using DirectShowLib;


namespace CaptureAndConvert.Graphs
{
    /// <summary> 
    /// Creates a directshow graph for for converting the AVI to a new AVI 
    /// by splitting the AVI using the MP3 encoder filter.
    /// </summary>
    
    public class AVI2AVIConvertGraph : ConvertGraph
    {

        ///<summary> An array of file names for DShow 9 ax filters that need to be checked. </summary>
        public static string[] stockFilterFileNames = new string[]
        {
            Constants.dShowRuntimeFileName,
            Constants.dShowRuntimeFileName2,
            Constants.dShowEditingFileName,
            Constants.mp3DecoderAXFileName
        };

        /// <summary> An array of file names for DShow 9 ax filters that need to be checked. </summary>
        public static string[] stockFilterFileNames2 = new string[]
        {
            Constants.dShowRuntimeFileName,
            Constants.dShowRuntimeFileName2,
            Constants.dShowEditingFileName,
            Constants.mp3DMODecoderAXFileName
        };

        /// <summary>
        /// Guards Dispose(bool) so that base.Dispose runs only on the first call, whether that call
        /// comes from Dispose or from the finalizer.
        /// </summary>
        private bool isDisposed;

        // The following combination of members defines the splitting positions
        protected long[] splitKeyFrames;
        /// <summary>
        /// Filled in the constructor with CopyTo, so later changes to the caller's splitPoints
        /// array do not move these positions.
        /// </summary>
        protected long[] splitPointMediaTime;
        /// <summary>
        /// Allocated zero-filled with one entry per split point; SplitPointOffsets hands out this
        /// same array, so a caller that writes into it changes the graph's copy.
        /// </summary>
        protected long[] splitPointOffsets;

        /// <summary>
        /// The parameterised constructor sets the two interleaving settings to 2 and 1, while the
        /// parameterless constructor leaves both at 0.
        /// </summary>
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

        
        #region Constructor
        /// <summary>
        /// The base constructor receives every argument first, then the body sets this class's
        /// defaults; any exception in the body disposes the partly built graph, and the bare throw
        /// passes the original exception on.
        /// </summary>
        public AVI2AVIConvertGraph(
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
            }
            catch
            {
                Dispose();
                throw;
            }
        }

        /// <summary>
        /// Sets none of the fields, so the split arrays stay null and SplitPointOffsets returns
        /// null.
        /// </summary>
        public AVI2AVIConvertGraph()
        {
        }
        #endregion

        #region Destructor
        /// <summary>
        /// Reaching the finalizer is logged as an error because it means Dispose() was never
        /// called; Dispose(false) follows the pattern of not touching other managed objects from
        /// the finalizer thread.
        /// </summary>
        ~AVI2AVIConvertGraph()
        {
            Log("*** AVI2AVIConvertGraph ERROR: Missing call to Dispose() function! ***");

            Dispose(false);
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Checks only that the files exist. Each name is prefixed with the stock DirectShow path
        /// and tested with File.Exists, and a missing file is reported through
        /// DirectShowUtils.HandleMissingComponentException with its full path.
        /// </summary>
        public override void ValidateConvertGraphFilters()
        {
            LnLog("AVI2AVIConvertGraph::ValidateConvertGraphFilters...");

            string fullPathAndFilename;
            int i;

            // The loop bound comes from stockFilterFileNames, but the same index is used on
            // stockFilterFileNames2, so both lists must keep the same length (four entries each).
            for (i = 0; i < stockFilterFileNames.Length; i++)
            {
                // Depending on the platform, different filters will be used
                // 1st, we check if we'are on XP or earlier version
                fullPathAndFilename = null;
                // Systems earlier than Vista use the first list, and later systems use the second
                // only when the MP3 decoder DMO is supported; any other system is reported as
                // unsupported. The two lists differ only in their last entry.
                if(DirectShowUtils.osDetector.IsVersionEarlierThanVista)
                {
                    // 'Old Generation' Filters
                    fullPathAndFilename = stockFilterFileNames[i];
                }   
                else if(DirectShowUtils.osDetector.SupportMP3DecoderDMO())
                {
                    // Just an additional filter
                    fullPathAndFilename = stockFilterFileNames2[i];
                }
                else
                {
                    HandleRecorderException(unchecked((int)0x80004005), "Unsupported platform is detected");
                }                              

                LnLog(string.Format("Checking '{0}'...", fullPathAndFilename));
                
                // Joined by plain concatenation, so stockDirectShowPath must already end with a
                // directory separator.
                fullPathAndFilename = DirectShowUtils.stockDirectShowPath + fullPathAndFilename;
                
                if (!File.Exists(fullPathAndFilename))
                    DirectShowUtils.HandleMissingComponentException(
                        unchecked((int)0x80004005), "Could not find .ax file!",
                        fullPathAndFilename);
            }

            // Runs once, after every file check; a false result from ValidateMp3EncoderFilter is
            // reported as an invalid MP3 encoder registry value.
            if(!DirectShowUtils.Instance().ValidateMp3EncoderFilter())
                HandleRecorderException(unchecked((int)0x80004005), "Detected invalid MP3 encoder registry value!");

            LogLn("AVI2AVIConvertGraph::ValidateConvertGraphFilters done.");
        }
        #endregion

        #region Protected Methods
        /// <summary>
        /// Adds five filters in stream order (file source, AVI splitter, MP3 encoder, AVI mux, file
        /// writer) but does not connect them; only sourceFilename[0] is read, and the writer gets
        /// GetTargetFilename(1).
        /// </summary>
        protected virtual void AddFilters()
        {
            pDShowFactory.AddAsyncFileSource(sourceFilename[0]);
            pDShowFactory.AddAVISplitter();
            pDShowFactory.AddMP3Encoder();
            pDShowFactory.AddAVIMux();
            pDShowFactory.AddAVIFileWriter(GetTargetFilename(1));
        }
                
        /// <summary>
        /// Drops the last five characters of targetBasename and appends targetFileExtension, with
        /// no separator inserted after targetPath. For example, "clip_0001" (9 characters) becomes
        /// "clip", giving targetPath + "clip" + the AVI extension. A base name shorter than five
        /// characters makes Substring throw.
        /// </summary>
        protected string GetTargetFilenameForDvrms()
        {
            string dvrmsBasename = this.targetBasename.Substring(0, this.targetBasename.Length - 5);

            return (this.targetPath + dvrmsBasename + this.targetFileExtension);
        }

        /// <summary>
        /// Only the first call reaches base.Dispose(disposing), and later calls just log and reset
        /// the flags. Because the base call sits in the finally, it still runs if release code
        /// placed in the try block throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            LnLog("AVI2AVIConvertGraph::Dispose...");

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

            // Set outside the guard, so graphState reads Disposed after every call, including a
            // call made from the finalizer.
            this.isDisposed = true;
            this.graphState = GraphState.Disposed;

            LogLn("AVI2AVIConvertGraph::Dispose done.");
        }
        #endregion
    }
}

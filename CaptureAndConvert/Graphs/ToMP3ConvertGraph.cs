using System;
using System.Runtime.InteropServices;
using System.Threading;
using util = CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// Base class for graphs that convert to MP3. Provides shared resources
    /// and methods.
    /// </summary>
    public abstract partial class ToMP3ConvertGraph : ConvertGraph
    {
        /// <summary>
        /// Components every MP3 graph needs; each name is concatenated directly to the stock
        /// DirectShow path.
        /// </summary>
        public static string[] stockFilterFileNames =
        {
            Constants.dShowRuntimeFileName, 
            Constants.dShowRuntimeFileName2, 
            Constants.dShowEditingFileName,
            Constants.mp3DMODecoderAXFileName,
            Constants.ASFSupportFileName
        };

        /// <summary>
        /// Kept parallel to NeededFilterCategories: entry i of each array describes the same
        /// component.
        /// </summary>
        public static string[] NeededFilterNames = 
        {
            Constants.ffmpegExeFileName,
            Constants.DASInFileName,
            Constants.DASOutFileName,
            Constants.Lame3995dllFileName,
        };

        /// <summary>
        /// Category for each entry of NeededFilterNames, in the same order; both arrays must keep
        /// the same length.
        /// </summary>
        public static Guid[] NeededFilterCategories =
        {
            CLSID.CLSID_LegacyAmFilterCategory,
            CLSID.CLSID_LegacyAmFilterCategory,
            CLSID.CLSID_LegacyAmFilterCategory,
            CLSID.CLSID_DirectShowPluginClsid,
        };

        /// <summary>
        /// Progress reached by the last converted segment; it is reset to zero in both
        /// constructors.
        /// </summary>
        protected double lastSegmentConvertProgress = 0.0;
      
        private bool isDisposed = false;

        protected virtual void BuildFilterGraph()
        {
            this.BuildRenderGraph();
        }

        public override void Build()
        {
            LnLog("ToMP3ConvertGraph::Build...");
            this.graphState = GraphState.Building;
            this.BuildFilterGraph();
            if (this.graphState != GraphState.Aborting)
                this.graphState = GraphState.Built;
            LogLn("ToMP3ConvertGraph::Build done.");
        }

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
        public ToMP3ConvertGraph(long[] splitPoints, bool[] enabledSegments, string sourceFilename, string targetPath)
            : base(splitPoints, enabledSegments, sourceFilename, targetPath)
        {
            try
            {
                lastSegmentConvertProgress = 0.0;
                // Outputs from this constructor get the MP3 extension; the parameterless
                // constructor leaves it unset.
                targetFileExtension = Constants.FILE_EXTENSION_MP3;
            }
            catch
            {
                if (this is IDisposable)
                {
                    (this as IDisposable).Dispose();
                }
                throw;
            }
        }

        /// <summary>
        /// constructor
        /// </summary>
        public ToMP3ConvertGraph()
        {
            try
            {
                lastSegmentConvertProgress = 0.0;
            }
            catch
            {
                if (this is IDisposable)
                {
                    (this as IDisposable).Dispose();
                }
                throw;
            }
        }

        /// <summary>
        /// Thread run: Carries out graph run
        /// </summary>
        /// <param name="runThreadEvent">Event this thread is setting just before it exits</param>
        protected override void Run(object runThreadEvent)
        {
            try
            {
                // log entry...
                LnLog("ToMP3ConvertGraph::Run...");

                // call base class function to do basic setup, running is the state if true
                base.Run(runThreadEvent);

                // now need to begin conversion processing which loops over segmentation
                // points (if required) ending with completion
                long lastSplit = 0;
                long currSplit = durationMediaTime;

                if (splitPoints != null && splitPoints.Length > 0)
                    currSplit = splitPoints[0];

                int splitIndex = 0;

                // Counts only the segments actually converted, so output indices stay consecutive
                // when disabled or empty segments are skipped. Example: flags {true,false,true}
                // give indices 0 and 1.
                int targetIndex = 0;

                do
                {
                    // Segment bounds work as in ToAVCConvertGraph.Run; disabled segments still
                    // advance lastSplit.
                    if (createChapters[splitIndex] == true)
                    {
                        // Zero-length segments produce no output and do not consume an index.
                        if (lastSplit != currSplit)
                        {
                            int prevIndex = targetIndex;
                            ++targetIndex;

                            // single pass
                            Transcode(lastSplit, currSplit, prevIndex, 1.0f);

                            // A stop request leaves the loop early; RunEnd then reports the
                            // abort as a failure.
                            if (isStopping)
                            {
                                graphState = GraphState.Aborting;
                                break;
                            }
                        }
                    }

                    // update for next run
                    ++splitIndex;
                    lastSplit = currSplit;

                    // A null splitPoints array is treated like an empty one.
                    if (splitPoints == null || splitIndex >= splitPoints.Length)
                        currSplit = durationMediaTime;
                    else
                        currSplit = splitPoints[splitIndex];
                } while (splitIndex < createChapters.Length);

                // Reached after every segment has been processed or a stop has ended the loop.
                RunEnd(true);
            }
            catch (Exception e)
            {
                // Failures are reported through OnFailure rather than rethrown, because this runs
                // on the worker thread.
                OnFailure(e);
            }
            finally
            {
                Log($"Transcoding state: {GraphState.GetName(typeof(GraphState), this.graphState)}");

                LogLn("ToMP3ConvertGraph::Run done.");
            }
        }


        #region IDisposable Members

        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            LnLog("ToMP3ConvertGraph::Dispose...");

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

            LogLn("ToMP3ConvertGraph::Dispose done.");
        }

        #endregion
    }
}

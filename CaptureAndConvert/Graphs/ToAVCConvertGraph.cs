using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.IO;
using System.Text;
using System.Threading;
using util = CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// Base class for graphs that convert to MP4. Provides shared resources
    /// and methods.
    /// </summary>
    public abstract partial class ToAVCConvertGraph : ConvertGraph
    {
        /// <summary>
        /// Runtime and editing components that every MP4 conversion needs; each name is appended
        /// directly to the stock DirectShow path, so that path must end with a separator.
        /// </summary>
        protected static string[] stockFilterFileNames =
        {
            Constants.dShowRuntimeFileName, 
            Constants.dShowRuntimeFileName2,
            Constants.dShowEditingFileName
        };

        /// <summary>
        /// Encoder and muxer components checked only when the registry selects the Elecard H.264
        /// encoder.
        /// </summary>
        protected static string[] elecardFilterFileNames = 
        {
            Constants.ElecardAVCVideoEncoderHDAXFileName,
            Constants.ElecardAACAudioEncoderAXFileName,
            Constants.ElecardMP4MuxerAXFileName,
        };

        /// <summary>
        /// Encoder components checked when the registry selects either Intel encoder, and also for
        /// cloud capture with transcoding enabled.
        /// </summary>
        protected static string[] intelFilterFileNames = 
        {
            Constants.IntelQSVAVCVideoEncoderHWAXFileName,
            Constants.CVAACAudioEncoderAXFileName,
            Constants.CVPinMemoryAXFileName,
        };

        private bool isDisposed = false;
        /// <summary>
        /// All option flags start false; derived graphs set them before BuildFilterGraph runs.
        /// </summary>
        protected bool useElecardFileSink = false;
        protected bool mpegContainer = false;
        protected bool overlayText = false;
        protected bool useCVH264BufferAllocator = false;
        protected bool useGDCLMP4Muxer = false;
        protected bool setAVCTimePerSec = false;
        /// <summary>
        /// Progress reached by the last segment; it is reset to zero in both constructors.
        /// </summary>
        protected double lastSegmentConvertProgress = 0.0;
        /// <summary>
        /// Temporary encoder statistics file; Run deletes it in its finally block, so it is removed
        /// even when a run fails or is stopped.
        /// </summary>
        protected string fullPathToTempEncodingStatisticFile = null;
        protected bool useColorSpaceConverter = false;

        /// <summary>
        /// Each derived graph builds its own filter chain; Run and Transcode rely on the shared
        /// fields above being set before the graph is built.
        /// </summary>
        protected virtual void BuildFilterGraph()
        {
            this.BuildRenderGraph();
        }

        public override void Build()
        {
            LnLog("ToAVCConvertGraph::Build...");
            this.graphState = GraphState.Building;
            this.BuildFilterGraph();
            if (this.graphState != GraphState.Aborting)
                this.graphState = GraphState.Built;
            LogLn("ToAVCConvertGraph::Build done.");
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
        public ToAVCConvertGraph(long[] splitPoints, bool[] enabledSegments, string sourceFilename, 
            string targetPath)
            : base(splitPoints, enabledSegments, sourceFilename, targetPath)
        {
            // If initialisation throws, the object is disposed before the exception propagates, so
            // that anything the base constructor acquired is released.
            try
            {
                isDisposed = false;
                useElecardFileSink = false;
                mpegContainer = false;
                overlayText = false;
                useGDCLMP4Muxer = false;
                setAVCTimePerSec = false;
                lastSegmentConvertProgress = 0.0;
                fullPathToTempEncodingStatisticFile = null;
                useColorSpaceConverter = false;

                // Outputs from this constructor get the MP4 extension; the parameterless
                // constructor leaves the extension unset.
                targetFileExtension = Constants.FILE_EXTENSION_MP4;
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
        public ToAVCConvertGraph()
        {
            try
            {
                isDisposed = false;
                useElecardFileSink = false;
                mpegContainer = false;
                overlayText = false;
                // Only the parameterless constructor turns on the CV H.264 buffer allocator; the
                // segmented constructor leaves it false.
                useCVH264BufferAllocator = true;
                useGDCLMP4Muxer = false;
                setAVCTimePerSec = false;
                lastSegmentConvertProgress = 0.0;
                fullPathToTempEncodingStatisticFile = null;
                useColorSpaceConverter = false;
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
        /// Validate filter graph filters
        /// </summary>
        public override void ValidateConvertGraphFilters()
        {
            LnLog("ToAVCConvertGraph::ValidateConvertGraphFilters...");

            // validate core filters first...
            foreach (string s in stockFilterFileNames)
            {
                LnLog(String.Format("Checking '{0}'...", s));
                // The stock path is joined by plain concatenation, while the CV path below uses
                // Path.Combine.
                string str = util.DirectShowUtils.stockDirectShowPath + s;
                if (!File.Exists(str))
                {
                    // A missing component is reported through the handler, which stops validation
                    // before any graph is built.
                    util.DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL, "Could not find .ax file!", str);
                }
            }

            //
            // collect the encoder filters required for the configured encoder.
            //
            List<string> temp = new List<string>();
            // The set of encoder components depends on which application is hosting the converter.
            switch (util.DirectShowUtils.appSrc)
            {
                case ApplicationSource.CV247Cloud:
                case ApplicationSource.CV247Mobile:
                case ApplicationSource.CVCaptureAndConvert:
                case ApplicationSource.CVCaptureOnly:
                case ApplicationSource.CVConvertOnly:
                    {
                        // The encoder choice comes from the registry; if it is neither Elecard nor
                        // an Intel variant, only the muxer below is checked.
                        H264Encoder encoder = util.RegistryEditor.Instance().ReadMP4Encoder();
                        if (encoder == H264Encoder.Elecard)
                        {
                            foreach (string s in elecardFilterFileNames)
                            {
                                temp.Add(s);
                            }
                        }
                        else if (encoder == H264Encoder.Intel_HW||
                            encoder == H264Encoder.Intel_SW)
                        {
                            foreach (string s in intelFilterFileNames)
                            {
                                temp.Add(s);
                            }
                        }
                    }
                    break;
                case ApplicationSource.CVCaptureAndCloudConvert:
                    {
                        // Cloud-convert capture needs the Intel components only when video
                        // transcoding is enabled; otherwise only the muxer is checked.
                        bool isTranscoding = util.RegistryEditor.Instance().IsVideoTranscodingEnabled();
                        if (isTranscoding)
                        {
                            foreach (string s in intelFilterFileNames)
                            {
                                temp.Add(s);
                            }
                        }
                    }
                    break;
                default:
                    {
                        // Any other host cannot produce MP4, so validation fails here.
                        util.DirectShowUtils.HandleRecorderException(Constants.E_FAIL, "Transcoding to MP4 (H.264/AAC) is not supported!");
                    }
                    break;
            }

            // we always require Elecard mp4 mux pipe (custmix)
            temp.Add(Constants.ElecardMP4MuxerAXFileName);

            // The Elecard muxer may already be in the list, so it can be checked twice; the
            // repeated check does no harm.
            foreach (string s in temp)
            {
                LnLog(String.Format("Checking '{0}'...", s));
                string str = Path.Combine(util.DirectShowUtils.cvDirectShowPath, s);
                if (!File.Exists(str))
                {
                    util.DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL, "Could not find .ax file!", str);
                }
            }

            // Beyond checking that the file exists, the muxer is also validated through the
            // DirectShow utility.
            pDShowFactory.DShowUtility.ValidateElecardMP4Multiplexer();

            LogLn("ToAVCConvertGraph::ValidateConvertGraphFilters done.");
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
                LnLog("ToAVCConvertGraph::Run...");

                // call base class function to do basic setup, running is the state if true
                base.Run(runThreadEvent);

                // now need to begin conversion processing which loops over segmentation
                // points (if required) ending with completion
                long lastSplit = 0;
                // With no split points, the whole file from 0 to durationMediaTime is one segment.
                long currSplit = durationMediaTime;

                if (splitPoints != null && splitPoints.Length > 0)
                    currSplit = splitPoints[0];

                int splitIndex = 0;

                // Segment i runs from the previous split (0 for the first) to splitPoints[i], and
                // the last segment ends at durationMediaTime. Example: splitPoints {100, 250} with
                // duration 400 gives [0,100), [100,250) and [250,400); createChapters needs one
                // entry per segment.
                do
                {
                    // A segment is transcoded only when its chapter flag is set; skipped segments
                    // still advance lastSplit.
                    if (createChapters[splitIndex] == true)
                    {
                        // Zero-length segments, such as duplicate split points, are skipped.
                        if (lastSplit != currSplit)
                        {
                            // The analysis flag is cleared before the first pass and set after it,
                            // so the second pass can tell it is the encoding run.
                            isAnalyzingDone = false;

                            // first (or only) pass
                            Transcode(lastSplit, currSplit, splitIndex, 1.0f);

                            // A stop request leaves the loop early; RunEnd then reports the
                            // abort as a failure.
                            if (isStopping)
                            {
                                graphState = GraphState.Aborting;
                                break;
                            }

                            isAnalyzingDone = true;

                            if (multiPassEncode)
                            {
                                Log("1st-pass analyzing is done, starts 2nd-pass run...");

                                // DO NOT connect the Colorspace converter here for performance issue.
                                ReconnectVideoDecoderToFileWriter();

                                // second pass
                                Transcode(lastSplit, currSplit, splitIndex, 1.0f);
                            }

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

                    // This reads splitPoints.Length without a null check, so the loop relies on
                    // the base class supplying an array when there are no split points.
                    if (splitIndex >= splitPoints.Length)
                        currSplit = durationMediaTime;
                    else
                        currSplit = splitPoints[splitIndex];
                } while (splitIndex < createChapters.Length);

                // This point is reached only after every segment has been handled or a stop has
                // ended the loop.
                RunEnd(true);
            }
            catch (Exception e)
            {
                // Exceptions are reported through OnFailure instead of being rethrown, because
                // this method runs on the worker thread.
                OnFailure(e);
            }
            finally
            {
                if (fullPathToTempEncodingStatisticFile != null)
                {
                    // FileInfo.Delete is called only when the file exists, and the field is
                    // cleared so a later run cannot delete it again.
                    FileInfo fileInfo = new FileInfo(fullPathToTempEncodingStatisticFile);
                    if (fileInfo.Exists)
                        fileInfo.Delete();

                    fullPathToTempEncodingStatisticFile = null;
                }

                Log($"Transcoding state: {GraphState.GetName(typeof(GraphState), this.graphState)}");

                LogLn("ToAVCConvertGraph::Run done.");
            }
        }

        /// <summary>
        /// Try to connect Elecard Video Scaler to Elecard Video Encoder
        /// </summary>
        protected virtual void TryConnectElecardVideoScalerToVideoEncoder()
        {
            // Passes false to the factory; derived graphs may override this method to change that
            // connection.
            pDShowFactory.TryConnectElecardVideoScalerToVideoEncoder(false);
        }

        /// <summary>
        /// Carries out conversion of a segment
        /// </summary>
        /// <param name="segmentStartTime">Start time of this segment in 100 ns units</param>
        /// <param name="segmentEndTime">End time of this segment in 100 ns units</param>
        /// <param name="chapterIndex">Index of the segment</param>
        protected void Transcode(long segmentStartTime, long segmentEndTime, int chapterIndex, float ratio)
        {
            // audio-only sources and cloud conversions go to the Elecard encoders directly
            bool fallbackToElecard = util.DirectShowUtils.appSrc == ApplicationSource.CV247Cloud ||
                (audioStreamIndex > -1 && videoStreamIndex == -1);

            // first try to use Intel encoders
            // if failed, try to fallback to Elecard encoders
            if (!Transcode_Internal(segmentStartTime, segmentEndTime, chapterIndex, 1.0f, fallbackToElecard))
            {
                // The fallback runs only when the first attempt did not already target Elecard,
                // meaning an Intel encoder is configured and the host is not the cloud. Because
                // the ratio argument is ignored and 1.0f is always passed, both passes report on
                // the same scale.
                if ((this.avcEncoder == H264Encoder.Intel_HW ||
                    this.avcEncoder == H264Encoder.Intel_SW) &&
                    util.DirectShowUtils.appSrc != ApplicationSource.CV247Cloud)
                {
                    Transcode_Internal(segmentStartTime, segmentEndTime, chapterIndex, 1.0f, true);
                }
            }
        }

        /// <summary>
        /// Marshalled as a one-byte boolean for interop callers.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected bool IsIntelEncoderEnabled()
        {
            return this.avcEncoder == H264Encoder.Intel_HW ||
                                this.avcEncoder == H264Encoder.Intel_SW;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected bool IsElecardEncoderEnabled()
        {
            return this.avcEncoder == H264Encoder.Elecard;
        }

        /// <summary>
        /// Live streaming is off by default; the smooth-streaming graph overrides this and reads
        /// the registry per tuner.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual bool IsVideoLiveStreamingEnabled()
        {
            return false;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual bool IsAudioLiveStreamingEnabled()
        {
            return false;
        }

        /// <summary>
        /// Defaults to Optimal. High_Quality applies to Intel software, or Intel hardware when QSV
        /// is enabled in the registry; in the cloud it applies only with the 144p baseline profile.
        /// </summary>
        protected virtual void GetEncoderPerformance()
        {
            this.avcEncoderPerformance = H264EncoderPerformance.Optimal;

            if (this.avcEncoder == H264Encoder.Intel_SW ||
                (this.avcEncoder == H264Encoder.Intel_HW &&
                 util.RegistryEditor.Instance().IsIntelQSVHWEnabled()))
            {
                if (util.DirectShowUtils.appSrc != ApplicationSource.CV247Cloud ||
                   this.mp4Profile == MP4Profiles.CVLow_144p_BL)
                {
                    this.avcEncoderPerformance = H264EncoderPerformance.High_Quality;
                }
            }
        }

        #region IDisposable Members

        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            LnLog("ToAVCConvertGraph::Dispose...");

            // The guard makes repeated Dispose calls harmless, and base.Dispose still runs once
            // even if cleanup here throws.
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

            LogLn("ToAVCConvertGraph::Dispose done.");
        }

        #endregion
    }
}

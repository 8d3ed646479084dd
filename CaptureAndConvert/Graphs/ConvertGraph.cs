using System;
using System.Collections.Generic;
using System.Collections;
using System.Windows.Forms;
using System.Threading;
using System.IO;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// Base class for each different ConvertGraph class.
    /// A convert graph is responsible for creating a partial DirectShow graph for a
    /// specific combination of input video/audio file source and output audio/video file filter,
    /// i.e. sourceFilename(wmv,ASF --> WMAsfWriter --> targetFilename)
    /// </summary>
    public abstract partial class ConvertGraph : Graph
    {
        #region Member data
        bool isDisposed;                    // Object disposed?

        //--------------------------------------------------------------------------------------//
        // We use the following delegates to report the conversion process to our consumers:   //
        // the progress callback reports the transcoding progress, and the complete callback   //
        // notifies the caller when all transcoding steps are done.                             //
        OnComplete              completeCallback;
        OnTranscodingProgress   transcodingProgressCallback;
        protected string[] sourceFilename;            // Source file to convert.
        protected string   targetPath;                // Target output path.
        protected string   targetBasename;            // The file name without extension.
        protected string   targetFileExtension;       // File name extension
        protected ArrayList outputFileNames;          // Output filenames
        //--------------------------------------------------------------------------------------//
        //   The followings are used for specifying which chapters are desired for converting.  //
        protected bool isOneChapterSplicing;   // true : specified one chapter to convert; false : specified multiple chapters to convert
        protected int  desiredChapterIndex;    // valid only when  "isOneChapterSplicing = true"
        protected int  tempFileIndex;
        protected int  numberOfTargetChapters; // number of chapters specified by user

        protected StreamContent   streamContent;
        protected short           audioStreamIndex;
        protected short           videoStreamIndex;
        protected DShowFactory    pDShowFactory;        // Holds DShowUtility and DirectShow business objects.

        protected bool            useFrames;            // Whether or not we use frames or time signatures all calculations.
        protected long[]          splitPoints;          // Split points are either durations expressed in frames, or nanoseconds.
        protected bool[]          createChapters;       // Enabled segments are delimited by split points (..,false,true,..)
        protected bool            decodeSubtitle;       // For IVB files, decode subtitles or not.

        protected long            durationMediaTime;    // duration expressed in nanoseconds.
        protected long            durationFrames;       // duration expressed in frames.
        protected long            actualDurationMediaTime; //The actual duration of the file. It means no matter how much the split time points are specified,
                                                           // the content duration is a fixed constant for a certain stream. We need to store this value maybe later for some processing.
        protected int             sourceVideoFrameWidth;  // source video frame width.
        protected int             sourceVideoFrameHeight; // source video frame height.

        protected double          convertProgress;      // Percentage of files converted
        protected Thread          runThread;            // Runs the graph.
        protected int             userAspectRatioX;     // User specified aspect ratio numerator.
        protected int             userAspectRatioY;     // User specified aspect ratio denominator.
        protected uint            userVideoBitrateKBPS; // User specified video bitrate in kbps.
        protected VideoStandard   videoStandard;        // User specified video standard
        protected VideoProperty   srcVideoProperty;     // Store source video properties
        protected string          indexPath;            // Path to index  VBR aka less than max. rate.
        protected bool            isIndexDone;          // Index has been done.

        protected string                wmvProfileFile;         // Valid only when specified by client that he prefers using his own customized profile rather than the pre-defined profiles. The file extension is ".prx"
        //--------------------------------------------------------------------------------
        // The following 2 properties specify what optimal WM profile we prefer converting.
        protected WMVProfiles           wmProfile;
        protected MP4Profiles           mp4Profile;

        protected string                outputFileDelimiter;        // Delimiter for constructing output filename
        protected int                   outputFrameHeight;          // Used for resize only
        protected List<String>          fullPathToOutputFiles;      // List of full pathname of output file(s)
        protected bool                  multiPassEncode;            // We support up to 2 passes currently.
        //---------------------------------------------------------------------------------
        protected bool                  isAnalyzingDone;            // If analysis of source has been done
        //---------------------------------------------------------------------------------
        // set for some particular use cases
        protected H264EncoderPerformance  avcEncoderPerformance;       // indicate the performance factor: HIGH, BALANCE, LOW.
        protected H264EncoderRateControlMode avcEncoderRateControlMode; // CBR, VBR, LA_VBR, or ICQ
        protected string                chapterNamePostfix;          // In case of manipulating multiple chapters,
                                                                     // we need to know how to name each split chapters, we expect the pattern
                                                                     // like this : srcFilename_literal[optional_user_defined_literal]_chapter-index.extension
                                                                     // for example: VideoFileName_chapter1.avi
                                                                     //              VideoFileName_chapter2.avi
        protected H264Encoder avcEncoder;  // H264 encoder
        #endregion
        #region Properties

        /// <summary>
        /// Validates the filters used by the convert graph.
        /// </summary>
        public abstract void ValidateConvertGraphFilters();

        public bool IsAudioOnly
        {
            // Audio-only means an audio stream was found and no video stream was. -1 marks a
            // stream that was not found.
            get { return (audioStreamIndex > -1 && videoStreamIndex == -1); }
        }

        public bool IsAnalyzingDone
        {
            get { return isAnalyzingDone;  }
        }

        public bool IsIndexDone
        {
            get { return isIndexDone; }
        }

        public bool IsOneChapterSplicing
        {
            get { return isOneChapterSplicing; }
        }

        public VideoProperty SrcVideoProperty
        {
            get { return srcVideoProperty; }
        }

        public double DurationMediaTime
        {
            // The stored duration is in 100 ns reference-time units, so it is divided by
            // 10,000,000 to give seconds. For example, 50,000,000 gives 5.0.
            get { return durationMediaTime / 10000000.0; }
        }

        public long ActualDurationMediaTime
        {
            get
            {
                return this.actualDurationMediaTime;
            }
        }

        public double Progress
        {
            get { return convertProgress; }
        }

        public virtual int DivxMajorVersion
        {
            get
            {
                return 0;
            }
        }

        public H264Encoder H264EncoderInUse
        {
            get
            {
                return this.avcEncoder;
            }
            set
            {
                this.avcEncoder = value;
            }
        }

        public String ChapterNamePostfix
        {
            get
            {
                return this.chapterNamePostfix;
            }
            set
            {
                this.chapterNamePostfix = value;
            }
        }

        public H264EncoderRateControlMode AVCEncoderRateControlMode
        {
            get
            {
                return this.avcEncoderRateControlMode;
            }
            set
            {
                this.avcEncoderRateControlMode = value;
            }
        }

        public H264EncoderPerformance AVCEncoderPerformance
        {
            get
            {
                return this.avcEncoderPerformance;
            }
            set
            {
                this.avcEncoderPerformance = value;
            }
        }

        public bool MultiPassEncode
        {
            set { multiPassEncode = value; }
            get { return multiPassEncode; }
        }

        public String FullPathToOutputFile
        {
            get
            {
                // Slot 0 always exists from construction, because an empty placeholder is added
                // there.
                return fullPathToOutputFiles[0];
            }
            set
            {
                fullPathToOutputFiles[0] = value;
            }
        }

        public List<String> FullPathToOutputFiles
        {
            get
            {
                return fullPathToOutputFiles;
            }
            set
            {
                fullPathToOutputFiles = value;
            }
        }

        public int OutputFrameHeight
        {
            get { return outputFrameHeight; }
            set { outputFrameHeight = value; }
        }

        public String OutputFileDelimiter
        {
            get { return outputFileDelimiter;  }
            set { outputFileDelimiter = value; }
        }

        public WMVProfiles WMProfile
        {
            get { return wmProfile;  }
            set { wmProfile = value; }
        }
        
        public MP4Profiles MP4Profile
        {
            get { return mp4Profile;  }
            set { mp4Profile = value; }
        }

        public uint UserVideoBitrateKBPS
        {
            get { return userVideoBitrateKBPS; }
            set { userVideoBitrateKBPS = value; }
        }

        public String WmvProfileFile
        {
            get { return wmvProfileFile; }
            set { wmvProfileFile = value; }
        }

        public String IndexPath
        {
            get { return indexPath; }
            set
            {
                // Null or empty values are ignored, so the default folder taken from the source
                // file stays in place.
                if (value != null && !value.Equals(String.Empty))
                    indexPath = value;
            }
        }

        public VideoStandard OutputVideoStandard
        {
            get { return videoStandard;  }
            set { videoStandard = value; }
        }

        public int UserAspectRatioX
        {
            get { return userAspectRatioX; }
            set { userAspectRatioX = value; }
        }

        public int UserAspectRatioY
        {
            get { return userAspectRatioY; }
            set { userAspectRatioY = value; }
        }

        public int SourceVideoFrameWidth
        {
            get { return sourceVideoFrameWidth; }
        }

        public int SourceVideoFrameHeight
        {
            get { return sourceVideoFrameHeight; }
        }

        public String SourceFilename
        {
            get { return sourceFilename[0]; }
            set
            {
                // The file must exist before it is stored, otherwise a FileNotFoundException is
                // thrown.
                if (!File.Exists(value))
                    throw (new FileNotFoundException(value));

                sourceFilename[0] = value;
            }
        }

        public String[] SourceFilenames
        {
            get { return sourceFilename;}
            set
            {
                // Every file is checked before the array is stored, so a single missing file
                // leaves the previous list unchanged.
                for (int i = 0; i < value.Length; i++)
                {
                    if(!File.Exists(value[i]))
                        throw (new FileNotFoundException(value[i]));
                }
                sourceFilename = value;
            }
        }

        public String TargetPath
        {
            get { return targetPath; }
            set
            {
                if (!Directory.Exists(value))
                    throw (new DirectoryNotFoundException(value));

                targetPath = value;
            }
        }

        public String TargetFileExtension
        {
            set {
                targetFileExtension = value;
                // A leading dot is added when it is missing, so "mp4" and ".mp4" both end up as
                // ".mp4".
                if (!value.Trim().StartsWith("."))
                    targetFileExtension = "." + targetFileExtension;
            }
        }

        public String[] OutputFiles
        {
            // This returns a fresh copy, so callers cannot change the internal list through it.
            get { return (String[])outputFileNames.ToArray(typeof(String)); }
        }

        public OnComplete CompleteCallback
        {
            get { return completeCallback; }
            set { completeCallback = value; }
        }

        public bool DecodeSubtitle
        {
            get { return decodeSubtitle; }
            set { decodeSubtitle = value; }
        }

        public OnTranscodingProgress TranscodingProgressCallback
        {
            get { return transcodingProgressCallback; }
            set { transcodingProgressCallback = value; }
        }

        public bool UsingFrames
        {
            get { return useFrames; }
            set { useFrames = value; }
        }

        // A ConvertGraph uses the optional split points as the time markers in which
        // editing is desired.
        public ConvertGraph(long[] splitPoints, bool[] enabledSegments, string[] sourceFilename, String targetPath)
        {
            bool initSuccess = false;
            try
            {
                this.isDisposed = false;
                // Callbacks start out null. Both notifiers check for null before calling.
                this.completeCallback = null;  // Callers must use set which highlights argument error.
                this.transcodingProgressCallback = null;
                this.targetPath = targetPath;    // Path to output file(s).
                this.outputFileNames = new ArrayList();
                //------------------------------------------
                this.isOneChapterSplicing = true;
                this.desiredChapterIndex = -1;
                this.numberOfTargetChapters = 0;
                //-----------------------------------------
                this.streamContent = StreamContent.AudioVideo; //Assume the input stream contains audio and video by default.
                this.audioStreamIndex = -1;      // -1 : not found
                this.videoStreamIndex = -1;
                this.splitPoints = splitPoints;  // Time increment where a split is to take place.
                this.createChapters = enabledSegments;// Segment(s) set to true create chapter(s).
                this.decodeSubtitle = true;      // Decode subtitles for IVB
                this.sourceVideoFrameWidth = 0;
                this.sourceVideoFrameHeight = 0;
                this.convertProgress = 0.0;      // On no process started 0% converted.
                this.runThread = null;           // No express thread created.
                //------------------------------------
                this.userAspectRatioX = 0;
                this.userAspectRatioY = 0;
                this.userVideoBitrateKBPS = 0;
                //------------------------------------
                this.videoStandard = VideoStandard.PAL; //Set to some value in advance so that if RunGraph() is failed with exception, the came out with un-initiallized value.
                this.srcVideoProperty = new VideoProperty();
                //------------------------------------
                this.isIndexDone = false;        // Index file needed to play VBR is not done yet.
                this.wmProfile = WMVProfiles.CVSD_1pass; // We turn on WM SDK profile by default
                this.mp4Profile = MP4Profiles.CVLibrary_SD;// We turn on MP4 SDK profile by default
                this.outputFileDelimiter = "-";
                this.multiPassEncode    = false;          // By default we turn off multi-pass encoding
                this.isAnalyzingDone     = false;          // Analysis of source not done yet
                this.avcEncoderPerformance = H264EncoderPerformance.High_Quality;
                this.avcEncoderRateControlMode = H264EncoderRateControlMode.CBR;
                this.chapterNamePostfix = null;
                this.avcEncoder = H264Encoder.Intel_HW;
                this.sourceFilename    = sourceFilename;
                this.fullPathToOutputFiles = new List<String>();
                //set to default firstly , it will not equal null
                this.fullPathToOutputFiles.Add("");
                

                if (splitPoints == null)
                {
                    this.HandleRecorderException(unchecked((int)0x80004005), "Split points were not specified.");
                }

                // A chapter is the stretch between two neighbouring cut points, so n split points
                // always give n + 1 segments. For example, the points {100, 200} give three
                // segments, and the enabled flags must then hold three entries.
                if(splitPoints.Length + 1 != createChapters.Length)
                {
                    this.HandleRecorderException(unchecked((int)0x80004005), "Number of chapters and number of split points do not match.");
                }

                //--------------
                //The pattern here is designed specially for concatenating mpeg2/wmv/divx files.
                for (int i = 0; i < sourceFilename.Length; i++)
                {
                    if(!File.Exists(sourceFilename[i]))
                    {
                        this.HandleRecorderException(unchecked((int)0x80004005), 
                            "Source file " + sourceFilename[i] + " does not exist.");
                    }
                }
                // This must run after the source files are stored, because it reads only
                // sourceFilename[0] to work out the output base name and extension.
                SplitSourceFilename();

                try
                {
                    Log("Sorting split points into ascending order...");
                    // The points are sorted in place, which reorders the caller's own array as
                    // well. Segment i lies between the (i-1)-th and i-th sorted points, so the
                    // enabled flags only line up with real segments once the points are in
                    // ascending order.
                    Array.Sort(splitPoints);
                }
                catch (Exception ex)
                {
                    Log(ex.ToString());
                    throw;
                }

                LnLog("Splice points:");
                string ln = null;
                for(int i = 0; i < splitPoints.Length; i++)
                {
                    if (i + 1 == splitPoints.Length)
                        ln = String.Format("{0}", splitPoints[i]);
                    else
                        ln = String.Format("{0}, ", splitPoints[i]);
                    Log(ln);
                }
                if (ln == null)
                    Log("Empty.");

                LnLog("Desired chapters:");
                for (int i = 0; i < enabledSegments.Length; i++)
                {
                    if (i + 1 == enabledSegments.Length)
                        ln = String.Format("{0}", enabledSegments[i]);
                    else
                        ln = String.Format("{0}, ", enabledSegments[i]);
                    Log(ln);
                }
                Log("\r\n");

                // Figure out which segment to convert should we be doing a single, otherwise
                // do multiple convert.
                int count = enabledSegments.Length;
                // Every enabled segment bumps the chapter count. The desired index keeps the last
                // enabled one, so it names "the" chapter only when exactly one flag is true. For
                // example, {false, true, false} gives index 1 and count 1, while {true, false,
                // true} gives index 2 and count 2.
                for (int i = 0; i < count; i++)
                {
                    if (enabledSegments[i])
                    {
                        this.desiredChapterIndex = i;
                        this.numberOfTargetChapters++;
                    }
                }

                int chapterTotal = this.numberOfTargetChapters;
                // One-chapter mode stays on when the count is 0 or 1. With no enabled segment, the
                // desired chapter index is still -1.
                if (chapterTotal > 1)
                {
                    this.isOneChapterSplicing = false;
                }

                if (this.isOneChapterSplicing)
                {
                    Log(String.Format("Current conversion is one-chapter splicing, interested chapter index = {0}", this.desiredChapterIndex));
                }
                else
                {
                   Log(String.Format("Current conversion is multiple-chapters splicing, chapter number = {0}",          chapterTotal));
                }

                this.pDShowFactory   = new DShowFactory();

                //by default
                String firstSourcefile = this.sourceFilename[0];
                // The index folder defaults to the folder of the first source file, with a
                // trailing backslash so a file name can be added directly. The IndexPath setter
                // can later replace it, but never with null or empty.
                this.indexPath = Path.GetDirectoryName(firstSourcefile) + "\\"; //target folder
                initSuccess = true;
            }
            finally
            {
                // If any step above throws, Dispose releases whatever was already built, including
                // the DirectShow factory, so a half-built graph does not stay alive. The exception
                // still reaches the caller.
                if (!initSuccess)
                {
                    Dispose();
                }
            }
        }

        public ConvertGraph(long[] splitPoints, bool[] enabledSegments, string sourceFilename, String targetPath)
        {
            bool initSuccess = false;
            try
            {
                this.isDisposed = false;
                this.completeCallback = null;  // Callers must use set which highlights argument error.
                this.transcodingProgressCallback = null;
                this.targetPath = targetPath;    // Path to output file(s).
                this.outputFileNames = new ArrayList();
                //------------------------------------------
                this.isOneChapterSplicing = true;
                this.desiredChapterIndex = -1;
                this.numberOfTargetChapters = 0;
                //-----------------------------------------
                this.streamContent = StreamContent.AudioVideo; //Assume the input stream contains audio and video by default.
                this.audioStreamIndex = -1;      // -1 : not found
                this.videoStreamIndex = -1;
                this.splitPoints = splitPoints;  // Time increment where a split is to take place.
                this.createChapters = enabledSegments;// Segment(s) set to true create chapter(s).
                this.decodeSubtitle = true;      // Decode subtitles for IVB
                this.sourceVideoFrameWidth = 0;
                this.sourceVideoFrameHeight = 0;
                this.convertProgress = 0.0;      // On no process started 0% converted.
                this.runThread = null;           // No express thread created.
                //------------------------------------
                this.userAspectRatioX = 0;
                this.userAspectRatioY = 0;
                this.userVideoBitrateKBPS = 0;
                //------------------------------------
                this.videoStandard = VideoStandard.PAL; //Set to some value in advance so that if RunGraph() is failed with exception, the came out with un-initiallized value.
                this.srcVideoProperty = new VideoProperty();
                //------------------------------------
                this.isIndexDone = false;        // Index file needed to play VBR is not done yet.
                this.wmProfile = WMVProfiles.CVSD_1pass; // We turn on WM SDK profile by default
                this.mp4Profile = MP4Profiles.CVLibrary_SD;// We turn on MP4 SDK profile by default
                this.outputFileDelimiter = "-";
                this.multiPassEncode = false;          // By default we turn off multi-pass encoding
                this.isAnalyzingDone = false;          // Analysis of source not done yet
                this.avcEncoderPerformance = H264EncoderPerformance.High_Quality;
                this.avcEncoderRateControlMode = H264EncoderRateControlMode.CBR;
                this.chapterNamePostfix = null;
                this.avcEncoder = H264Encoder.Intel_HW;
                // This overload takes a single file but stores it as a one-element array, so
                // SourceFilename and SplitSourceFilename can always read index 0.
                this.sourceFilename = new string[1];

                if (!File.Exists(sourceFilename))
                {
                    throw (new FileNotFoundException(sourceFilename));
                }

                this.sourceFilename[0] = sourceFilename;
                this.fullPathToOutputFiles = new List<String>();
                //set to default firstly , it will not equal null
                this.fullPathToOutputFiles.Add("");

                if (splitPoints == null)
                {
                    this.HandleRecorderException(unchecked((int)0x80004005), "Split points were not specified.");
                }

                if (splitPoints.Length + 1 != createChapters.Length)
                {
                    this.HandleRecorderException(unchecked((int)0x80004005), "Number of chapters and number of split points do not match.");
                }

                //--------------
                //The pattern here is designed specially for concatenating mpeg2/wmv/divx files.
                if (!File.Exists(this.sourceFilename[0]))
                {
                    String filename = this.sourceFilename[0];
                    this.HandleRecorderException(unchecked((int)0x80004005), 
                        "Source file " + filename + " does not exist.");
                }
                // This must run after the source file is stored, because it reads only
                // sourceFilename[0] to work out the output base name and extension.
                SplitSourceFilename();

                try
                {
                    Log("Sorting split points into ascending order...");
                    // The points are sorted in place, which also reorders the caller's array. The
                    // enabled flags describe the segments between the sorted points.
                    Array.Sort(splitPoints);
                }
                catch (Exception ex)
                {
                    Log(ex.ToString());
                    throw;
                }

                LnLog("Splice points:");
                string ln = null;
                for (int i = 0; i < splitPoints.Length; i++)
                {
                    if (i + 1 == splitPoints.Length)
                        ln = String.Format("{0}", splitPoints[i]);
                    else
                        ln = String.Format("{0}, ", splitPoints[i]);
                    Log(ln);
                }
                if (ln == null)
                    Log("Empty.");

                LnLog("Desired chapters:");
                for (int i = 0; i < enabledSegments.Length; i++)
                {
                    if (i + 1 == enabledSegments.Length)
                        ln = String.Format("{0}", enabledSegments[i]);
                    else
                        ln = String.Format("{0}, ", enabledSegments[i]);
                    Log(ln);
                }
                Log("\r\n");

                // Figure out which segment to convert should we be doing a single, otherwise
                // do multiple convert.
                int count = enabledSegments.Length;
                // Each enabled segment adds one chapter, and the desired index ends up at the last
                // enabled one. This index is meaningful only when the count is 1.
                for (int i = 0; i < count; i++)
                {
                    if (enabledSegments[i])
                    {
                        this.desiredChapterIndex = i;
                        this.numberOfTargetChapters++;
                    }
                }

                int chapterTotal = this.numberOfTargetChapters;
                if (chapterTotal > 1)
                {
                    this.isOneChapterSplicing = false;
                }

                if (this.isOneChapterSplicing)
                {
                    Log(String.Format("Current conversion is one-chapter splicing, interested chapter index = {0}", this.desiredChapterIndex));
                }
                else
                {
                    Log(String.Format("Current conversion is multiple-chapters splicing, chapter number = {0}",          chapterTotal));
                }

                this.pDShowFactory   = new DShowFactory();

                //by default
                String firstSourcefile = this.sourceFilename[0];
                this.indexPath = Path.GetDirectoryName(firstSourcefile) + "\\"; //target folder
                initSuccess = true;
            }
            finally
            {
                // If construction fails part way, what was built so far is released before the
                // exception leaves the constructor.
                if (!initSuccess)
                {
                    Dispose();
                }
            }
        }

        // A ConvertGraph that does whole file conversion(no segments).
        public ConvertGraph()
        {
            bool initSuccess = false;
            try
            {
                this.pDShowFactory = new DShowFactory();
                initSuccess = true;
            }
            finally
            {
                if (!initSuccess)
                {
                    Dispose();
                }
            }
        }


        #endregion
        #region Delegate Helpers

        protected void OnTranscodingComplete()
        {
            // The callback is copied to a local first, so it cannot become null between the check
            // and the call.
            OnComplete theCallback = completeCallback;
            if (theCallback != null)
                theCallback();
        }

        protected void OnTranscodingProgress(double value)
        {
            // The callback is copied to a local first, so it cannot become null between the check
            // and the call.
            OnTranscodingProgress theCallback = transcodingProgressCallback;
            if(theCallback != null)
                theCallback(value);
        }
        #endregion
        #region Video Functions
        /// <summary>
        /// The points are re-sorted and then clamped into [0, maxValue]. For example, with maxValue
        /// 1000, the points {-5, 300, 1500} become {0, 300, 1000}. A maxValue of 0 or less leaves
        /// the upper end unclamped. Clamping can produce duplicate points, which means empty
        /// segments.
        /// </summary>
        protected void ValidateSplitPoints(long maxValue)
        {
            LnLog("ValidateSplitPoints...");

            try
            {
                //Sort splitpoints into increasing order where needed.
                Log("Sorting points in ascending order.");
                Array.Sort(this.splitPoints);
            }
            catch (Exception sortEX)
            {
                Log(sortEX.ToString());
                throw;
            }
            
            for (int i = 0; i < this.splitPoints.Length; i++)
            {
                if (this.splitPoints[i] <= 0)
                {
                    this.splitPoints[i] = 0;
                }

                // A non-positive maximum stands for an unknown duration, so only the lower bound
                // is applied.
                if (maxValue > 0)
                {
                    if (this.splitPoints[i] >= maxValue)
                    {
                        this.splitPoints[i] = maxValue;
                    }
                }

                Log(String.Format("splitPoints[{0}] = {1}", i, this.splitPoints[i]));
            }
        }        
        #endregion
        #region File IO Functions
        //---------
        //Notes:
        // Only the first source filename is used here.
        protected void SplitSourceFilename()
        {
            string revSource = sourceFilename[0];
            if (revSource == null)
            {
                Log("Source filename is null.");
                return;
            }

            int pos2 = revSource.LastIndexOf(".");
            // A position of 0 means the only dot is the first character. That case, like no dot at
            // all, falls back to the AVI extension and keeps the whole source string as the base
            // name.
            if( pos2 <= 0)
            {
                targetFileExtension = Constants.FILE_EXTENSION_AVI;
                targetBasename = sourceFilename[0];
            }
            else
            {
                string ext = sourceFilename[0];
                // The extension is cut from the full path string and keeps its leading dot. For
                // example, "C:\v\clip.mpg" gives ".mpg" and the base name "clip".
                targetFileExtension = ext.Substring(pos2);
                string srcFileNameWithoutPath = Path.GetFileName(sourceFilename[0]);
                targetBasename = srcFileNameWithoutPath;
                targetBasename = Path.GetFileNameWithoutExtension(srcFileNameWithoutPath);
            }

            String srcFile = sourceFilename[0];
            Log(String.Format("Source Video Filename: [{0}]", srcFile));
            Log(String.Format("File Extension Name: {0}", targetFileExtension));
            Log(String.Format("File Base Name: {0}", targetBasename));
        }

        /// <summary>
        /// Returns the full path of the n-th output file (1-based). If none was specified,
        /// a unique name is built from the target path, base name and a new GUID.
        /// </summary>
        /// <param name="n"></param>
        /// <returns></returns>
        protected virtual String GetTargetFilename(int n)
        {
            String fullPathToOutputFile;
            if (this.fullPathToOutputFiles.Count >= n) 
            {
                if (!String.IsNullOrEmpty(this.fullPathToOutputFiles[n - 1]))
                {
                    fullPathToOutputFile = this.fullPathToOutputFiles[n - 1];
                }
                else
                {
                    Guid newFileGuid = Guid.NewGuid();
                    fullPathToOutputFile = Path.Combine(
                         targetPath, targetBasename)
                    + this.outputFileDelimiter + n + this.outputFileDelimiter + newFileGuid.ToString() + targetFileExtension;
                }
            }
            else
            {
                Guid newFileGuid = Guid.NewGuid();
                fullPathToOutputFile = Path.Combine(
                     targetPath, targetBasename)
                + this.outputFileDelimiter + n + this.outputFileDelimiter + newFileGuid.ToString() + targetFileExtension;
            }
            return fullPathToOutputFile;
        }

        protected override void Dispose(bool disposing)
        {
            LnLog("ConvertGraph::Dispose...");
            if (!isDisposed)
            {
                try
                {
                    if (disposing)
                    {
                        // Setting the stop flag first lets the run loop see it before the thread
                        // is joined. The short sleep gives the loop a chance to notice the flag.
                        this.isStopping = true;
                        // Wait for the conversion thread to complete.
                        Thread.Sleep(500);
                        if (this.runThread != null)
                        {
                            Log("runThread is not NULL, abort it...");
                            try
                            {
                                Log("ConvertGraph: wait for runThread to exit...");

                                // Join has no timeout here, so Dispose blocks until the run thread
                                // has fully returned. Any exception from the join is ignored so
                                // that cleanup can continue.
                                this.runThread.Join();
                            }
                            catch (System.Exception)
                            {
                            }
                            this.runThread= null;
                            Log("ConvertGraph: runThread is aborted");
                        }
                    }

                    DShowFactory dsFactory = this.pDShowFactory ;
                    if (dsFactory != null)
                    {
                        // Temporary graph files are removed before the factory itself is disposed,
                        // since their removal goes through the factory's utility object.
                        dsFactory.DShowUtility.RemoveTempGraphFiles();
                        this.pDShowFactory.Dispose();
                    }
                }
                finally
                {
                    // The base class cleanup runs even if thread shutdown or factory disposal
                    // throws.
                    base.Dispose(disposing);
                }
            }
            // The state is set to Disposed on every call. RunEnd treats this state as an abort, so
            // a run that finishes after Dispose does not report completion.
            this.isDisposed =  true;
            this.graphState = GraphState.Disposed;
            LogLn("ConvertGraph::Dispose done.");
        }
        #endregion
        #region Utility Functions
        /// <summary>Set the pixel aspect ratio in ASF output file header.</summary>
        protected virtual void SetPixelARInASFHeader()
        {
        }

        /// <summary>Set the pixel aspect ratio in ASF output file data units.</summary>
        protected virtual void SetPixelARInASFDataUnitExtension()
        {

        }

        protected virtual void StartGraph()
        {
            // A negative HRESULT from the factory means the graph did not start, and it is raised
            // as a recorder exception.
            int hr = this.pDShowFactory.StartGraph();
            if(hr<0)
                this.HandleRecorderException(hr, "Encountered an exception whilst starting to run graph.");

        }

        /// <summary>
        /// Completion is reported only when the graph was not aborted, in error or disposed. In
        /// that case progress is forced to 1.0, the progress callback fires, the state becomes
        /// Complete, and then the complete callback fires, in that order. Otherwise nothing is
        /// reported, and an exception is raised only when throwException is true.
        /// </summary>
        protected virtual void RunEnd(bool throwException)
        {
            OnComplete utilityCompleteCallback;
            OnTranscodingProgress utilityProgressCallback;

            GraphState tempState = this.graphState;
            if (tempState == GraphState.Aborting 
                ||
                tempState == GraphState.Error
                ||
                tempState == GraphState.Disposed
                )
            {
                if (throwException)
                {
                    this.HandleRecorderException(unchecked((int)0x80004005), "Encountered a fatal transcoding error or user abortion!", 0, 0);
                }
            }
            else
            {
                // Update progress
                convertProgress = 1.0;
                // Each callback is copied to a local before the null check, so a setter clearing
                // it on another thread cannot cause a call through null.
                utilityProgressCallback = this.transcodingProgressCallback;
                if (utilityProgressCallback != null)
                    utilityProgressCallback(1.0);
                this.graphState = GraphState.Complete;

                // Call any notification callback.
                utilityCompleteCallback = this.completeCallback;
                if (utilityCompleteCallback != null)
                    utilityCompleteCallback();
            }
        }

        /// <summary>Stop the DirectShow filter graph on a separate thread, waiting at most the given time.
        /// This is not the same as Dispose(): it does not clean up the convert registration data and connected resources.
        /// </summary>
        protected virtual void StopGraph(int millisecondsTimeout)
        {
            // Stopping runs on its own thread so that a stop which hangs cannot block the caller
            // past the timeout. If the join times out, the stop thread is left running and only a
            // log line records it.
            Thread threadStopGraph = ThreadFactory.CreateThread(new ThreadStart(this.StopGraph));
            threadStopGraph.Start();
            if (!threadStopGraph.Join(millisecondsTimeout))
            {
                Log(String.Format("StopGraph did not response in {0} milliseconds.", millisecondsTimeout.ToString()));
            }
        }

        protected virtual void StopGraph()
        {
            // A negative HRESULT from the factory means failure and is raised through the recorder
            // exception path.
            int hr = this.pDShowFactory.StopGraph();
            if (hr < 0)
                this.HandleRecorderException(hr, "Could not stop the graph.");
        }

        protected override void HandleRecorderException(int hr, string errMsg, int eventCode, int errorCode)
        {
            // A network error reported by the graph event replaces the caller's message, so users
            // see the actual cause of the failure.
            if (this.pDShowFactory.DShowUtility.IsDShowCodeNetworkError(eventCode, errorCode))
                errMsg = "Operation aborted because of a network error!";
            // Call our base
            base.HandleRecorderException(hr, errMsg, eventCode, errorCode);
        }

        protected override void HandleRecorderException(int hr, string errMsg)
        {
            base.HandleRecorderException(hr, errMsg);
        }

        /// <summary>
        /// The base run only marks the graph Running and resets progress to 0. Derived graphs build
        /// and run the actual pipeline after this call.
        /// </summary>
        protected override void Run(object runThreadEvent)
        {
            LnLog("ConvertGraph::Run...");
            this.graphState = GraphState.Running;
            this.convertProgress = 0.0;
        }
        #endregion
        protected bool HasAudioAndVideo()
        {
            return (this.streamContent == StreamContent.AudioVideo ? true : false);
        }

        protected bool HasAudioOnly()
        {
            return (this.streamContent == StreamContent.Audio ? true : false);
        }

        protected bool HasVideoOnly()
        {
            return (this.streamContent == StreamContent.Video ? true : false);
        }
    }
}

/*
 * Wraps one playback graph per opened file behind a single player object. Open picks a graph class
 * from the file extension (asking a detector for the encoding of .ts files), configures it, builds
 * it, and falls back to an intelligent-connection graph when a specific build throws or, if the
 * registry preset allows, when the extension is unknown. A successful Open starts the graph and
 * pauses it, or plays it when autoRun was given. Transport, seek, rate, pitch and index members
 * then forward to the one playbackGraph field, mostly returning defaults when it is null, while
 * cached duration and position fields are refreshed from it. Errors are logged and raised as
 * VelreZaException through HandleError, and Open with an empty path or Dispose tears the graph
 * down.
 */
using System;
using System.Collections;
using System.IO;
using Microsoft.Win32;

namespace ElvaRia.VelreZa
{
    /// <summary>
    /// Holds at most one graph at a time. The loaded flag, not just a non-null playbackGraph, gates
    /// the transport methods, and a new file can be opened only after the current one is unloaded.
    /// </summary>
    public class CVEditPlayer: IDisposable
    {
        /// <summary>
        /// HRESULT codes passed to HandleError; they travel inside the thrown VelreZaException and
        /// are written to the log in hex.
        /// </summary>
        private const int E_FAIL = unchecked((int)0x80004005);
        private const int E_NOINTERFACE = unchecked((int)0x80004002);
        private const int E_UNEXPECTED = unchecked((int)0x8000FFFF);

        /// <summary>
        /// Static, so every player instance shares it. Each constructor overwrites it, and the
        /// registry preset read during construction depends on its value at that moment.
        /// </summary>
        public static ApplicationSource appSrc;
        /// <summary>
        /// The single graph that all forwarding members talk to. It is null before Open, after a
        /// failed build, and after unload or Dispose.
        /// </summary>
        private PlaybackGraph playbackGraph = null;
        private string videoPath;
        private bool autoRun;
        /// <summary>
        /// Window handle kept as an int and wrapped in an IntPtr for the graph's preview window
        /// during Open, so it must be set before Open to take effect.
        /// </summary>
        private int owner = 0;
        private double duration          = 0.0;
        /// <summary>
        /// Duration in the graph's reference units, filled in by Open; duration holds the same
        /// value in seconds.
        /// </summary>
        private long durationInRefTime   = 0;
        private double currentPosition   = 0.0;
        /// <summary>
        /// Cached position, refreshed on every read of the position properties and by seeks;
        /// currentPosition holds its value in seconds.
        /// </summary>
        private long currentPositionIn100NanoSec = 0;
        private long avgTimePerFrame    = 0;
        private bool disposed = false;
        /// <summary>
        /// Set only after Open has started the graph; cleared by UnLoad and Dispose.
        /// </summary>
        private bool loaded = false;
        private bool intelligentConnection = false;
        /// <summary>
        /// Tracked locally by Pause, Play and Stop and never read back from the graph;
        /// GetGraphState reports the graph's own state instead.
        /// </summary>
        private PlayerState state = PlayerState.stopped;
        private FileFormat fileFormat;
        private double playbackRate;
        private bool usePitchShift = false;
        /// <summary>
        /// Null means each Open places the index files in the source video's directory.
        /// </summary>
        private string indexPath = null;
        private OnCVEditPlayerEvent cvEditPlayerEventCallback;
        private OnCVEditPlayerFailure cvEditPlayerFailureCallback;

        /// <summary>
        /// Sets the shared application source before reading the registry preset, because the
        /// preset's key and value names depend on it.
        /// </summary>
        public CVEditPlayer(string videoPath, bool autoRun, ApplicationSource appSrc)
        {
            this.videoPath = videoPath;
            this.autoRun = autoRun;

            CVEditPlayer.appSrc = appSrc;

            intelligentConnection = UseIntelligentConnectionPreset();
        }

        /// <summary>
        /// Same as the other constructor, but it resets the shared application source to DVR, which
        /// also changes it for instances that already exist.
        /// </summary>
        public CVEditPlayer(string videoPath, bool autoRun)
        {
            this.videoPath = videoPath;
            this.autoRun = autoRun;

            appSrc = ApplicationSource.DVR;

            intelligentConnection = UseIntelligentConnectionPreset();
        }

        /// <summary>
        /// The disposed flag makes repeated calls skip releasing the graph. Both the disposing and
        /// non-disposing paths release the graph and clear loaded.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                LnLog("CVEditPlayer::Dispose...");

                if (playbackGraph != null)
                {
                    playbackGraph.Dispose();
                }
                playbackGraph = null;
                loaded = false;
            }
            disposed = true;

            LogLn("CVEditPlayer::Dispose done.");
        }

        /// <summary>
        /// Releases the graph through the protected overload, then tells the garbage collector that
        /// no finalization is needed for this object.
        /// </summary>
        public virtual void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// HandleError throws when there is no graph, so the graph call below is reached only when
        /// a graph exists.
        /// </summary>
        public bool IsGraphStateIntermediate()
        {
            if (playbackGraph == null)
            {
                Log("Graph controller has a NULL reference");
                HandleError(E_NOINTERFACE, "playbackGraph has a NULL reference");
            }

            return playbackGraph.IsGraphStateIntermediate();
        }

        /// <summary>
        /// The path must not be null. A second Open while a file is loaded logs and returns without
        /// touching the current graph. Each extension branch below repeats one sequence: set the
        /// format, create the graph, copy the pitch-shift flag, source path, index path and preview
        /// window, then build. If the build throws, the graph is discarded and the intelligent
        /// fallback is built instead.
        /// </summary>
        public void Open(string videoPath)
        {
            string ext = null;
            VideoFormatDetector videoFormatDetector = null;
            VideoFormat format;

            Exception qtException = null, wmvException = null, tsException = null,
                      dvrmsException = null, wtvException = null, mpegException = null, aviException = null;

            LnLog("***********************************************************");
            LnLog("Open...");
            LnLog(String.Format("Source file: {0}", videoPath));

            // An empty path means unload. UnLoad throws VelreZaException when nothing is loaded.
            if (videoPath.Equals(String.Empty))
            {
                UnLoad();
                return;
            }

            // There is only one playback graph available for use
            if (loaded)
            {
                Log("There is one playback graph built already, Unload it before create a new one");
                return;
            }

            // A missing file throws here, so nothing below runs for a bad path.
            if (File.Exists(videoPath) == false)
            {
                HandleError(E_FAIL, "Could not find source video file");
            }

            // If the source file is Quick Time
            //--------------------------------------
            // Build QuickTime playback graph
            this.videoPath = videoPath;
            // Path.GetExtension keeps the leading dot and returns "" for a name without one. An
            // empty extension matches no list and falls to the intelligent-connection branch.
            // Lowercasing below makes "CLIP.MOV" match ".mov".
            ext = Path.GetExtension(this.videoPath);
            // The lists are checked in this order, so an extension found in two lists would take
            // the first branch. ".m2ts", for example, is only in the MPEG list and reaches the
            // MPEG branch, not the TS one.
            if (((IList)GetSupportedQTExtensions()).Contains(ext.ToLower()))
            {
                fileFormat = FileFormat.qt;

                LnLog("Quick Time media file is detected.");

                playbackGraph = new QTPlaybackGraph();

                playbackGraph.UsePitchShift = usePitchShift;
                playbackGraph.SourceVideoFullPath = this.videoPath;
                // Example: for D:\clips\a.mov with no index path set, the graph gets D:\clips\
                // (the directory plus a trailing backslash).
                if (indexPath == null)
                {
                    playbackGraph.IndexPath = Path.GetDirectoryName(videoPath) + "\\";
                }
                else
                {
                    playbackGraph.IndexPath = indexPath;
                }
                // owner is read at this point, so a later change to Owner does not move a graph
                // that is already built.
                IntPtr hWnd = new IntPtr(owner);
                playbackGraph.PreviewWindow = hWnd;

                try
                {
                    // The event callback is attached only after Build succeeds; the fallback built
                    // in the catch does not get it here.
                    playbackGraph.Build();
                    playbackGraph.EventCallback = new OnCVEditPlayerEvent(this.OnDShowEvent);
                }
                catch (Exception e)
                {
                    qtException = e;
                    Log(String.Format("Encountered an exception in building Quick Time video playback graph.\r\n{0}", qtException.ToString()));
                    // The failed graph is released and the field cleared before the fallback is
                    // built, so the fallback assigns playbackGraph anew.
                    DisposePlaybackGraph();
                    BuildIntelliGraph();
                }

                // Duration comes from whichever graph playbackGraph holds after the try: the
                // specific graph or its fallback.
                durationInRefTime = playbackGraph.DurationRef;
                duration = (double)durationInRefTime / (double)CVEditPlayerConstants.ONE_HUNDRED_NANO_SEC;
			}

            // If the source file is Windows media
            //------------------------------------
            // Build Windows media playback graph
            else if (((IList)GetSupportedWMExtensions()).Contains(ext.ToLower()))
            {
                fileFormat = FileFormat.wmv;

                LnLog("Windows media file is detected.");

                playbackGraph = new WMVPlaybackGraph();

                playbackGraph.UsePitchShift = usePitchShift;
                playbackGraph.SourceVideoFullPath = this.videoPath;
                if (indexPath == null)
                {
                    playbackGraph.IndexPath = Path.GetDirectoryName(videoPath) + "\\";
                }
                else
                {
                    playbackGraph.IndexPath = indexPath;
                }
                IntPtr hWnd = new IntPtr(owner);
                playbackGraph.PreviewWindow = hWnd;

                try
                {
                    playbackGraph.Build();
                    playbackGraph.EventCallback = new OnCVEditPlayerEvent(this.OnDShowEvent);
                }
                catch (Exception e)
                {
                    wmvException = e;
                    Log(String.Format("Encountered an exception in building Windows media video playback graph.\r\n{0}", wmvException.ToString()));
                    DisposePlaybackGraph();
                    BuildIntelliGraph();
                }

                durationInRefTime = playbackGraph.DurationRef;
                duration = (double)durationInRefTime / (double)CVEditPlayerConstants.ONE_HUNDRED_NANO_SEC;
            }

            // If the source file is TS
            //--------------------------------
            // Build TS playback graph
            else if (((IList)GetSupportedTsExtensions()).Contains(ext.ToLower()))
            {
                fileFormat = FileFormat.ts;

                LnLog("Transport stream file is detected.");

                // The .ts extension alone does not choose a graph; the detector is asked for the
                // stream's video encoding and is released right after. mpeg2 uses the same class
                // as the MPEG branch, h264 uses TSH264PlaybackGraph, and any other result throws
                // before configuration starts.
                videoFormatDetector = new VideoFormatDetector();
                videoFormatDetector.SourceVideoFullPath = videoPath;
                format = videoFormatDetector.GetTSVideoEncodingFormat();
                videoFormatDetector.Dispose();
                LogLn(String.Format("Video encoding format: {0}", Enum.GetName(typeof(VideoFormat), format)));

                if (format == VideoFormat.mpeg2)
                {
                    playbackGraph = new PSMpeg2PlaybackGraph();
                }
                else if (format == VideoFormat.h264)
                {
                    playbackGraph = new TSH264PlaybackGraph();
                }
                else
                {
                    HandleError(E_FAIL, String.Format("Unsupported transport stream video format is detected: {0}", Enum.GetName(typeof(VideoFormat), format)));
                }
                // Reached only with a graph, because the final else above throws.
                playbackGraph.UsePitchShift = usePitchShift;
                playbackGraph.SourceVideoFullPath = this.videoPath;
                if (indexPath == null)
                {
                    playbackGraph.IndexPath = Path.GetDirectoryName(videoPath) + "\\";
                }
                else
                {
                    playbackGraph.IndexPath = indexPath;
                }
                IntPtr hWnd = new IntPtr(owner);
                playbackGraph.PreviewWindow = hWnd;

                try
                {
                    playbackGraph.Build();
                    playbackGraph.EventCallback = new OnCVEditPlayerEvent(this.OnDShowEvent);
                }
                catch (Exception e)
                {
                    tsException = e;
                    Log(String.Format("Encountered an exception in building TS playback graph.\r\n{0}", tsException.ToString()));
                    DisposePlaybackGraph();
                    BuildIntelliGraph();
                }

                durationInRefTime = playbackGraph.DurationRef;
                duration = (double)durationInRefTime / (double)CVEditPlayerConstants.ONE_HUNDRED_NANO_SEC;
            }
            // If the source file is Dvr-ms
            //-------------------------------------
            // Build Dvr-ms  playback graph
            else if (((IList)GetSupportedDvrmsExtensions()).Contains(ext.ToLower()))
            {
                fileFormat = FileFormat.dvrms;

                LnLog("Dvr-ms file is detected.");

                playbackGraph = new DvrmsPlaybackGraph();

                playbackGraph.UsePitchShift = usePitchShift;
                playbackGraph.SourceVideoFullPath = this.videoPath;
                if (indexPath == null)
                {
                    playbackGraph.IndexPath = Path.GetDirectoryName(videoPath) + "\\";
                }
                else
                {
                    playbackGraph.IndexPath = indexPath;
                }
                IntPtr hWnd = new IntPtr(owner);
                playbackGraph.PreviewWindow = hWnd;

                try
                {
                    playbackGraph.Build();
                    playbackGraph.EventCallback = new OnCVEditPlayerEvent(this.OnDShowEvent);
                }
                catch (Exception e)
                {
                    dvrmsException = e;
                    Log(String.Format("Encountered an exception in building Dvr-ms playback graph.\r\n{0}", dvrmsException.ToString()));
                    DisposePlaybackGraph();
                    BuildIntelliGraph();
                }

                durationInRefTime = playbackGraph.DurationRef;
                duration = (double)durationInRefTime / (double)CVEditPlayerConstants.ONE_HUNDRED_NANO_SEC;
            }

            // If the source file is Wtv
            //-------------------------------------
            // Build Wtv  playback graph
            else if (((IList)GetSupportedWtvExtensions()).Contains(ext.ToLower()))
            {
                // WTV sources report the dvrms value through VideoFileFormat.
                fileFormat = FileFormat.dvrms;

                LnLog("WTV file is detected.");

                playbackGraph = new WtvPlaybackGraph();

                // Pitch shift is forced off for WTV. Because usePitchShift is copied back from the
                // graph after the branches, it stays off after this Open and the AudioPitch setter
                // will throw.
                playbackGraph.UsePitchShift = false;
                playbackGraph.SourceVideoFullPath = this.videoPath;
                if (indexPath == null)
                {
                    playbackGraph.IndexPath = Path.GetDirectoryName(videoPath) + "\\";
                }
                else
                {
                    playbackGraph.IndexPath = indexPath;
                }
                IntPtr hWnd = new IntPtr(owner);
                playbackGraph.PreviewWindow = hWnd;

                try
                {
                    playbackGraph.Build();
                    playbackGraph.EventCallback = new OnCVEditPlayerEvent(this.OnDShowEvent);
                }
                catch (Exception e)
                {
                    wtvException = e;
                    Log(String.Format("Encountered an exception in building WTV playback graph.\r\n{0}", wtvException.ToString()));
                    DisposePlaybackGraph();
                    BuildIntelliGraph();
                }

                durationInRefTime = playbackGraph.DurationRef;
                duration = (double)durationInRefTime / (double)CVEditPlayerConstants.ONE_HUNDRED_NANO_SEC;
            }
            // If the source file is Mpg
            //-------------------------------------
            // Build Mpg video playback graph
            else if (((IList)GetSupportedMpegExtensions()).Contains(ext.ToLower()))
            {
                fileFormat = FileFormat.mpg;

                LnLog("Mpeg file is detected.");

                playbackGraph = new PSMpeg2PlaybackGraph();

                playbackGraph.UsePitchShift = usePitchShift;
                playbackGraph.SourceVideoFullPath = this.videoPath;
                if (indexPath == null)
                {
                    playbackGraph.IndexPath = Path.GetDirectoryName(videoPath) + "\\";
                }
                else
                {
                    playbackGraph.IndexPath = indexPath;
                }
                IntPtr hWnd = new IntPtr(owner);
                playbackGraph.PreviewWindow = hWnd;

                try
                {
                    playbackGraph.Build();
                    playbackGraph.EventCallback = new OnCVEditPlayerEvent(this.OnDShowEvent);
                }
                catch (Exception e)
                {
                    mpegException = e;
                    Log(String.Format("Encountered an exception in building MPEG playback graph.\r\n{0}", mpegException.ToString()));
                    DisposePlaybackGraph();
                    BuildIntelliGraph();
                }

                durationInRefTime = playbackGraph.DurationRef;
                duration = (double)durationInRefTime / (double)CVEditPlayerConstants.ONE_HUNDRED_NANO_SEC;
            }
            // If the source file is AVI
            // -------------------------------------
            // Build Avi playback graph
            else if (((IList)GetSupportedAviExtensions()).Contains(ext.ToLower()))
            {
                fileFormat = FileFormat.avi;

                LnLog("AVI file is detected.");

                playbackGraph = new AVIPlaybackGraph();

                playbackGraph.UsePitchShift = usePitchShift;
                playbackGraph.SourceVideoFullPath = this.videoPath;
                if (indexPath == null)
                {
                    playbackGraph.IndexPath = Path.GetDirectoryName(videoPath) + "\\";
                }
                else
                {
                    playbackGraph.IndexPath = indexPath;
                }
                IntPtr hWnd = new IntPtr(owner);
                playbackGraph.PreviewWindow = hWnd;

                try
                {
                    playbackGraph.Build();
                    playbackGraph.EventCallback = new OnCVEditPlayerEvent(this.OnDShowEvent);
                }
                catch (Exception e)
                {
                    aviException = e;
                    Log(String.Format("Encountered an exception in building AVI playback graph.\r\n{0}", aviException.ToString()));
                    DisposePlaybackGraph();
                    BuildIntelliGraph();
                }

                durationInRefTime = playbackGraph.DurationRef;
                duration = (double)durationInRefTime / (double)CVEditPlayerConstants.ONE_HUNDRED_NANO_SEC;
            }
            //----------------------------------
            // Build intelli playback graph
            else
            {
                // Reached for any extension not in the lists, including an empty one.
                LnLog("All failed. Try intelligent connection...");

                // The registry preset read at construction decides whether unknown formats are
                // tried at all; when it is off, the call below throws.
                if (intelligentConnection)
                {
                    Log("Editor playback mode is set to use intelligent connection");
                    BuildIntelliGraph();

                    durationInRefTime = playbackGraph.DurationRef;
                    duration = (double)durationInRefTime / (double)CVEditPlayerConstants.ONE_HUNDRED_NANO_SEC;
                }
                else
                {
                    HandleError(E_FAIL, String.Format("Unsupported video format is detected: {0}", ext));
                }
            }

            // Covers the case where no branch or fallback left a graph behind.
            if (playbackGraph == null)
            {
                HandleError(E_FAIL, "Could not create a playback filter graph.");
            }
            // Copying the flag back lets the graph override the requested pitch shift, as the WTV
            // branch does.
            usePitchShift = playbackGraph.UsePitchShift;

            // loaded must be true before Pause, which otherwise returns early. So the graph is
            // started, marked loaded and left paused, and it runs only when autoRun was given.
            playbackGraph.Start();
            loaded = true;
            Pause();
            LogLn("Open done.");

            if (autoRun)
            {
                Play();
            }
        }

        /// <summary>
        /// Like Play, this does nothing except log a line when no file is loaded.
        /// </summary>
        public void Pause()
        {
            if (!loaded)
            {
                Log("Video is not loaded.");
                return;
            }

            playbackGraph.Pause();
            state = PlayerState.paused;
        }

        public void Play()
        {
            if (!loaded)
            {
                Log("Video is not loaded.");
                return;
            }

            playbackGraph.Run();
            state = PlayerState.playing;
        }

        /// <summary>
        /// Has no loaded check; it works whenever a graph object exists.
        /// </summary>
        public void RepaintRenderer()
        {
			if (playbackGraph != null)
			{
				playbackGraph.RepaintRenderer();
			}
        }

        /// <summary>
        /// Returns quietly when nothing is loaded or the player is already stopped. After stopping,
        /// the cached positions are reset to zero without reading the graph.
        /// </summary>
        public void Stop()
        {
            LnLog("CVEditPlayer::Stop...");

            if (!loaded)
            {
                Log("Video is not loaded.");
                return;
            }
            if (state == PlayerState.stopped)
            {
                Log("Player is stopped already, return");
                return;
            }
            playbackGraph.Stop();
            state = PlayerState.stopped;

            currentPosition = 0.0;
            currentPositionIn100NanoSec = 0;

            LogLn("CVEditPlayer::Stop done.");
        }

        /// <summary>
        /// Reports Init when there is no graph, that is, before Open or after unload.
        /// </summary>
        public CVEditPlayerGraphState GetGraphState()
        {
            CVEditPlayerGraphState state = CVEditPlayerGraphState.Init;
            if (playbackGraph != null)
            {
                state = playbackGraph.State;
            }
            return state;
        }

        /// <summary>
        /// Ignored when there is no graph, so it only has an effect after Open.
        /// </summary>
        public void UseIndexFile(bool enableIndex)
        {
            if (playbackGraph != null)
            {
                playbackGraph.UseIndexFile(enableIndex);
            }
        }

        /// <summary>
        /// The frame count is passed straight to the graph; a loaded graph is required.
        /// </summary>
        public void StepFrames(int lFrames)
        {
            if (!loaded)
            {
                Log("Video is not loaded.");
                return;
            }
            if (playbackGraph != null)
            {
                playbackGraph.StepFrames(lFrames);
            }
        }

        /// <summary>
        /// Does nothing when there is no graph.
        /// </summary>
        public void GrabAScreenImage(string fullPathToOutputFile)
        {
            if (playbackGraph != null)
            {
                playbackGraph.GrabAScreenImage(fullPathToOutputFile);
            }
        }

        /// <summary>
        /// Stored for callers. Open attaches its own handler, OnDShowEvent, to the graph rather
        /// than this delegate.
        /// </summary>
        public OnCVEditPlayerEvent CVEditPlayerEventCallback
        {
            get
            {
                return cvEditPlayerEventCallback;
            }
            set
            {
                cvEditPlayerEventCallback = value;
            }
        }
        public OnCVEditPlayerFailure CVEditPlayerFailureCallback
        {
            get
            {
                return cvEditPlayerFailureCallback;
            }
            set
            {
                cvEditPlayerFailureCallback = value;
            }
        }

		public int Owner
		{
			get
			{
				return owner;
			}
			set
			{
				this.owner = value;
			}
		}

		/// <summary>
		/// Recomputes seconds from the reference duration cached at Open without querying the
		/// graph, so it keeps its last value after unload.
		/// </summary>
		public double Duration
		{
			get
			{
				duration = (double)durationInRefTime / (double)CVEditPlayerConstants.ONE_HUNDRED_NANO_SEC;
				return duration;
			}
		}

		/// <summary>
		/// Reads the graph directly and updates the cache, so a graph must exist.
		/// </summary>
		public long DurationInRefTime
		{
			get
			{
				durationInRefTime = playbackGraph.DurationRef;
				return durationInRefTime;
			}
		}

		/// <summary>
		/// Reading refreshes both cached fields, and gives zero when there is no graph. Setting
		/// converts seconds to reference units with Convert.ToInt64, which rounds to the nearest
		/// value with ties to even (a product of 12.5 becomes 12), then seeks. Setting needs a
		/// graph.
		/// </summary>
		public double CurrentPosition
		{
			get
			{
				if (playbackGraph != null)
				{
					this.currentPositionIn100NanoSec = playbackGraph.CurrentRefPosition;
					currentPosition = this.ToSecond(currentPositionIn100NanoSec);
				}
				else
				{
					currentPositionIn100NanoSec = 0;
					currentPosition = 0.0;
				}
				return currentPosition;
			}
			set
			{
				long lPosition = this.To100NanoSecond(value);
				SeekTo(lPosition);
			}
		}

        /// <summary>
        /// The setter compares against the cached value from the last read or seek, not the live
        /// graph position, so assigning that same value again does not seek.
        /// </summary>
        public long CurrentPositionIn100NanoSec
        {
			get
			{
                if (playbackGraph != null)
                {
					currentPositionIn100NanoSec = playbackGraph.CurrentRefPosition;
					currentPosition = this.ToSecond(currentPositionIn100NanoSec);
                }
                else
                {
                    currentPositionIn100NanoSec = 0;
                    currentPosition = 0.0;
                }
				return currentPositionIn100NanoSec;
            }
			set
			{
				if (this.currentPositionIn100NanoSec != value)
				{
					SeekTo(value);
				}
			}

        }

        /// <summary>
        /// Returns zero when there is no graph. The local variable hides the field of the same
        /// name.
        /// </summary>
        public long AverageTimePerFrame
        {
            get
            {
                long avgTimePerFrame;
                if (playbackGraph != null)
                {
                    avgTimePerFrame = playbackGraph.AverageTimePerFrame;
                }
                else
                {
                    avgTimePerFrame = 0;
                }
                return avgTimePerFrame;
            }
        }

        public PlayerState State
        {
            get
            {
                return state;
            }
        }

        /// <summary>
        /// The getter returns the value read back from the graph after the last set, so it reflects
        /// the rate the graph accepted. With no graph the request is only logged and the cached
        /// rate stays as it was, starting at 0.0.
        /// </summary>
        public double PlaybackRate
        {
            get
            {
                return playbackRate;
            }
            set
            {
                LnLog(String.Format("Start to set playback rate to {0}...", value));

                if (playbackGraph != null)
                {
                    playbackGraph.PlaybackRate = value;
                    this.playbackRate = playbackGraph.PlaybackRate;
                }
                else
                {
                    LogLn("playbackGraph has a null reference. Could not change playback rate.");
                }
            }
        }

        public FileFormat VideoFileFormat
        {
            get
            {
                return fileFormat;
            }
        }

        /// <summary>
        /// The getter returns 0.0 when there is no graph. The setter throws unless pitch shift is
        /// on, and when it is on but no graph exists, the value is dropped.
        /// </summary>
        public double AudioPitch
        {
            get
            {
                double p;
                if (playbackGraph != null)
                {
                    p = playbackGraph.AudioPitch;
                }
                else
                {
                    p = 0.0;
                }
                return p;
            }
            set
            {
                if (usePitchShift)
                {
                    if (playbackGraph != null)
                    {
                        playbackGraph.AudioPitch = value;
                    }
                }
                else
                {
                    HandleError(E_UNEXPECTED, "Audio pitch cannot be set unless pitch shift is enabled.");
                }
            }
        }

        /// <summary>
        /// Must be set while nothing is loaded, because it throws otherwise. Open then applies the
        /// value to the next graph it builds.
        /// </summary>
        public bool UsePitchShift
        {
            get
            {
                return usePitchShift;
            }
            set
            {
                if (loaded)
                {
                    HandleError(E_UNEXPECTED, "Pitch shift cannot be enabled while graph is still loaded.");
                }
                usePitchShift = value;
                if (playbackGraph != null)
                {
                    playbackGraph.UsePitchShift = value;
                }
            }
        }

        /// <summary>
        /// Zero when there is no graph; otherwise the graph's own indexing progress.
        /// </summary>
        public float IndexProgress
        {
            get
            {
                float progress;
                if (playbackGraph == null)
                {
                    progress = 0.0f;
                }
                else
                {
                    progress = playbackGraph.IndexProgress;
                }
                return progress;
            }
        }

        public bool VideoLoaded
        {
            get
            {
                return loaded;
            }
        }

        /// <summary>
        /// The getter reports the live graph's path, or "" when there is no graph, not the stored
        /// field, so reading before Open gives "" even after a set. The setter stores the path for
        /// the next Open and also updates the current graph.
        /// </summary>
        public string IndexPath
        {
            get
            {
                string indexPath;
                if (playbackGraph == null)
                {
                    indexPath = "";
                }
                else
                {
                    indexPath = playbackGraph.IndexPath;
                }
                return indexPath;
            }
            set
            {
                indexPath = value;
                if (playbackGraph != null)
                {
                    playbackGraph.IndexPath = value;
                }
            }
        }

        /// <summary>
        /// False when there is no graph.
        /// </summary>
        public bool IsIndexDone
        {
            get
            {
                bool isIndexDone;
                if (playbackGraph != null)
                {
                    isIndexDone = playbackGraph.IsIndexDone;
                }
                else
                {
                    isIndexDone = false;
                }
                return isIndexDone;
            }
        }

        /// <summary>
        /// Never returns normally: it logs the message with the code in hex, then throws, so code
        /// after any call to it is skipped.
        /// </summary>
        private void HandleError(int hr, string errMsg)
        {
            Log(String.Format("\r\n{0}, hr = 0x{1:x}", errMsg, hr));
            throw new VelreZaException(hr, errMsg);
        }

        private void OnDShowEvent(int eventCode, int param1, int param2)
        {
    
        }

        /// <summary>
        /// Needs a graph. The tick cache takes the position the graph reports after the seek, which
        /// may differ from the request, while the seconds cache is computed from the requested
        /// value.
        /// </summary>
        private void SeekTo(long startPos)
        {
                playbackGraph.CurrentRefPosition = startPos;
                currentPositionIn100NanoSec = playbackGraph.CurrentRefPosition;
                currentPosition = this.ToSecond(startPos);
        }

        /// <summary>
        /// Inverse of ToSecond: multiplies seconds by CVEditPlayerConstants.ONE_HUNDRED_NANO_SEC
        /// instead of dividing by it.
        /// </summary>
        private long To100NanoSecond(double second)
        {
            long oneHundredNanoSecond = Convert.ToInt64(second * CVEditPlayerConstants.ONE_HUNDRED_NANO_SEC);
            return oneHundredNanoSecond;
        }

        private double ToSecond(long oneHundredNanoSec)
        {
            double second = Convert.ToDouble(oneHundredNanoSec) / CVEditPlayerConstants.ONE_HUNDRED_NANO_SEC;
            return second;
        }

        /// <summary>
        /// Throws when nothing is loaded. Stop runs first while the graph still exists, then the
        /// graph is released and loaded cleared so that a new Open can proceed.
        /// </summary>
        private void UnLoad()
        {
            LnLog("UnLoad...");

            if (!loaded || playbackGraph == null)
            {
                HandleError(E_NOINTERFACE, "playbackGraph has a null reference.");
            }
            Stop();
            DisposePlaybackGraph();
            loaded = false;

            LogLn("UnLoad done.");
        }

        /// <summary>
        /// Reads a string flag from HKLM\Software\ElvaRia\&lt;product&gt;: "0" means false and any
        /// other string means true. A missing value makes the cast yield null, the Equals call
        /// throws, and the catch writes "0" and returns false. A missing product key is created
        /// with "0". Keys are opened writable, so these writes need access to HKLM.
        /// </summary>
        private bool UseIntelligentConnectionPreset()
        {
            string product = "ElvaRia DVR";
            string regKeyName = "DVREditorPlaybackMode";
            RegistryKey registryKey = null;

            // The product and value names default to the DVR pair; only the 24-7 source switches
            // both.
            if (appSrc == ApplicationSource._247Manager)
            {
                product = "ElvaRia 24-7";
                regKeyName = "247EditorPlaybackMode";
                Log("EditPlayer is used by ElvaRia 24-7 Manager.");
            }
            else if (appSrc == ApplicationSource.DVR)
            {
                Log("EditPlayer is used by ElvaRia DVR.");
            }

            string regkeyPath = @"Software\ElvaRia\" + product;
            // Opening the key writable also lets the else branch below store the default "0" in
            // it.
            registryKey = Registry.LocalMachine.OpenSubKey(regkeyPath, true);

            if (registryKey == null)
            {
                try
                {
                    // If the ElvaRia key itself is absent, registryKey is null here, and the
                    // catch returns false without creating anything.
                    registryKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\ElvaRia", true);
                    // using closes the new product key, and the parent key is closed in finally.
                    using (RegistryKey productKey = registryKey.CreateSubKey(product))
                    {
                        productKey.SetValue(regKeyName, "0");
                    }
                    return false;
                }
                catch (Exception ex)
                {
                    Log(ex.ToString());
                    return false;
                }
                finally
                {
                    if (registryKey != null)
                    {
                        registryKey.Close();
                    }
                }
            }
            else
            {
                string pvalue;
                try
                {
                    // The as cast yields null for a missing value or a non-string one, and both
                    // cases end in the catch.
                    pvalue = registryKey.GetValue(regKeyName) as string;
                    if (pvalue.Equals("0"))
                    {
                        return false;
                    }
                    else
                    {
                        return true;
                    }
                }
                catch(Exception)
                {
                    registryKey.SetValue(regKeyName, "0");
                    return false;
                }
                finally
                {
                    if (registryKey != null)
                    {
                        registryKey.Close();
                    }
                }
            }
        }

        /// <summary>
        /// Uses local time and date, formatted by the current culture.
        /// </summary>
        private string LogPrefix()
        {
            string prefix = "[" + DateTime.Now.ToLongTimeString() + "," + DateTime.Now.ToShortDateString() + "]";
            return prefix;
        }

        private void Log(string msg)
        {
            Logger.Log(String.Format("{0} {1}", LogPrefix(), msg));
        }

        /// <summary>
        /// LnLog adds a line break before the message and LogLn adds one after it, so paired calls
        /// bracket an operation in the log.
        /// </summary>
        private void LnLog(string msg)
        {
            Logger.LnLog(String.Format("\r\n{0} {1}", LogPrefix(), msg));
        }

        private void LogLn(string msg)
        {
            Logger.LogLn(String.Format("{0} {1}\r\n", LogPrefix(), msg));
        }

        /// <summary>
        /// Like Stop without the loaded check, but it leaves the cached positions at the cached
        /// duration (the end) instead of zero.
        /// </summary>
        private void Stop2()
        {
            if (state == PlayerState.stopped)
            {
                Log("Player is stopped already, return");
                return;
            }
            playbackGraph.Stop();
            state = PlayerState.stopped;

            currentPosition = duration;
            currentPositionIn100NanoSec = durationInRefTime;
            LnLog("Stop2 done.");
        }

        /// <summary>
        /// Clears the field but not loaded; callers reset loaded themselves where needed.
        /// </summary>
        private void DisposePlaybackGraph()
        {
            if (playbackGraph != null)
            {
                playbackGraph.Dispose();
                playbackGraph = null;
            }
        }

        /// <summary>
        /// Compared with the lowercased extension, so every entry must be lowercase with a leading
        /// dot.
        /// </summary>
        private string[] GetSupportedQTExtensions()
        {
            string[] qtSupportedExt = { ".mov", ".m4v", ".mp4", ".m4a", ".m4b", ".m4p", ".aac" };
            return qtSupportedExt;
        }

        private string[] GetSupportedWMExtensions()
        {
            string[] wmSupportedExt = { ".wmv", ".asf" };
            return wmSupportedExt;
        }

        private string[] GetSupportedTsExtensions()
        {
            string[] tsSupportedExt = { ".ts" };
            return tsSupportedExt;
        }

        private string[] GetSupportedDvrmsExtensions()
        {
            string[] dsSuportedExt = { ".dvr-ms" };
            return dsSuportedExt;
        }

        /// <summary>
        /// ".vob" and ".m2ts" are played by PSMpeg2PlaybackGraph, the same class used for mpeg2
        /// transport streams.
        /// </summary>
        private string[] GetSupportedMpegExtensions()
        {
            string[] mpegSupportedExt = { ".mpg", ".mpeg", ".m2v", ".m1v", ".mpe", ".vob", ".m2ts" };
            return mpegSupportedExt;
        }

        private string[] GetSupportedAviExtensions()
        {
			string[] aviSupportedExt = { ".avi", ".divx" };
			return aviSupportedExt;
        }

        private string[] GetSupportedWtvExtensions()
        {
            string[] wtvSupportedExt = { ".wtv" };
            return wtvSupportedExt;
        }
    }
}

/*
 * Wraps a DirectShow playback graph for one media source at a time and forwards playback, seeking,
 * audio and index calls to it. Open picks the graph class from the file extension, and OpenURL
 * always uses a Windows Media graph for HTTP sources. Graph events and failures come back through
 * OnDShowEvent and OnDShowError to whichever host delegates are set at that moment. Owner,
 * UsePitchShift and IndexPath are copied into a new graph when it is opened, so they should be set
 * before Open. Another source can be opened only after the current one is unloaded (Open with an
 * empty path) or disposed, and errors are raised as RecorderException through HandleError, which
 * always throws.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.IO;

using CaptureAndConvert.Graphs;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.VelreZa
{
  public class CVEditPlayer : IDisposable
  {
    /// <summary>
    /// Invoked by OnCVPlayerDisposed when it is set.
    /// </summary>
    private OnCVPlayerDisposed cvEditPlayerDisposedCallback;
    private PlaybackGraph playbackGraph;
    private string videoPath;
    private bool autoRun;
    /// <summary>
    /// Host value handed to each new graph as its PreviewWindow handle; changing it after Open does
    /// not reach the current graph.
    /// </summary>
    private int owner;
    /// <summary>
    /// Cached position in seconds and in graph reference units. The CurrentPosition getters and
    /// SeekTo refresh it, Stop and Exit reset it, and PlayTimed reads it as its start point.
    /// </summary>
    private double currentPosition;
    private long currentPositionIn100NanoSec;
    private long avgTimePerFrame;
    private bool disposed;
    /// <summary>
    /// True from a successful Open or OpenURL until UnLoad or Dispose. While false, Pause, Play,
    /// PlayTimed, Stop, Exit and StepFrames only log.
    /// </summary>
    private bool loaded;
    private bool intelligentConnection;
    /// <summary>
    /// Player-side state, changed only by this class's own calls; it can differ from the graph's
    /// GraphState.
    /// </summary>
    private PlayerState state;
    private VideoContainerType videoContainerType;
    private VideoEncodingType videoEncodingType;
    /// <summary>
    /// Last rate the graph accepted, starting at 1.0; Play applies it again before each Start.
    /// </summary>
    private double playbackRate;
    private bool usePitchShift;
    /// <summary>
    /// Null means Open and BuildIntelliGraph put index files in the source file's folder.
    /// </summary>
    private string indexPath;
    private uint bufferingPercentage;
    private bool muteAudio;
    private OnEvent cvEditPlayerEventCallback;
    private OnFailure cvEditPlayerFailureCallback;

    /// <summary>
    /// Only stores settings and reads the intelligent-connection preset; no graph exists until Open
    /// or OpenURL.
    /// </summary>
    public CVEditPlayer(string videoPath, [MarshalAs(UnmanagedType.U1)] bool autoRun, ApplicationSource appSrc)
    {
      this.videoPath = videoPath;
      this.autoRun = autoRun;
      this.owner = 0;
      this.currentPosition = 0.0;
      this.avgTimePerFrame = 0L;
      this.disposed = false;
      this.loaded = false;
      this.intelligentConnection = false;
      this.state = PlayerState.stopped;
      this.playbackRate = 1.0;
      this.usePitchShift = false;
      this.indexPath = null;
      this.bufferingPercentage = 0;
      // Initializes the shared DirectShowUtils instance with the application source before any
      // graph work uses it.
      DirectShowUtils.Instance().Init(appSrc);
      this.intelligentConnection = this.UseIntelligentConnectionPreset();
    }

    /// <summary>
    /// The disposing flag is not consulted. The graph is released on the first call only, and later
    /// calls just log.
    /// </summary>
    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
      Logger.LnLog("CVEditPlayer::Dispose...");

      if (!this.disposed)
      {
        if (this.playbackGraph != null)
          this.playbackGraph.Dispose();
        this.playbackGraph = null;
        this.loaded = false;
      }
      this.disposed = true;
      Logger.LogLn("CVEditPlayer::Dispose done.");
    }

    public virtual void Dispose()
    {
      this.Dispose(true);
      // The graph has already been released, so the runtime is told not to run a finalizer for
      // this object.
      GC.SuppressFinalize(this);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public bool IsGraphStateIntermediate()
    {
      PlaybackGraph playbackGraph = this.playbackGraph;
      if (playbackGraph == null)
      {
        Logger.Log("Graph controller has a NULL reference");
        // HandleError always throws, so the return below runs only when a graph exists.
        this.HandleError(-2147467262, "playbackGraph has a NULL reference");
      }
      return playbackGraph.IsGraphStateIntermediate();
    }

    public void Open(string videoPath)
    {
      Logger.LnLog("Open...");
      Logger.LnLog(string.Format("Source file: {0}", videoPath));

      // An empty path means unload the current source; UnLoad throws when nothing is loaded.
      if (videoPath.Equals(string.Empty))
      {
        this.UnLoad();
      }
      else
      {
        // Opening while a source is loaded is ignored apart from the log, and the current graph
        // stays.
        if (this.loaded)
        {
          Logger.Log("There is one playback graph built already, Unload it before create a new one");
        }
        else
        {
          // A missing file throws here, before any field changes.
          if (!File.Exists(videoPath))
            this.HandleError(Constants.E_FAIL, "Could not find source video file");
          this.videoPath = videoPath;
          // The container comes from the file extension alone; only TS files have their content
          // probed, for the encoding.
          VideoContainerType videoContainerTypeByFileExt = DirectShowUtils.Instance().GetSourceVideoContainerType(Path.GetExtension(videoPath));
          this.videoContainerType = videoContainerTypeByFileExt;
          if (videoContainerTypeByFileExt == VideoContainerType.ASF)
          {
            this.videoEncodingType = VideoEncodingType.wvc1;
            Logger.LnLog("Windows media file is detected.");
            this.playbackGraph = new WMVPlaybackGraph();
          }
          else if (videoContainerTypeByFileExt == VideoContainerType.TS)
          {
            Logger.LnLog("Transport stream file is detected.");
            // Only mpeg2 and h264 transport streams get a graph here; an mpeg2 TS reuses the
            // program-stream MPEG-2 graph.
            VideoEncodingType tsVideoFormat = DirectShowUtils.Instance().GetTSVideoFormat(DirectShowUtils.appSrc, videoPath);
            this.videoEncodingType = tsVideoFormat;
            Logger.LogLn(string.Format("Video encoding format: {0}", Enum.GetName(typeof (VideoEncodingType), tsVideoFormat)));
            if (tsVideoFormat == VideoEncodingType.mpeg2)
            {
              this.playbackGraph = new PSMpeg2PlaybackGraph();
            }
            else if (tsVideoFormat == VideoEncodingType.h264)
            {
              this.playbackGraph = new TSH264PlaybackGraph();
            }
          }
          else if (videoContainerTypeByFileExt == VideoContainerType.DVRMS)
          {
            // For DVR-MS, WTV, MPEG, AVI, MP4 and MP3 the encoding is assumed from the container,
            // not read from the file.
            this.videoEncodingType = VideoEncodingType.mpeg2;
            Logger.LnLog("Dvr-ms file is detected.");
            this.playbackGraph = new DVRMSPlaybackGraph();
          }
          else if (videoContainerTypeByFileExt == VideoContainerType.WTV)
          {
            this.videoEncodingType = VideoEncodingType.mpeg2;
            Logger.LnLog("WTV file is detected.");
            this.playbackGraph = new WTVPlaybackGraph();
          }
          else if (videoContainerTypeByFileExt == VideoContainerType.MPEG)
          {
            this.videoEncodingType = VideoEncodingType.mpeg2;
            Logger.LnLog("Mpeg file is detected.");
            this.playbackGraph = new PSMpeg2PlaybackGraph();
          }
          else if (videoContainerTypeByFileExt == VideoContainerType.AVI)
          {
            this.videoEncodingType = VideoEncodingType.divx;
            Logger.LnLog("AVI file is detected.");
            this.playbackGraph = new AVIPlaybackGraph();
          }
          else if (videoContainerTypeByFileExt == VideoContainerType.MP4Part14)
          {
            this.videoEncodingType = VideoEncodingType.h264;
            Logger.LnLog("MP4(H.264) file is detected.");
            this.playbackGraph = new MP4PlaybackGraph();
          }
          else if (videoContainerTypeByFileExt == VideoContainerType.MP3)
          {
            this.videoEncodingType = VideoEncodingType.other;
            Logger.LnLog("MP3 file is detected.");
            this.playbackGraph = new MP3PlaybackGraph();
          }

          PlaybackGraph playbackGraph = this.playbackGraph;
          // If playbackGraph is still null, for example for an unrecognized extension, HandleError
          // throws here.
          if (playbackGraph == null)
            this.HandleError(Constants.E_FAIL, "Could not create a playback filter graph.");
          playbackGraph.UsePitchShift = this.usePitchShift;
          this.playbackGraph.SourceVideoFullPath = this.videoPath;
          // For example, "D:\clips\show.mpg" with no IndexPath set gives "D:\clips\" as the index
          // folder.
          string str = this.indexPath;
          if (str == null)
            this.playbackGraph.IndexPath = Path.GetDirectoryName(videoPath) + "\\";
          else
            this.playbackGraph.IndexPath = str;
          // Owner is read at this point, so it must be set before Open for this graph to receive
          // it.
          this.playbackGraph.PreviewWindow = new IntPtr(this.owner);

          try
          {
            // Callbacks are attached only after Build succeeds. OnDShowEvent and OnDShowError read
            // the host delegates at call time, so the host can set or replace them after Open.
            this.playbackGraph.Build();
            this.playbackGraph.EventCallback = new OnEvent(this.OnDShowEvent);
            this.playbackGraph.FailureCallback = new OnFailure(this.OnDShowError);
          }
          catch (Exception ex)
          {
            // The half-built graph is released before HandleError throws, so a failed Open leaves
            // playbackGraph null and loaded false, and a later Open can try again.
            this.DisposePlaybackGraph();
            this.HandleError(Constants.E_FAIL, string.Format("Could not build a playback filter graph.\r\n\r\n{0}", ex.ToString()));
          }
          // Reached only when Build succeeded, because the catch above always ends in a throw.
          long duration = this.playbackGraph.DurationRef;
          Logger.Log(string.Format("Video duration: {0}", duration.ToString()));
          playbackGraph = this.playbackGraph;
          // Takes the pitch-shift flag back from the graph after Build, so the player reports what
          // the graph actually uses.
          this.usePitchShift = playbackGraph.UsePitchShift;
          playbackGraph.StartThreadToMonitorDShowEvents();
          // loaded must be true before Pause and Play, which otherwise only log. A newly opened
          // source is therefore left paused, and plays straight away only when autoRun is set.
          this.loaded = true;
          this.Pause();
          Logger.LogLn("Open done.");
          if (this.autoRun)
            this.Play();
        }
      }
    }

    public void OpenURL(string url)
    {
      Logger.LnLog("OpenURL...");
      Logger.Log(string.Format("URL: {0}", url));

      if (url != null && !url.Equals(string.Empty) && url.ToUpper().StartsWith("HTTP://"))
      {
        if (this.loaded)
        {
          Logger.Log("There is one playback graph built already, Return.");
        }
        else
        {
          // URL sources always use the Windows Media graph, with pitch shift forced off whatever
          // UsePitchShift holds.
          this.videoPath = url;
          WMVPlaybackGraph wmvPlaybackGraph = new WMVPlaybackGraph();
          this.playbackGraph = wmvPlaybackGraph;
          wmvPlaybackGraph.IsSourceDataURL = true;
          this.playbackGraph.UsePitchShift = false;
          this.playbackGraph.SourceVideoFullPath = this.videoPath;
          this.playbackGraph.PreviewWindow = new IntPtr(this.owner);

          Exception ex = null;
          try
          {
            this.playbackGraph.Build();
            this.playbackGraph.EventCallback = new OnEvent(this.OnDShowEvent);
            this.playbackGraph.FailureCallback = new OnFailure(this.OnDShowError);
          }
          catch (Exception ex1)
          {
            ex = ex1;
            Logger.Log(string.Format("Encountered an exception in building Windows media video playback graph.\r\n{0}", ex.ToString()));
            // After a failed Build the graph is disposed and cleared, so the null check below
            // throws.
            this.DisposePlaybackGraph();
          }
          if (this.playbackGraph == null)
            this.HandleError(Constants.E_FAIL, "Could not create a playback filter graph.");
          this.usePitchShift = this.playbackGraph.UsePitchShift;
          this.playbackGraph.StartThreadToMonitorDShowEvents();
          // Unlike Open, no Pause is issued, so without autoRun the state field keeps its previous
          // value.
          this.loaded = true;
          if (this.autoRun)
            this.Play();
          Logger.LogLn("OpenURL done.");
        }
      }
      else
        this.HandleError(-2147467261, "Detected invalud URL path!");
    }

    public void Pause()
    {
      if (!this.loaded)
      {
        Logger.Log("Video is not loaded.");
      }
      else
      {
        this.playbackGraph.Pause();
        this.state = PlayerState.paused;
      }
    }

    public void Play()
    {
      if (!this.loaded)
      {
        Logger.Log("Video is not loaded.");
      }
      else
      {
        // The stored rate is applied on every Play, so a rate accepted by an earlier graph also
        // applies to this one.
        this.playbackGraph.PlaybackRate = this.playbackRate;
        this.playbackGraph.Start();
        this.state = PlayerState.playing;
      }
    }

    public void PlayTimed(long llSeconds)
    {
      if (!this.loaded)
      {
        Logger.Log("Video is not loaded.");
      }
      else
      {
        // Starts from the cached position, which only the CurrentPosition getters, SeekTo, Stop
        // and Exit update. Read CurrentPosition first if the graph may have moved since then.
        this.playbackGraph.SeekAndStopAt(this.currentPositionIn100NanoSec, llSeconds);
        this.playbackGraph.Start();
        this.state = PlayerState.playing;
      }
    }

    public void RepaintRenderer()
    {
      PlaybackGraph playbackGraph = this.playbackGraph;
      if (playbackGraph == null)
        return;
      playbackGraph.RepaintRenderer();
    }

    public void Stop()
    {
      Logger.LnLog("CVEditPlayer::Stop...");
      if (!this.loaded)
      {
        Logger.Log("Video is not loaded.");
      }
      else
      {
        // Open leaves the state at paused, so the first Stop goes through and a second one only
        // logs.
        if (this.state == PlayerState.stopped)
        {
          Logger.Log("Player is stopped already, return");
        }
        else
        {
          this.playbackGraph.Stop();
          // The position caches are reset to 0 whatever the graph reports afterwards.
          this.currentPosition = 0.0;
          this.currentPositionIn100NanoSec = 0L;
          this.state = PlayerState.stopped;
          Logger.LogLn("CVEditPlayer::Stop done.");
        }
      }
    }

    public void Exit()
    {
      Logger.LnLog("CVEditPlayer::Exit...");
      if (!this.loaded)
      {
        Logger.Log("Video is not loaded.");
      }
      else
      {
        if (this.state == PlayerState.stopped)
        {
          Logger.Log("Player is stopped already, return");
        }
        else
        {
          // Follows the same path as Stop but ends the graph with Exit instead of Stop.
          this.playbackGraph.Exit();
          this.currentPosition = 0.0;
          this.currentPositionIn100NanoSec = 0L;
          this.state = PlayerState.stopped;
          Logger.LogLn("CVEditPlayer::Exit done.");
        }
      }
    }

    public GraphState GetGraphState()
    {
      PlaybackGraph playbackGraph = this.playbackGraph;
      // Reports Init when there is no graph, such as before Open or after UnLoad.
      if (playbackGraph != null)
        return playbackGraph.State;
      else
        return GraphState.Init;
    }

    public void UseIndexFile([MarshalAs(UnmanagedType.U1)] bool enableIndex)
    {
      PlaybackGraph playbackGraph = this.playbackGraph;
      if (playbackGraph == null)
        return;
      // Ignored without a graph. The ASF, MP3 and intelligent graph classes also do nothing with
      // it.
      playbackGraph.UseIndexFile(enableIndex);
    }

    public void StepFrames(int lFrames)
    {
      if (!this.loaded)
      {
        Logger.Log("Video is not loaded.");
      }
      else
      {
        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph == null)
          return;
        // Unlike most forwarding calls, this checks both loaded and the graph reference.
        playbackGraph.StepFrames(lFrames);
      }
    }

    public void GrabAScreenImage(string fullPathToOutputFile)
    {
      PlaybackGraph playbackGraph = this.playbackGraph;
      if (playbackGraph == null)
        return;
      playbackGraph.GrabAScreenImage(fullPathToOutputFile);
    }

    public void SaveFile(string fullPathToOutputFile)
    {
      PlaybackGraph playbackGraph = this.playbackGraph;
      if (playbackGraph == null)
        return;
      playbackGraph.SaveFile(fullPathToOutputFile);
    }

    public void ShowAC3DecoderDialog()
    {
      PlaybackGraph playbackGraph = this.playbackGraph;
      if (playbackGraph != null)
        playbackGraph.ShowAC3DecoderDialog();
    }

    public OnCVPlayerDisposed CVEditPlayerDisposedCallback
    {
      get
      {
        return this.cvEditPlayerDisposedCallback;
      }
      set
      {
        this.cvEditPlayerDisposedCallback = value;
      }
    }

    public OnEvent CVEditPlayerEventCallback
    {
      get
      {
        return this.cvEditPlayerEventCallback;
      }
      set
      {
        this.cvEditPlayerEventCallback = value;
      }
    }

    public OnFailure CVEditPlayerFailureCallback
    {
      get
      {
        return this.cvEditPlayerFailureCallback;
      }
      set
      {
        this.cvEditPlayerFailureCallback = value;
      }
    }

    public int Owner
    {
      get
      {
        return this.owner;
      }
      set
      {
        this.owner = value;
      }
    }

    public double Duration
    {
      get
      {
        PlaybackGraph playbackGraph = this.playbackGraph;
        // Seconds converted by DirectShowUtils.ToSecond from the graph's DurationRef; 0 when there
        // is no graph.
        if (playbackGraph == null)
          return 0.0;
        else
          return DirectShowUtils.Instance().ToSecond(playbackGraph.DurationRef);
      }
    }

    public long DurationInRefTime
    {
      get
      {
        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph == null)
          return 0L;
        else
          return playbackGraph.DurationRef;
      }
    }

    public long ContentStart
    {
      get
      {
        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph == null)
          return 0L;
        else
          return playbackGraph.ContentStart;
      }
    }

    public long ContentStop
    {
      get
      {
        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph == null)
          return 0L;
        else
          return playbackGraph.ContentStop;
      }
    }

    public long SegmentStop
    {
      get
      {
        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph == null)
          return 0L;
        else
          return playbackGraph.SegmentStop;
      }
    }

    public double CurrentPosition
    {
      get
      {
        // Reading either position property also refreshes both cached fields, which PlayTimed
        // relies on.
        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph != null)
        {
          this.currentPositionIn100NanoSec = playbackGraph.CurrentPositionRef;
          this.currentPosition = DirectShowUtils.Instance().ToSecond(this.currentPositionIn100NanoSec);
        }
        else
        {
          this.currentPositionIn100NanoSec = 0L;
          this.currentPosition = 0.0;
        }
        return this.currentPosition;
      }
      set
      {
        // The seconds value is converted with To100Nanosecond and then passed to SeekTo.
        this.SeekTo(DirectShowUtils.Instance().To100Nanosecond(value));
      }
    }

    public long CurrentPositionIn100NanoSec
    {
      get
      {
        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph != null)
        {
          this.currentPositionIn100NanoSec = playbackGraph.CurrentPositionRef;
          this.currentPosition = DirectShowUtils.Instance().ToSecond(this.currentPositionIn100NanoSec);
        }
        else
        {
          this.currentPositionIn100NanoSec = 0L;
          this.currentPosition = 0.0;
        }
        return this.currentPositionIn100NanoSec;
      }
      set
      {
        this.SeekTo(value);
      }
    }

    public uint BufferingPercentage
    {
      get
      {
        // Reset first, so a read with no graph gives 0 rather than the last graph's value.
        this.bufferingPercentage = 0;
        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph != null)
        {
          this.bufferingPercentage = playbackGraph.GetBufferProgress();
        }
        return this.bufferingPercentage;
      }
    }

    public long AverageTimePerFrame
    {
      get
      {
        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph == null)
          return 0L;
        else
          return playbackGraph.AverageTimePerFrame;
      }
    }

    public PlayerState State
    {
      get
      {
        return this.state;
      }
    }

    public double PlaybackRate
    {
      get
      {
        return this.playbackRate;
      }
      set
      {
        Logger.LnLog(string.Format("Start to set playback rate to {0}...", value));

        // The value is read back after it is set, so the stored rate is whatever the graph kept.
        // With no graph the new value is dropped and the old rate stays.
        if (this.playbackGraph != null)
        {
          this.playbackGraph.PlaybackRate = value;
          this.playbackRate = this.playbackGraph.PlaybackRate;
        }
        else
        {
          Logger.LogLn("playbackGraph has a null reference. Could not change playback rate.");
        }
      }
    }

    public double AudioPitch
    {
      get
      {
        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph != null)
          return playbackGraph.AudioPitch;
        else
          return 0.0;
      }
      set
      {
        // The check does not depend on the graph. With pitch shift off this always throws, and
        // with it on but no graph the value is dropped silently.
        if (this.usePitchShift)
        {
          PlaybackGraph playbackGraph = this.playbackGraph;
          if (playbackGraph == null)
            return;
          playbackGraph.AudioPitch = value;
        }
        else
          this.HandleError(-2147418113, "Audio pitch cannot be set unless pitch shift is enabled.");
      }
    }

    public bool UsePitchShift
    {
      [return: MarshalAs(UnmanagedType.U1)]
      get
      {
        return this.usePitchShift;
      }
      [param: MarshalAs(UnmanagedType.U1)]
      set
      {
        // Throws while a source is loaded, so this must be set before Open, which copies it into
        // the new graph.
        if (this.loaded)
          this.HandleError(-2147418113, "Pitch shift cannot be enabled while graph is still loaded.");
        this.usePitchShift = value;
        Logger.Log(string.Format("usePitchShift: {0}", value.ToString()));
        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph == null)
          return;
        playbackGraph.UsePitchShift = this.usePitchShift;
      }
    }

    public float IndexProgress
    {
      get
      {
        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph == null)
          return 0.0f;
        else
          return playbackGraph.IndexProgress;
      }
    }

    public bool VideoLoaded
    {
      [return: MarshalAs(UnmanagedType.U1)]
      get
      {
        return this.loaded;
      }
    }

    public string IndexPath
    {
      get
      {
        PlaybackGraph playbackGraph = this.playbackGraph;
        // Gives "" when there is no graph, even if a custom path is stored.
        if (playbackGraph == null)
          return "";
        else
          return playbackGraph.IndexPath;
      }
      set
      {
        // Stored for later Open calls and also pushed to any current graph.
        this.indexPath = value;

        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph == null)
          return;
        playbackGraph.IndexPath = this.indexPath;
      }
    }

    public bool IsIndexDone
    {
      [return: MarshalAs(UnmanagedType.U1)]
      get
      {
        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph != null)
          return playbackGraph.IsIndexDone;
        else
          return false;
      }
    }

    public bool MuteAudio
    {
      [return: MarshalAs(UnmanagedType.U1)]
      get
      {
        return this.muteAudio;
      }
      [param: MarshalAs(UnmanagedType.U1)]
      set
      {
        // Muting sets the graph volume to MINIMUM_AUDIO_VOLUME and unmuting sets it to 0. The flag
        // is always stored, but it reaches only a graph that exists when it is set.
        this.muteAudio = value;
        if (this.playbackGraph == null)
          return;
        this.playbackGraph.AudioVolume = !value ? 0 :Constants.MINIMUM_AUDIO_VOLUME;
      }
    }

    public int AudioVolume
    {
      get
      {
        // Reports MINIMUM_AUDIO_VOLUME when there is no graph.
        int volume = Constants.MINIMUM_AUDIO_VOLUME;
        if (this.playbackGraph != null)
          volume = this.playbackGraph.AudioVolume;
        return volume;
      }
      set
      {
        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph == null)
          return;
        playbackGraph.AudioVolume = value;
      }
    }

    protected void OnCVPlayerDisposed()
    {
      Logger.LnLog("OnCVPlayerDisposed...");

      // The delegate is copied to a local so that the null check and the call use the same
      // instance.
      OnCVPlayerDisposed playerDisposedCallback = this.cvEditPlayerDisposedCallback;
      if (playerDisposedCallback != null)
        playerDisposedCallback();
      Logger.LogLn("OnCVPlayerDisposed done.");
    }

    /// <summary>
    /// Builds an IntelligentPlaybackGraph from the container and encoding types last set by Open.
    /// The default index folder comes from the stored videoPath, not from the parameter.
    /// </summary>
    private void BuildIntelliGraph(string fullPathToVideoPath)
    {
      Logger.LnLog("BuildIntelliGraph...");
      this.playbackGraph = new IntelligentPlaybackGraph(this.videoContainerType, this.videoEncodingType);
      this.playbackGraph.UsePitchShift = this.usePitchShift;
      this.playbackGraph.SourceVideoFullPath = fullPathToVideoPath;
      string str = this.indexPath;
      if (str == null)
        this.playbackGraph.IndexPath = Path.GetDirectoryName(this.videoPath) + "\\";
      else
        this.playbackGraph.IndexPath = str;
      this.playbackGraph.PreviewWindow = new IntPtr(this.owner);

      try
      {
        this.playbackGraph.Build();
        this.playbackGraph.EventCallback = new OnEvent(this.OnDShowEvent);
        this.playbackGraph.FailureCallback = new OnFailure(this.OnDShowError);
        Logger.LogLn("BuildIntelliGraph done.");
      }
      catch (Exception ex)
      {
        this.HandleError(Constants.E_FAIL, "Could not build a playback filter graph.");
      }
    }

    /// <summary>
    /// Always throws after logging, so code after a call runs only when the caller's check passed.
    /// </summary>
    private void HandleError(int hr, string errMsg)
    {
      RecorderException exception = new RecorderException(hr, errMsg);
      Logger.LnLog(string.Format("Encountered an exception:\r\n{0}", exception.ToString()));
      throw exception;
    }

    private void OnDShowEvent(int eventCode, int param1, int param2)
    {
      // Forwards graph events to the host only when a delegate is set; otherwise they are dropped.
      OnEvent eventCallback = this.cvEditPlayerEventCallback;
      if (eventCallback == null)
        return;
      eventCallback(eventCode, param1, param2);
    }

    private void OnDShowError(Exception re)
    {
      // Forwards graph failures the same way; with no delegate set they are ignored.
      OnFailure failureCallback = this.cvEditPlayerFailureCallback;
      if (failureCallback == null)
        return;
      failureCallback(re);
    }

    private void SeekTo(long startPos)
    {
      // The position is read back from the graph rather than the requested value being kept, so
      // the caches hold what the graph reports.
      this.playbackGraph.CurrentPositionRef = startPos;
      this.currentPositionIn100NanoSec = this.playbackGraph.CurrentPositionRef;
      this.currentPosition = DirectShowUtils.Instance().ToSecond(this.currentPositionIn100NanoSec);
    }

    private void UnLoad()
    {
      Logger.LnLog("UnLoad...");

      // Stop runs first and updates state and position, then the graph is disposed. With nothing
      // loaded this throws instead.
      if (this.loaded && this.playbackGraph != null)
      {
        this.Stop();
        PlaybackGraph playbackGraph = this.playbackGraph;
        if (playbackGraph != null)
        {
          playbackGraph.Dispose();
          this.playbackGraph = null;
        }
        this.loaded = false;
        Logger.LogLn("UnLoad done.");
      }
      else
        this.HandleError(-2147467262, "playbackGraph has a null reference.");
    }

    [return: MarshalAs(UnmanagedType.U1)]
    private bool UseIntelligentConnectionPreset()
    {
      // Only a value that trims to "1", such as " 1", turns the preset on; "true", "0" or a
      // missing value give false.
      string str = RegistryEditor.Instance().Read(Constants.REG_INTELLIGENTPLAYBACK);
      if (str != null && str.Trim().Equals("1"))
        return true;
      else
        return false;
    }

    private void Log(string msg)
    {
      Logger.Log(msg);
    }

    private void LnLog(string msg)
    {
      Logger.LnLog(msg);
    }

    private void LogLn(string msg)
    {
      Logger.LogLn(msg);
    }

    /// <summary>
    /// Works like Stop but sets the position caches to the graph's duration instead of 0, and does
    /// not check loaded.
    /// </summary>
    private void Stop2()
    {
      if (this.state == PlayerState.stopped)
      {
        Logger.Log("Player is stopped already, return");
      }
      else
      {
        this.playbackGraph.Stop();
        PlaybackGraph playbackGraph = this.playbackGraph;
        this.currentPosition = playbackGraph == null ? 0.0 : DirectShowUtils.Instance().ToSecond(playbackGraph.DurationRef);
        playbackGraph = this.playbackGraph;
        this.currentPositionIn100NanoSec = playbackGraph == null ? 0L : playbackGraph.DurationRef;
        this.state = PlayerState.stopped;
        Logger.LnLog("Stop2 done.");
      }
    }

    private void DisposePlaybackGraph()
    {
      // Null-safe; clearing the field makes later null checks see no graph.
      PlaybackGraph playbackGraph = this.playbackGraph;
      if (playbackGraph == null)
        return;
      playbackGraph.Dispose();
      this.playbackGraph = null;
    }
  }
}

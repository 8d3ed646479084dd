#region Using directives
using CaptureAndConvert.Utilities;
using DirectShowLib;
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;
#endregion

namespace CaptureAndConvert.Graphs
{
  #region Public class MyInt
  public class MyInt
  {
    private long i;

    public long Value
    {
      get
      {
        return i;
      }
      set
      {
        i = value;
      }
    }

    public MyInt()
    {
    }
  }
  #endregion

  #region Public class TunerScanObject
  public class TunerScanObject
  {
    private string fullPathToFrequencyXmlFile;

    private AutoResetEvent pScanNextTvChannelEvent;

    public string FullPathToFrequencyXmlFile
    {
      get
      {
        return fullPathToFrequencyXmlFile;
      }
      set
      {
        fullPathToFrequencyXmlFile = value;
      }
    }

    public AutoResetEvent ScanNextTvChannelEvent
    {
      get
      {
        return pScanNextTvChannelEvent;
      }
      set
      {
        pScanNextTvChannelEvent = value;
      }
    }

    public TunerScanObject(string frequencyXmlFile, AutoResetEvent scanEvent)
    {
      this.fullPathToFrequencyXmlFile = frequencyXmlFile;
      this.pScanNextTvChannelEvent = scanEvent;
    }
  }
  #endregion

  #region Public class CaptureGraph.cs
  /// <summary>
  /// Base capture graph: holds the preview, capture and scanning flags and sends all DirectShow
  /// work to pDShowFactory. Tuner-specific graphs override the empty virtual methods.
  /// </summary>
  public partial class CaptureGraph : Graph
  {
    /// <summary>Constant END_OF_DIGITALTV_SCANNING.</summary>
    public static int END_OF_DIGITALTV_SCANNING = 32781;

    /// <summary>Constant END_OF_ANALOGUETV_SCANNING.</summary>
    public static int END_OF_ANALOGUETV_SCANNING = 32782;

    /// <summary>Constant DIGITALTV_SCANNING_PROGRESS.</summary>
    public static int DIGITALTV_SCANNING_PROGRESS = 32783;

    /// <summary>Constant ANALOGUE_SCANNING_PROGRESS.</summary>
    public static int ANALOGUE_SCANNING_PROGRESS = 32784;

    /// <summary>Constant INIT_ANALOGUETV_SCANNING.</summary>
    public static int INIT_ANALOGUETV_SCANNING = 32785;

    private bool isDisposed;

    /// <summary>Indicates whether capture graph is previewing.</summary>
    protected bool isPreviewing;

    /// <summary>Indicates whether the graph is capturing.</summary>
    protected bool isCapturing;

    /// <summary>Indicates whether TvScanner Thread is scanning TV.</summary>
    protected bool isScanningTv;

    /// <summary>Mutes audio output while capture graph is running preview.</summary>
    protected bool isPreviewSoundMuted;

    /// <summary>Flag indicating whether to check whether video source is connected 
    /// before tuning.</summary>
    protected bool checkVideoSourceConnection;

    protected bool isTunedToAChannel;

    /// <summary>The capture device associated with this capture graph.</summary>
    protected CaptureDevice captureDevice;

    /// <summary>The external window for rendering video.</summary>
    protected nint previewWindow;

    /// <summary>The full path to the file that will be captured to.</summary>
    protected string captureFilename;

    /// <summary>Full path to SBE profile directory</summary>
    protected string fullPathToSBEProfileDirectory;

    /// <summary>The subtype of each sample captured.</summary>
    protected Guid captureSubtype;

    /// <summary>Height of real-time preview.</summary>
    protected int previewHeight;

    /// <summary>Width of real-time preview.</summary>
    protected int previewWidth;

    /// <summary>The subtype of previewed image.</summary>
    protected Guid previewSubtype;

    /// <summary>The specific audio input that will be used.</summary>
    protected AudioInput audioInput;

    /// <summary>The specific video input that will be used.</summary>
    protected TunerInput videoInput;

    /// <summary>The thread that will run the prepare, start, and stop graph methods.</summary>
    protected Thread runThread;

    /// <summary>The thread that will run TvScanner.</summary>
    protected Thread tvScanningThread;

    /// <summary>
    /// pointer to IAMDroppedFrames interface.
    /// </summary>
    protected IAMDroppedFrames pIDroppedFrames;

    /// <summary>
    /// pointer to DShowFactory object.
    /// </summary>
    protected DShowFactory pDShowFactory;

    /// <summary>
    /// content recording start tick
    /// </summary>
    protected long startRecordingTimeTick;

    /// <summary>
    /// content recording stop tick
    /// </summary>
    protected long stopRecordingTimeTick;

    /// <summary>
    /// tuner log
    /// </summary>
    protected TextWriterTraceListener tunerLog;

    /// <summary>
    /// record format: WTV or TS.
    /// </summary>
    protected DTTRecordFormat recordFormat;

    /// <summary>
    /// record file extension.
    /// </summary>
    protected string recordFileExt;

    /// <summary>
    /// number of channels scanned.
    /// </summary>
    protected int numScannedChannel;

    /// <summary>
    /// number of frequencies being scanned.
    /// </summary>
    protected int numScannedFrequencies;

    protected bool isWMSBufferEnabled;

    protected AspectRatio srcVideoDAR;

    protected int mjpegIPStreamingPort;

    protected bool archivingOn;

    protected string fullPathToArchivingFolder;

    protected string fullPathToCVLiveConfigFile;

    protected string fullPathToCVLiveASXFolder;

    protected uint cropLeftX;

    protected DShowFactory pDShowFactoryTS;

    protected DABParameter pDABParam;

    public uint CropLeftX
    {
      get
      {
        return cropLeftX;
      }
      set
      {
        cropLeftX = value;
      }
    }

    /// <summary>
    /// Set to turn on ASF Buffering in Windows Media Sink for enhanced streaming
    /// </summary>
    /// <remarks>Default to true. Set this to false if you want to disable WM Sink's Buffering</remarks>
    public bool EnableWMSBuffer
    {
      get
      {
        return isWMSBufferEnabled;
      }
      set
      {
        isWMSBufferEnabled = value;
      }
    }

    public AspectRatio SourceVideoDisplayAspectRatio
    {
      get
      {
        return srcVideoDAR;
      }
      set
      {
        srcVideoDAR = value;
      }
    }

    public string FullPathToCVLiveASXFolder
    {
      get
      {
        return fullPathToCVLiveASXFolder;
      }
      set
      {
        fullPathToCVLiveASXFolder = value;
        // Adds a trailing backslash so file names can be joined on directly; "C:\asx" becomes
        // "C:\asx\". A null value throws.
        if (!value.EndsWith("\\"))
        {
          fullPathToCVLiveASXFolder += "\\";
        }
      }
    }

    public string FullPathToCVLiveConfigFile
    {
      get
      {
        return fullPathToCVLiveConfigFile;
      }
      set
      {
        fullPathToCVLiveConfigFile = value;
        // Also sets the static DirectShowUtils path, which every graph in the process shares, so
        // the last one set wins.
        DirectShowUtils.fullPathToCVLiveConfigXMLFile = value;
      }
    }

    public string FullPathToArchivingFolder
    {
      get
      {
        return fullPathToArchivingFolder;
      }
      set
      {
        fullPathToArchivingFolder = value;
        // Same trailing-backslash rule as the ASX folder; a null value throws here too.
        if (!value.EndsWith("\\"))
        {
          fullPathToArchivingFolder += "\\";
        }
      }
    }

    public bool ArchivingOn
    {
      get
      {
        return archivingOn;
      }
      set
      {
        archivingOn = value;
      }
    }

    public int CVMjpegIPStreamingPort
    {
      get
      {
        return mjpegIPStreamingPort;
      }
      set
      {
        mjpegIPStreamingPort = value;
      }
    }

    /// <summary>
    /// Gets record format: WTV or TS.
    /// </summary>
    public DTTRecordFormat RecordFormat
    {
      get
      {
        return recordFormat;
      }
    }

    /// <summary>
    /// Sets checkVideoSourceConnection flag.
    /// </summary>
    public bool CheckVideoSourceConnection
    {
      set
      {
        checkVideoSourceConnection = value;
      }
    }


    /// <summary>
    /// Gets isScanningTv flag.
    /// </summary>
    public bool IsScanningTv
    {
      get
      {
        return isScanningTv;
      }
    }

    /// <summary>
    /// Handle to preview window.
    /// </summary>
    public nint PreviewWindow
    {
      set
      {
        // The handle is cut to 32 bits on set and widened back on get, so a handle above the
        // 32-bit range does not survive the round trip.
        previewWindow = (int)value;
      }
      get
      {
        return new IntPtr((int)previewWindow);
      }
    }

    /// <summary>
    /// Gets the full path to the file that will be captured to.
    /// </summary>
    /// <returns>A string containing the full path to the file that will be captured to.</returns>
    public virtual string CaptureFilename
    {
      get
      {
        return this.captureFilename;
      }
      set
      {
        this.captureFilename = value;
      }
    }

    public virtual string FullPathToSBEProfileDirectory
    {
      get
      {
        return this.fullPathToSBEProfileDirectory;
      }
      set
      {
        this.fullPathToSBEProfileDirectory = value;
      }
    }

    /// <summary>
    /// Gets the list of inputs that support video capture.
    /// </summary>
    public virtual TunerInput[] AvailableVideoInputs
    {
      get
      {
        return new TunerInput[] { TunerInput.Composite };
      }
    }

    /// <summary>
    /// Gets the list of inputs that support audio capture.
    /// </summary>
    public virtual AudioInput[] AvailableAudioInputs
    {
      get
      {
        return new AudioInput[] { AudioInput.StereoRca };
      }
    }

    /// <summary>
    /// Gets/sets the specific video input of the video capture filter.
    /// </summary>
    public virtual TunerInput VideoPanelInput
    {
      get
      {
        return this.videoInput;
      }
      set
      {
        this.videoInput = value;
        // Changing the input re-applies the crossbar route at once, not on the next start.
        this.SetCrossbarRoute();
      }
    }

    /// <summary>
    /// Gets/sets the specific audio input of the audio capture filter.
    /// </summary>
    public virtual AudioInput AudioPanelInput
    {
      get
      {
        return this.audioInput;
      }
      set
      {
        this.audioInput = value;
        this.SetCrossbarRoute();
      }
    }


    /// <summary>
    /// Indicates whether CaptureGraph is capturing.
    /// </summary>
    public bool IsCapturing
    {
      get
      {
        return this.isCapturing;
      }
    }

    /// <summary>
    /// Indicates whether CaptureGraph is previewing.
    /// </summary>
    public bool IsPreviewing
    {
      get
      {
        return this.isPreviewing;
      }
    }

    /// <summary>
    /// Gets/sets the volume of the VMR audio renderer.
    /// </summary>
    public int AudioVolume
    {
      get
      {
        return this.GetAudioRendererVolume();
      }
      set
      {
        this.SetAudioRendererVolume(value);
      }
    }

    /// <summary>
    /// Gets content recording start tick.
    /// </summary>
    public long StartRecordingTimeTick
    {
      get
      {
        return this.startRecordingTimeTick;
      }
    }

    /// <summary>
    /// Gets content recording stop tick.
    /// </summary>
    public long StopRecordingTimeTick
    {
      get
      {
        return this.stopRecordingTimeTick;
      }
    }

    /// <summary>
    /// Gets/sets tuner debug log.
    /// </summary>
    public TextWriterTraceListener TunerLog
    {
      set
      {
        this.tunerLog = value;
        // pDShowFactory is created in the constructor, so this setter can forward the log to the
        // DirectShow utility with no null check.
        this.pDShowFactory.DShowUtility.TunerLog = value;
      }
      get
      {
        return this.tunerLog;
      }
    }

    /// <summary>
    /// Gets associated caputre card: CaptureDevice object.
    /// </summary>
    public CaptureDevice CaptureCard
    {
      get
      {
        return this.captureDevice;
      }
    }

    /// <summary>
    /// Gets/sets pointer to DAB Audio Service.
    /// </summary>
    public DABParameter DABAudioService
    {
      get
      {
        return this.pDABParam;
      }
      set
      {
        this.pDABParam = value;
      }
    }

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="device">The CaptureDevice that one wants to capture from.</param>
    /// <param name="videoPanelInput">The video input from a CVCapturePanel.</param>
    public CaptureGraph(CaptureDevice device, TunerInput videoPanelInput)
    {
      isDisposed = false;
      isPreviewing = false;
      isCapturing = false;
      isScanningTv = false;
      isPreviewSoundMuted = false;
      checkVideoSourceConnection = false;
      isTunedToAChannel = false;
      captureDevice = device;
      previewWindow = 0;
      fullPathToSBEProfileDirectory = null;
      captureSubtype = DirectShowUtils.Instance().ConvertGuid(MediaSubType.RGB24);
      previewHeight = 240;
      previewWidth = 320;
      previewSubtype = DirectShowUtils.Instance().ConvertGuid(MediaSubType.RGB24);
      audioInput = AudioInput.StereoRca;
      videoInput = videoPanelInput;
      runThread = null;
      tvScanningThread = null;
      startRecordingTimeTick = 0L;
      stopRecordingTimeTick = 0L;
      tunerLog = null;
      recordFormat = DTTRecordFormat.wtv;
      recordFileExt = Constants.FILE_EXTENSION_AVI;
      numScannedChannel = 0;
      numScannedFrequencies = 0;
      isWMSBufferEnabled = true;
      srcVideoDAR = AspectRatio._4_by_3;
      mjpegIPStreamingPort = 8000;
      archivingOn = false;
      // Without a device the factory gets ID 0, and the log prefix shows "*".
      byte friendlyDeviceID = 0;
      if (captureDevice != null)
      {
        friendlyDeviceID = captureDevice.FriendlyID;
      }
      pDShowFactory = new DShowFactory(friendlyDeviceID);
      // The default capture file name is built with the AVI extension, even though recordFormat
      // starts as wtv.
      this.captureFilename = pDShowFactory.DShowUtility.GetFullPathToDefaultCaptureFile("capture" + recordFileExt);
      fullPathToArchivingFolder = Constants.CV_LIVE_DEFAULT_PATH_TO_ARCHIVING_FOLDER;
      // Sets the instance field and the shared static to the same default config path in one
      // assignment.
      DirectShowUtils.fullPathToCVLiveConfigXMLFile = (fullPathToCVLiveConfigFile = Constants.CV_LIVE_DEFAULT_PATH_TO_CONFIG_FILE);
      fullPathToCVLiveASXFolder = Constants.CV_LIVE_DEFAULT_PATH_TO_ASX_FOLDER;
    }

    /// <summary>
    /// Build graph for tv scan.
    /// </summary>
    public virtual void BuildTunerScanGraph()
    {
    }

    /// <summary>
    /// Starts the capture graph running without an event that will signal on each frame captured.
    /// </summary>
    public override void Start()
    {
      LnLog("CaptureGraph::Start...");
      this.StartInternal(null);
    }

    /// <summary>
    /// Stops the capture graph.
    /// </summary>
    public virtual void StopCapture()
    {
      LnLog("CaptureGraph::StopCapture...");
      this.StopGraph();
      this.stopRecordingTimeTick = System.DateTime.Now.Ticks;
      this.isCapturing = false;
      LogLn("CaptureGraph::StopCapture done.");
    }

    /// <summary>
    /// Scans all TV channels on current TV tuner card.
    /// </summary>
    /// <param name="fullPathToFrequencyXmlFile">full Path to TV channel XML file.</param>
    public virtual void ScanTunerServices(string fullPathToFrequencyXmlFile)
    {
    }

    /// <summary>
    /// Repaint VMR9 render window.
    /// </summary>
    public void RepaintRenderer()
    {
      // Passes false while a TV scan is running and true otherwise.
      this.pDShowFactory.RepaintVMR(!this.isScanningTv, (int)this.previewWindow);
    }

    /// <summary>
    /// Sets the preview audio mute status of the output audio renderer.
    /// </summary>
    /// <param name="mute">The mute status; true to mute and false to disable mute.</param>
    public virtual void SetPreviewMute([MarshalAs(UnmanagedType.U1)] bool mute)
    {
      LnLog("SetPreviewMute...");
      int volume = 0;
      checked
      {
        Log(string.Format("mute: {0}", mute.ToString()));
        if (mute) {
          // -10000 is the mute level passed to the renderer. Unmuting sends 0, so the earlier
          // volume is not restored.
          volume = Constants.MINIMUM_AUDIO_VOLUME;
          this.isPreviewSoundMuted = true;
        }
        else {
          this.isPreviewSoundMuted = false;
        }
        this.SetAudioRendererVolume(volume);
        LogLn("SetPreviewMute done.");
      }
    }

    /// <summary>
    /// Stops the capture graph from running.
    /// </summary>
    public override void Stop()
    {
      // Only sets flags for the run thread to act on; the graph itself is not stopped here.
      this.isStopping = true;
      this.isPreviewing = false;
    }

    /// <summary>
    /// Gets the CaptureDevice of this CaptureGraph object.
    /// </summary>
    /// <returns>The CaptureDevice of this CaptureGraph object.</returns>
    public CaptureDevice GetCaptureDevice()
    {
      return this.captureDevice;
    }

    public virtual void PrepareForCapture()
    {
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public virtual bool TuneToTunerService()
    {
      return true;
    }

    /// <summary>
    /// Synchronized locks on this instance, so reception queries are handled one at a time.
    /// </summary>
    [MethodImpl(MethodImplOptions.Synchronized)]
    public virtual TunerReception GetTunerReception(ICVTunerInput tunerInput, [MarshalAs(UnmanagedType.U1)] bool submitTuneRequest)
    {
      return new TunerReception();
    }

    public virtual AudioMixerProperty GetAudioMasterVolume()
    {
      return this.pDShowFactory.GetAC3MasterAudioVolume();
    }

    /// <summary>
    /// Start the timeshift graph.
    /// </summary>
    public virtual void StartTimeShiftGraph()
    {
      this.StartGraph();
    }

    /// <summary>
    /// Stop the timeshift graph.
    /// </summary>
    public virtual void StopTimeShiftGraph()
    {
      this.StopGraph();
    }

    /// <summary>
    /// Starts content recording: DVR, or TvTest.
    /// </summary>
    public virtual void StartContentRecording()
    {
      LnLog("StartContentRecording...");
      // The recorder is built and started before the start tick is taken, so the recorded length
      // leaves out setup time.
      this.pDShowFactory.CreateSBERecorder(false, captureFilename);
      this.pDShowFactory.StartSBERecord();
      this.startRecordingTimeTick = System.DateTime.Now.Ticks;
      isCapturing = true;
      LogLn("StartContentRecording DONE.");
    }

    /// <summary>
    /// Stops content recording: DVR, or TvTest.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public virtual bool StopContentRecording()
    {
      LnLog("StopContentRecording...");
      // The stop tick and isCapturing are updated even when stopping the recorder fails; the
      // result is only handed back.
      bool result = this.pDShowFactory.StopSBERecord();
      this.stopRecordingTimeTick = System.DateTime.Now.Ticks;
      this.isCapturing = false;
      LogLn("StopContentRecording DONE.");
      return result;
    }


    /// <summary>
    /// Get dropped frame count in current live video sample.
    /// </summary>
    public int FramesDraw()
    {
      return this.pDShowFactory.FramesDraw();
    }

    /// <summary>
    /// Start the capture graph running.
    /// </summary>
    /// <param name="pChannelScanEvent">The pChannelScanEvent that will signal on each frame captured.</param>
    protected virtual void StartInternal(AutoResetEvent pChannelScanEvent)
    {
      LnLog("StartInternal...");
      this.StartGraph();
      Thread thread = this.runThread;
      // A new thread is created only when there is none or the previous one has ended.
      if (thread == null || !thread.IsAlive)
      {
        Log("runThread is null.");
        this.runThread = ThreadFactory.CreateThread(new ParameterizedThreadStart(Run));
        this.runThread.Name = "Run thread";
        AutoResetEvent runThreadStartedEvent = new AutoResetEvent(false);
        WaitHandleWrapper parameter = new WaitHandleWrapper(runThreadStartedEvent, pChannelScanEvent);
        this.runThread.Start(parameter);
        // The start is only logged after a 5 second timeout. The next check fails only if the
        // thread has already ended.
        if (!runThreadStartedEvent.WaitOne(5000, false)) {
          Log("Time out to wait for run thread to start!");
        }
        if (!this.runThread.IsAlive) {
          this.HandleRecorderException(Constants.E_FAIL, "Could not start to run DirectShow filter graph in a thread!");
        }
      }
      // graphState is set to Running even when StartGraph reported a failure, unless
      // HandleRecorderException threw first.
      this.graphState = GraphState.Running;
      this.isStopping = false;
      LogLn("StartInternal done.");
    }

    /// <summary>
    /// Adds a crossbar (if available) to the capture graph.
    /// </summary>
    protected virtual void AddCrossbar()
    {
      Guid filterCategory = DirectShowUtils.Instance().ConvertGuid(FilterCategory.AM_KSCATEGORY_CROSSBAR);
      FilterInfo filterInfo = this.captureDevice.GetFilterInfo(filterCategory);
      this.pDShowFactory.AddCrossbar(filterInfo.Name, filterInfo.DisplayName);
    }

    /// <summary>
    /// Adds a video capture filter to the capture graph.
    /// </summary>
    protected virtual void AddVideoCapture()
    {
      Guid filterCategory = DirectShowUtils.Instance().ConvertGuid(FilterCategory.CLSID_VideoInputDeviceCategory);
      FilterInfo filterInfo = this.captureDevice.GetFilterInfo(filterCategory);
      this.pDShowFactory.AddVideoCapture(filterInfo.Name, filterInfo.DisplayName);
    }

    /// <summary>
    /// Adds an audio capture filter to the capture graph.
    /// </summary>
    protected virtual void AddAudioCapture()
    {
      Guid filterCategory = DirectShowUtils.Instance().ConvertGuid(ClassId.AM_KSCATEGORY_CAPTURE);
      FilterInfo filterInfo = this.captureDevice.GetFilterInfo(filterCategory);
      this.pDShowFactory.AddAudioCapture(filterInfo.Name, filterInfo.DisplayName);
    }


    /// <summary>
    /// Add Hauppauge MPEG HW Encoder to a CaptureDevice.
    /// </summary>
    protected virtual void AddHauppaugeMPEG2HWMultiplexer()
    {
      Guid filterCategory = DirectShowUtils.Instance().ConvertGuid(ClassId._GUID_7a5de1d3_01a1_452c_b481_4fa2b96271e8);
      FilterInfo filterInfo = this.captureDevice.GetFilterInfo(filterCategory);
      this.pDShowFactory.AddHauppaugeMPEGHWEncoder(filterInfo.Name, filterInfo.DisplayName);
    }

    /// <summary>
    /// Is preview pin connection enabled to allow previewing video during capture?
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    protected bool IsCaptureWhilePreviewingEnabled()
    {
      LnLog("IsCaptureWhilePreviewingEnabled...");
      bool captureWhilePreviewingEnabled = true;
      string recordWhilePreviewing = RegistryEditor.Instance().Read(Constants.REG_RECORDWHILEPREVIEWING);
      string recordingMode = RegistryEditor.Instance().Read(this.captureDevice.FriendlyID, Constants.REG_RECORDINGMODE);
      // RecordingMode "1" (manual recording) always enables it and skips both the global registry
      // value and the per-device preview-disabled check.
      if (recordingMode != null && recordingMode.Equals("1"))
      {
        captureWhilePreviewingEnabled = true;
        Log("RecordingMode is set to 1 (Manual recording).");
      }
      else
      {
        if (recordWhilePreviewing != null && recordWhilePreviewing.Equals("0"))
        {
          captureWhilePreviewingEnabled = false;
        }
        if (this.pDShowFactory.DShowUtility.IsPreviewingDisabled(this.captureDevice.FriendlyID))
        {
          captureWhilePreviewingEnabled = false;
        }
      }
      Log(string.Format("isCaptureWhilePreviewingEnabled: {0}", captureWhilePreviewingEnabled.ToString()));
      LogLn("IsCaptureWhilePreviewingEnabled DONE.");
      return captureWhilePreviewingEnabled;
    }

    /// <summary>
    /// Connect video renderer to preview pin of the crossbar / video capture filter.
    /// </summary>
    protected virtual void ConnectVideoRenderer()
    {
    }

    /// <summary>
    /// Gets the volume of the VMR audio renderer.
    /// </summary>
    protected virtual int GetAudioRendererVolume()
    {
      return this.pDShowFactory.GetAudioRendererVolume();
    }

    /// <summary>
    /// Sets the volume of the Default DirectSound Device.
    /// </summary>
    /// <param name="volume">The volume of the Default DirectSound Device.</param>
    protected virtual void SetAudioRendererVolume(int volume)
    {
      LnLog("SetAudioRendererVolume...");
      checked
      {
        Log(string.Format("volume: {0}", volume.ToString()));
        this.pDShowFactory.SetAudioRendererVolume(volume);
        LogLn("SetAudioRendererVolume done.");
      }
    }

    /// <summary>
    /// Initialize video renderer: VMR9.
    /// </summary>
    protected void InitVideoRenderer()
    {
      this.pDShowFactory.InitVideoRenderer((int)this.previewWindow);
    }

    /// <summary>
    /// Sets analog TV format of capture graph.
    /// </summary>
    protected virtual void SetCaptureTvFormat()
    {
      LnLog("SetCaptureTvFormat...");
      int tvFormat = this.pDShowFactory.DShowUtility.ReadCompositeVideoStandard(DirectShowUtils.Instance().CVCultureInfo.AnalogueTVFormat);
      this.SetCaptureTvFormat(tvFormat);
      LogLn("SetCaptureTvFormat done.");
    }

    /// <summary>
    /// Stops the filter graph.
    /// </summary>
    protected virtual void StopGraph()
    {
      int hr = this.pDShowFactory.StopGraph();
      // A negative HRESULT is a failure; zero and positive success codes are ignored.
      if (hr < 0) {
        this.HandleRecorderException(hr, "Could not stop the graph.");
      }
    }

    /// <summary>
    /// Runs the filter graph.
    /// </summary>
    protected virtual void StartGraph()
    {
      int hr = this.pDShowFactory.StartGraph();
      if (hr < 0)
      {
        // These three HRESULTs get a message telling the user to restart the computer; any other
        // failure gets a general message.
        if (hr == Constants.Err_RequestedResourceInUse || hr == Constants.Err_DeviceNotFunctioning || hr == Constants.Err_InsufficientSystemResources)
        {
          this.HandleRecorderException(hr, "The capture card is locked. Please restart your computer.");
        }
        else
        {
          this.HandleRecorderException(hr, "Encountered an exception whilst starting to run graph.");
        }
      }
    }

    /// <summary>
    /// Stops the capture graph from running.
    /// </summary>
    protected virtual void StopInternal()
    {
      LnLog("StopInternal...");
      // How capture is stopped depends on the application source; for any other source only the
      // flag is cleared.
      if (DirectShowUtils.appSrc == ApplicationSource.CVLive)
      {
        this.StopWMStreaming();
      }
      else if (DirectShowUtils.appSrc == ApplicationSource.ALROTIA || DirectShowUtils.appSrc == ApplicationSource.ALROTIAService || DirectShowUtils.appSrc == ApplicationSource.OBLETRA)
      {
        this.StopCapture();
      }
      this.isCapturing = false;
      LogLn("StopInternal DONE.");
    }

    /// <summary>
    /// Sets profile and sink for urn:schemas-microsoft-com:wm:profile-lan low profile for archiving.
    /// </summary>
    protected virtual void ConfigAsfWriter()
    {
    }

    /// <summary>
    /// Prefix such as "[T3]" for the device with friendly ID 3, or "[T*]" when there is no device.
    /// </summary>
    protected virtual string LogPrefix()
    {
      string[] parts = new string[3];
      parts[0] = "[T";
      CaptureDevice device = this.captureDevice;
      if (device != null)
      {
        parts[1] = device.FriendlyID.ToString();
      }
      else
      {
        parts[1] = "*";
      }
      parts[2] = "]";
      return string.Concat(parts);
    }

    /// <summary>
    /// Writes to the tuner's own log when one is set, otherwise to the base logger, so each tuner's
    /// lines can go to a separate file.
    /// </summary>
    protected override void Log(string msg)
    {
      if (this.tunerLog != null)
      {
        Logger.Log(this.tunerLog, string.Format("{0} {1}", this.LogPrefix(), msg));
      }
      else
      {
        base.Log(string.Format("{0} {1}", this.LogPrefix(), msg));
      }
    }

    protected override void LogLn(string msg)
    {
      if (this.tunerLog != null)
      {
        Logger.LogLn(this.tunerLog, string.Format("{0} {1}", this.LogPrefix(), msg));
      }
      else
      {
        base.LogLn(string.Format("{0} {1}", this.LogPrefix(), msg));
      }
    }

    protected override void LnLog(string msg)
    {
      if (this.tunerLog != null)
      {
        Logger.LnLog(this.tunerLog, string.Format("{0} {1}", this.LogPrefix(), msg));
      }
      else
      {
        base.LnLog(string.Format("{0} {1}", this.LogPrefix(), msg));
      }
    }

    /// <summary>
    /// Handles exceptions generated from the filter graph.
    /// </summary>
    /// <param name="hr">the error code</param>
    /// <param name="errMsg">An error message.</param>
    /// <param name="eventCode">event code.</param>
    /// <param name="errorCode">error code.</param>
    protected override void HandleRecorderException(int hr, string errMsg, int eventCode, int errorCode)
    {
      // Clears the scanning and capturing flags before the base handler runs, so they are already
      // false if it throws.
      this.isScanningTv = false;
      this.isCapturing = false;
      // Network errors replace the caller's message so the user sees a network failure instead.
      if (this.pDShowFactory.DShowUtility.IsDShowCodeNetworkError(eventCode, errorCode))
      {
        errMsg = "Operation aborted because of a network error!";
      }
      base.HandleRecorderException(hr, errMsg, eventCode, errorCode);
    }

    /// <summary>
    /// Handles exceptions generated from the filter graph.
    /// </summary>
    /// <param name="hr">the error code</param>
    /// <param name="errMsg">An error message.</param>
    protected override void HandleRecorderException(int hr, string errMsg)
    {
      this.isScanningTv = false;
      this.isCapturing = false;
      base.HandleRecorderException(hr, errMsg);
    }

    /// <summary>
    /// Hide preview screen for user.
    /// </summary>
    protected void ShowBlackPreviewScreen()
    {
      Control control = null;
      if (this.previewWindow != 0)
      {
        control = Control.FromChildHandle(new IntPtr((int)this.previewWindow));
        if (control != null)
        {
          // Hiding the control and showing it again forces a repaint, which blanks the preview
          // area.
          control.Visible = false;
          control.Visible = true;
        }
      }
    }

    protected void AddSBESource(string fullPathToFile, [MarshalAs(UnmanagedType.U1)] bool timeshifting, byte tunerFriendlyID)
    {
      this.pDShowFactory.AddSBESource(fullPathToFile, timeshifting, tunerFriendlyID);
    }

    protected void AddSBESinkFilter(byte tunerFriendlyID)
    {
      if (this.recordFormat == DTTRecordFormat.wtv)
      {
        string sbeProfileDirectory = this.fullPathToSBEProfileDirectory;
        if (sbeProfileDirectory != null)
        {
          // Uses the SBE profile directory when one is set, otherwise the folder that holds the
          // capture file.
          this.pDShowFactory.ConfigSBEConfigInfo(tunerFriendlyID, new DirectoryInfo(sbeProfileDirectory));
        }
        else
        {
          this.pDShowFactory.ConfigSBEConfigInfo(tunerFriendlyID, new DirectoryInfo(Path.GetDirectoryName(this.captureFilename)));
        }
        this.pDShowFactory.AddSBESink2(tunerFriendlyID);
      }
      else
      {
        // Only WTV is accepted; any other format is reported as a recorder error and no sink is
        // added.
        this.HandleRecorderException(Constants.E_FAIL, "Detected unsupported recrod format!");
      }
    }

    protected virtual void OnServiceChanged(AutoResetEvent pScanNextTvChannelEvent)
    {
    }
  }
  #endregion

  #region Public class WaitHandleWrapper 
  /// <summary>
  /// Passed as the run thread's start argument: one event for the thread to signal once it has
  /// started, and the channel-scan event, which may be null.
  /// </summary>
  public class WaitHandleWrapper
  {
    public AutoResetEvent pChannelScanWaitHandle;

    public AutoResetEvent pRunThreadWaitHandle;

    public WaitHandleWrapper(AutoResetEvent pRunThreadEvent, AutoResetEvent pChannelScanEvent)
    {
      this.pChannelScanWaitHandle = pChannelScanEvent;
      this.pRunThreadWaitHandle = pRunThreadEvent;
    }
  }
  #endregion
}

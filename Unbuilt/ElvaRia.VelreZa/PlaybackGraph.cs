/*
 * Abstract base for DirectShow playback graphs. It holds the filter and renderer interface
 * pointers, and subclasses build the graph through the abstract source, demuxer, decoder and
 * connect steps. The video renderer choice (VMR7, VMR9 or EVR) is read from the registry once in
 * AddVideoRenderer. That choice then routes every later add, init, position, repaint and remove
 * call to the matching renderer-specific method. Start launches a monitoring thread and blocks on
 * an event handshake. Seeking goes through the CurrentRefPosition setter. Errors put the graph
 * into the Error state before a VelreZaException is thrown.
 */
namespace ElvaRia.VelreZa;

using System;
using System.Runtime.InteropServices;
using ElvaRia.VelreZa.BuildRenderer;
using System.Threading;

public abstract partial class PlaybackGraph : CVEditPlayerGraph
{
    private bool isDisposed;
    protected string sourceVideoFullPath;
    protected unsafe HWND__* previewWindow;
    protected tagRECT rcDest;
    protected int previewHeight;
    protected int previewWidth;
    protected Guid previewSubtype;
    protected Thread runThread;
    /// <summary>
    /// Handshake event for Start. It is created signaled in the constructor, then closed and set to
    /// null at the end of every Start call.
    /// </summary>
    protected ManualResetEvent startPreviewEvent;
    protected unsafe IBaseFilter* pFileSourceReader;
    protected unsafe IBaseFilter* pDemuxer;
    protected unsafe IBaseFilter* pVideoDecoder;
    protected unsafe IBaseFilter* pAudioDecoder;
    protected unsafe IBaseFilter* pVideoRenderer;
    protected unsafe IBaseFilter* pAudioRenderer;
    protected unsafe IBaseFilter* pColorSpaceConverter;
    protected unsafe IBaseFilter* pAviDecompressor;
    protected unsafe IAudioProcessor* pIAudioProcessor;
    protected unsafe IVMRWindowlessControl* pIVmrWindowlessControl;
    protected unsafe IVMRFilterConfig* pIVmrFilterConfig;
    protected unsafe IVMRWindowlessControl9* pIVmrWindowlessControl9;
    protected unsafe IVMRFilterConfig9* pIVmrFilterConfig9;
    protected unsafe IMFVideoDisplayControl* pIMFVideoDisplayControl;
    protected unsafe IMediaSeeking* pIMediaSeeking;
    /// <summary>
    /// Selects the renderer branch in every dispatch method below. It defaults to VMR7 until
    /// AddVideoRenderer reads the registry.
    /// </summary>
    protected VMR previewVMR;
    protected unsafe IBaseFilter* pPitchShift;
    protected bool vmrIsSet;
    /// <summary>
    /// The seek setter compares against this value, so it must track the real position for seeks to
    /// happen.
    /// </summary>
    protected long currentPositionRef;
    protected long durationRef;
    protected bool usePitchShift;
    protected StreamContent streamContent;
    protected short videoStreamIndex;
    protected short audioStreamIndex;
    protected double playbackRate;
    protected float indexProgress;
    protected long avgTimePerFrame;
    protected CVEditPlayerDShowUtils pDSUtility;
    protected AspectRatio dar;
    protected string indexPath;
    protected bool isIndexDone;
    protected bool foundAudioRenderer;

    public abstract override void Build();

    public abstract void UseIndexFile([MarshalAs(UnmanagedType.U1)] bool enableIndex);

    protected abstract void AddFileSourceFilter();

    protected abstract void AddDemuxer();

    protected abstract void AddVideoDecoder();

    protected abstract void AddAudioDecoder();

    protected abstract void ConnectPlaybackGraphFilters();

    public bool IsIndexDone
    {
        get
        {
            return this.isIndexDone;
        }
    }

    /** Playback Preview Window Handle property */

    public unsafe IntPtr PreviewWindow
    {
        set
        {
            // The handle is stored as a raw window pointer and handed back unchanged by the
            // getter.
            previewWindow = (HWND__*)value.ToInt32();
        }
        get
        {
            return new IntPtr(previewWindow);
        }
    }

    public int AudioVolume
    {
        get
        {
            return GetAudioVolume();
        }
        set
        {
            SetAudioVolume(value);
        }
    }

    public long CurrentRefPosition
    {
        set
        {
            // A seek happens only when the requested position differs from the stored one. An
            // equal value is logged and ignored. The property has no getter.
            if (currentPositionRef != value)
            {
                SeekTo(value);
            }
            else
            {
                long newValue = value;
                long oldValue = currentPositionRef;
                Log(String.Format("Bad, currentRefPos = {0}, currentPositionRef = {1}",
                    newValue.ToString(), oldValue.ToString()));
            }
        }
    }


    public string SourceVideoFullPath
    {
        set
        {
             sourceVideoFullPath = value;
        }
    }

    public double PlaybackRate
    {
        get
        {
            return playbackRate;
        }
    }

    public bool UsePitchShift
    {
        get
        {
            return usePitchShift;
        }
        set
        {
            usePitchShift = value;
        }
    }

    public float IndexProgress
    {
        get
        {
            return indexProgress;
        }
    }

    public long AverageTimePerFrame
    {
        get
        {
            return avgTimePerFrame;
        }
    }

    public String IndexPath
    {
        get
        {
            return indexPath;
        }
        set
        {
            indexPath = value;
            // Ensures a trailing backslash, so "C:\idx" becomes "C:\idx\". A null value makes
            // EndsWith throw.
            if (!indexPath.EndsWith("\\"))
            {
                indexPath = indexPath + "\\";
            }
        }
    }

    //
    // Constructor
    //
    /** PlaybackGraph constructor.
     * Primitives are initialized.
     */

    public unsafe PlaybackGraph()
    {
        OperatingSystemDetector osDetector = null;
        bool initSuccessfully = false;

        try
        {
            isDisposed = false;

            sourceVideoFullPath = null;
            previewWindow = null;
            // The defaults are a 320×240 RGB24 preview on VMR7. foundAudioRenderer starts true.
            previewHeight = 240;
            previewWidth = 320;
            previewSubtype = CVEditPlayerDShowUtils.ConvertGuid(Module1.MEDIASUBTYPE_RGB24);
            runThread = null;
            // Created signaled. Start resets it before waiting, otherwise the wait would return at
            // once.
            startPreviewEvent = new System.Threading.ManualResetEvent(true);
            pFileSourceReader = null;
            pDemuxer = null;
            pVideoDecoder = null;
            pAudioDecoder = null;
            pVideoRenderer = null;
            pAudioRenderer = null;
            pIVmrWindowlessControl = null;
            pIVmrFilterConfig = null;
            pIVmrWindowlessControl9 = null;
            pIVmrFilterConfig9 = null;
            pIMediaSeeking = null;
            previewVMR = VMR.VMR7;
            pPitchShift = null;
            vmrIsSet = false;
            currentPositionRef = 0;
            durationRef = 0;
            usePitchShift = false;
            indexProgress = 0;
            avgTimePerFrame = 0;
            indexPath = null;
            this.isIndexDone = false;
            this.foundAudioRenderer = true;

            pDSUtility = CVEditPlayerDShowUtils.Instance();

            // check operating system
            osDetector = new OperatingSystemDetector();
            osDetector.ShowLogMsg = false;
            osDetector.QueryForProperties();

            // Publishes this graph's detector to the shared static field, which subclasses read
            // when choosing decoders. Logging from the detector is turned off before it is
            // queried.
            CVEditPlayerDShowUtils.osDetector = osDetector;

            initSuccessfully = true;
        }
        finally
        {
            // Any exception before the flag is set triggers Dispose, so partly built state is
            // released before the exception leaves the constructor.
            if (!initSuccessfully)
            {
                Dispose();
            }
        }
    }

    /** 
     * Start preview after building the graph.
     */

    public override void Start()
    {
        bool success;
        ThreadStart myThreadDelegate = null;

        try
        {
            this.LogConnectedFiltersInfo();

            // The check is for exactly Running. A thread in any other state, such as
            // WaitSleepJoin, counts as inactive, and a new thread is started.
            if (runThread == null || runThread.ThreadState != ThreadState.Running)
            {
                if (startPreviewEvent == null)
                {
                    startPreviewEvent = new System.Threading.ManualResetEvent(true);
                }
                // Resetting makes the WaitOne below block until the event is set again, rather
                // than passing on the signal left by the constructor.
                success = startPreviewEvent.Reset();
                if (!success)
                {
                    Log("Could not set startPreviewEvent to nonsignaled.");
                }

                myThreadDelegate = new ThreadStart(MonitorDShowEvents);
                runThread = new System.Threading.Thread(myThreadDelegate);
                runThread.Start();

                success = startPreviewEvent.WaitOne();//wait until the previewEvent receives a signal
                if (!success)
                {
                    Log("startPreviewEvent didn't receive signal.");
                }

                // After the signal arrives, Start waits a fixed extra second before returning.
                Thread.Sleep(1000);
                Log("startPreviewEvent is notified.");
            }
            else
            {
                Log("runThread is active.");
            }

            
        }
        finally
        {
            // Runs on every path, so the next Start call finds null and creates a fresh event.
            if (startPreviewEvent != null)
            {
                startPreviewEvent.Close();
                startPreviewEvent = null;
            }
        }
    }

    /**
     * Perform repaint on the graph
     */

    public void RepaintRenderer()
    {
        // Repaints only when a renderer has been set up and the graph is running or paused.
        // Otherwise the call does nothing.
        if (this.vmrIsSet == false
            || (base.graphState != CVEditPlayerGraphState.Running
                && base.graphState != CVEditPlayerGraphState.Paused))
        {
            return;
        }
        
        if (previewVMR == VMR.VMR7)
        {
            RepaintVMR7();
        }
        else if (previewVMR == VMR.VMR9)
        {
            RepaintVMR9();
        }
        else if (previewVMR == VMR.EVR)
        {
            RepaintEVR();
        }
    }

    public virtual void Stop()
    {
        // The stopping flag is set before StopGraph runs.
        this.isStopping = true;
        StopGraph();
    }

    public virtual void Pause()
    {
        this.PauseGraph();
    }

    protected override void Run()
    {
        StartGraph();
    }

    public override void Dispose()
    {
        base.Dispose();
    }

	public void StepFrames(int lFrames)
	{
		LnLog("StepFrames...");
		// The graph is paused first, so stepping leaves playback paused at the new position.
		PauseGraph();
        long newRefPosition;
        int hr = CVEditPlayerDShowUtils.S_OK;

        newRefPosition = this.currentPositionRef;

        // With avgTimePerFrame = 400,000 and lFrames = 3, the position moves forward by 1,200,000.
        // A negative lFrames steps backward. The int times long product is computed as long.
        if (this.avgTimePerFrame > 0)
        {
            newRefPosition = newRefPosition + lFrames * this.avgTimePerFrame;
        }
        else
        {
            // When the frame duration is unknown, each frame counts as ONE_HUNDRED_NANO_SEC units.
            newRefPosition = newRefPosition + lFrames * CVEditPlayerConstants.ONE_HUNDRED_NANO_SEC;
        }

        // Goes through the setter, so lFrames = 0 logs and does not seek.
        this.CurrentRefPosition = newRefPosition;
	}

    protected void AddVideoRenderer()
    {
        string readValue = null;

        readValue = CVEditPlayerRegistryEditor.ReadCVLibraryRegistry(CVEditPlayerConstants.REG_CV_EDITOR_VMR);
        if (readValue != null)
        {
            // The trimmed, case-sensitive registry value "9" selects VMR9 and "EVR" selects EVR.
            // Any other value, or a missing one, falls back to VMR7.
            if (readValue.Trim().Equals("9"))
            {
                previewVMR = VMR.VMR9;
            }
            else if (readValue.Trim().Equals("EVR"))
            {
                previewVMR = VMR.EVR;
            }
            else
            {
                previewVMR = VMR.VMR7;
            }
        }
        else
        {
            previewVMR = VMR.VMR7;
        }

        if (previewVMR == VMR.VMR7)
        {
            AddVMR7();
        }
        else if (previewVMR == VMR.VMR9)
        {
            AddVMR9();
        }
        else if (previewVMR == VMR.EVR)
        {
            AddEVR();
        }
        else
        {
            HandleException(CVEditPlayerDShowUtils.E_FAIL, "Detected Video Renderer is not supported!");
        }
    }

    protected void RemoveVideoRenderer()
    {
        // Cleared first so RepaintRenderer stops touching the renderer while it is being removed.
        vmrIsSet = false;

        if (previewVMR == VMR.VMR7)
        {
            RemoveVMR7();
        }
        else if (previewVMR == VMR.VMR9)
        {
            RemoveVMR9();
        }
        else if (previewVMR == VMR.EVR)
        {
            RemoveEVR();
        }
    }

    
    
    /**
     * This is the default implementation of ConnectVideoRenderer.
     * Depending on OS, this has to be overrided.
     */
    protected virtual void ConnectVideoRenderer()
    {

    }

    protected void InitVideoRenderer()
    {
        if (previewVMR == VMR.VMR9)
        {
            InitVMR9();
        }
        else if (previewVMR == VMR.VMR7)
        {
            InitVMR7();
        }
        else if (previewVMR == VMR.EVR)
        {
            InitEVR();
        }
        else
        {
            HandleException(CVEditPlayerDShowUtils.E_FAIL, "Invalid video renderer!");
        }
    }

    protected virtual void SetPreviewVideoPosition()
    {
        if (previewVMR == VMR.VMR7)
        {
            SetVMR7PreviewVideoPosition();
        }
        else if (previewVMR == VMR.VMR9)
        {
            SetVMR9PreviewVideoPosition();
        }
        else if (previewVMR == VMR.EVR)
        {
            SetEVRPreviewVideoPosition();
        }
        else
        {
            HandleException(CVEditPlayerDShowUtils.E_FAIL, "Invalid video renderer!");
        }
    }

    protected virtual string LogPrefix()
    {
        // Produces "[time,date]" using the current culture's long-time and short-date formats. It
        // reads the clock twice.
        return "[" +
               System.DateTime.Now.ToLongTimeString() +
               "," +
               System.DateTime.Now.ToShortDateString() +
               "]";
    }

    protected void Log(string msg)
    {
        base.Log(String.Format("{0} {1}", this.LogPrefix(), msg));
    }

    protected void LogLn(string msg)
    {
        // LogLn appends CRLF after the message, while LnLog below puts CRLF before the prefix.
        base.Log(String.Format("{0} {1}\r\n", this.LogPrefix(), msg));
    }

    protected void LnLog(string msg)
    {
        base.Log(String.Format("\r\n{0} {1}", this.LogPrefix(), msg));
    }

    /** Handle Exceptions and Errors.
     */
    protected override void HandleException(int hr, String errMsg)
    {
        VelreZaException ex = null;

        // The state is marked Error before the exception is built, so callers that catch it see
        // the failed state.
        this.graphState = CVEditPlayerGraphState.Error;
        ex = new VelreZaException(hr, errMsg);

        LnLog(ex.ToString());

        throw ex;
    }

    /**
     * The default implementation of this method
     */
    protected virtual void CheckStreamContent()
    {
    }

    private double value2db(double value)
    {
        double result;

        // 20·log10(value): 10 gives 20 and 0.1 gives -20. Zero or negative input returns 0, the
        // same result as 1.
        if (value > 0)
        {
            result = Math.Log10(value) * 20;
        }
        else
        {
            result = 0;
        }

        return result;
    }

    /**
     * db = 20 log (10, value)
     **/
    private double db2value(double db)
    {
        double result;
        // Inverse of value2db: -20 gives 0.1 and 0 gives 1.
        double value = Math.Pow(10, db / 20);

        result = value;

        return result;
    }
}

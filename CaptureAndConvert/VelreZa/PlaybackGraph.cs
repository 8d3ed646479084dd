using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Reflection.Emit;
using System.Threading;
using System.Runtime.InteropServices;
using Microsoft.VisualC;
using CaptureAndConvert.Utilities;
using CaptureAndConvert.Graphs;

namespace CaptureAndConvert.VelreZa
{
    #region PlaybackGraph

    /// <summary>
    /// Abstract base class for preview graphs. Child classes implement preview of 
    /// realtime capture content, as well as playback of completed recordings.
    /// </summary>
    public abstract partial class PlaybackGraph : Graph
    {
        // ==========================================================

        #region Constructors

        // ==========================================================

        /// <summary>
        /// default constructor
        /// </summary>
        public unsafe PlaybackGraph()
        {
            // Stays false if any initialisation below throws. The finally block does no cleanup in
            // that case.
            bool ok = false;
            try
            {
                this.isDisposed = false;

                this.sourceVideoFullPath = null;
                this.previewWindow = null;
                this.previewHeight = 240;
                this.previewWidth = 320;
                // The default preview is 320x240 in RGB24.
                this.previewSubtype = DirectShowUtils.Instance().ConvertGuid(Module1.MEDIASUBTYPE_RGB24);
                this.runThread = null;
                this.currentPositionRef = 0;
                this.durationRef = 0;

                this.usePitchShift = false;
                this.streamContent = StreamContent.AudioVideo;
                // A stream index of -1 means no stream has been chosen yet.
                this.videoStreamIndex = -1;
                this.audioStreamIndex = -1;

                this.indexProgress = 0.0f;
                this.avgTimePerFrame = 0;
                this.indexPath = null;

                this.isIndexDone = false;

                this.rawPCMAudioBuffer = new List<byte>();

                this.exitApp = false;

                this.origStopTime = 0;

                this.isSourceDataURL = false;

                this.bufferingPercentage = 0;

                pDShowFactory = new DShowFactory();
                // Indexing progress from the factory is sent to OnEventTSIndexingProgress. Dispose
                // removes the same handler.
                this.pDShowFactory.TSIndexingProgressCallback += new TSIndexingProgress(OnEventTSIndexingProgress);

                bool audioRendererSupported = DirectShowUtils.IsAudioRendererSupported();
                // Records whether an audio renderer exists on this system.
                this.foundAudioRenderer = audioRendererSupported;
                this.Log(string.Format("Is audio renderer availableL {0}", audioRendererSupported.ToString()));

                ok = true;
            }
            finally
            {
                if (ok == false)
                {
                    // construction was not successfull, perform any cleanup here
                }
            }
        }

        #endregion Constructors


        // ==========================================================

        #region Properties

        // ==========================================================

        /// <summary>
        /// PCMAudio buffer
        /// </summary>
        public List<byte> PCMAudioBuffer
        {
            get { return this.rawPCMAudioBuffer; }
        }


        /// <summary>
        /// See if a playback graph is indexed
        /// </summary>
        public bool IsIndexDone
        {
            get { return this.isIndexDone; }
        }



        /// <summary>
        /// Window on which to display video
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1044:PropertiesShouldNotBeWriteOnly")]
        public unsafe IntPtr PreviewWindow
        {
            set
            {
                // ToInt32 throws on a 64-bit handle that doesn't fit in 32 bits, so this setter
                // assumes a 32-bit process.
                this.previewWindow = (HWND__*) value.ToInt32();
            }

            get
            {
                return new IntPtr(this.previewWindow);
            }
        }

        /// <summary>
        /// Volume of the audio renderer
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
        /// Seeks to the given position
        /// </summary>
        public virtual long CurrentPositionRef
        {
            get { return this.pDShowFactory.GetCurrentPosition(); }
            set
            {
                // Setting this property seeks instead of storing a value. There is no getter.
                this.SeekTo(value);
            }
        }

        /// <summary>
        /// sourceVideoFullPath
        /// </summary>
        public String SourceVideoFullPath
        {
            set
            {
                this.sourceVideoFullPath = value;
            }

        }

        /// <summary>
        /// Playback rate
        /// </summary>
        public double PlaybackRate
        {
            get { return this.playbackRate; }
            set
            {
                int hr = this.pDShowFactory.SetRate(value);
                if (hr < 0)
                {
                    this.HandleException(hr, "Could not set the playback rate.");
                }
                this.playbackRate = value;
            }
        }

        /// <summary>
        /// Set Audio Pitch
        /// </summary>
        public double AudioPitch
        {
            get
            {
                // With pitch shift off, the getter reports 1.0 and the setter raises an error.
                // UsePitchShift has to be enabled before the pitch is set.
                if (this.usePitchShift)
                {
                    return this.pDShowFactory.AudioPitch;
                }
                else
                {
                    return 1.0;
                }
            }

            set
            {
                if (this.usePitchShift)
                {
                    this.pDShowFactory.AudioPitch = value;
                }
                else
                {
                    this.HandleException(unchecked((int)0x8000FFFF), "Audio pitch cannot be set unless pitch shift is enabled.");
                }
            }
        }

        /// <summary>
        /// Whether to use Pitch shifter
        /// </summary>
        public bool UsePitchShift
        {
            get { return this.usePitchShift; }
            set { this.usePitchShift = value; }
        }


        /// <summary>
        /// Turn indexing on/off
        /// </summary>
        /// <param name="enableIndex">turn index on if true, off otherwise</param>
        public virtual void UseIndexFile(bool enableIndex)
        {
            this.isIndexDone = !enableIndex;
        }


        /// <summary>
        /// If using index progress indicator
        /// </summary>
        public float IndexProgress
        {
            get { return this.indexProgress; }
        }

        /// <summary>
        /// Average time per frame
        /// </summary>
        public long AverageTimePerFrame
        {
            get { return this.avgTimePerFrame; }
        }

        /// <summary>
        /// The path to write the index file to
        /// </summary>
        public String IndexPath
        {
            get { return this.indexPath; }
            set 
            {
                this.indexPath = value;

                // A trailing backslash is added so file names can be appended directly, for
                // example "C:\idx" becomes "C:\idx\". A null value throws at EndsWith.
                if (!value.EndsWith("\\"))
                {
                    this.indexPath += "\\";
                }
            }
        }

        /// <summary>
        /// If the source is from a Uri
        /// </summary>
        public Boolean IsSourceDataURL
        {
            get { return this.isSourceDataURL; }
            set { this.isSourceDataURL = value; }
        }

        /// <summary>
        /// Get buffer progress for network streaming
        /// </summary>
        public uint BufferingPercentage
        {
            get { return this.GetBufferProgress(); }
        }
        #endregion Properties


        // ==========================================================

        #region Methods

        // ==========================================================

        /// <summary>
        /// Builds the filter graph, and connects all the filters
        /// </summary>
        public override void Build()
        {
            this.LnLog("PlaybackGraph::Build...");
            this.graphState = GraphState.Building;
            this.ConnectPlaybackGraphFilters();
            this.CheckStreamContent();
            this.durationRef = this.pDShowFactory.GetDuration();
            this.contentStop = this.durationRef;
            this.segmentStop = this.durationRef;
            this.graphState = GraphState.Built;
            this.LogLn("PlaybackGraph::Build done.");
        }


        /// <summary>
        /// Sets up the filter graph and connects all of the DirectShow filters needed
        /// for playback.
        /// </summary>
        protected virtual void ConnectPlaybackGraphFilters()
        {
            int hr = this.pDShowFactory.AddAsyncFileSource(this.sourceVideoFullPath);
            if (hr < 0)
            {
                this.HandleException(hr, "Could not add the source filter.");
            }
            hr = this.pDShowFactory.RenderSource();
            if (hr < 0)
            {
                this.HandleException(hr, "Could not render the source.");
            }
            this.ConnectVideoRenderer();
        }



        /// <summary>
        /// Starts the filter graph
        /// </summary>
        public override void Start()
        {
            this.StartGraph();
        }


        /// <summary>
        /// Repaint video player
        /// </summary>
        public unsafe void RepaintRenderer()
        {
            this.pDShowFactory.RepaintVMR(true, this.previewWindow);
        }

        /// <summary>
        /// Stops the preview graph
        /// </summary>
        public override void Stop()
        {
            this.StopGraph();
        }

        /// <summary>
        /// Pause video playback
        /// </summary>
        public virtual void Pause()
        {
            this.PauseGraph();
        }

        /// <summary>
        /// clean exit
        /// </summary>
        public virtual void Exit()
        {
            this.isStopping = true;
            this.exitApp = true;            
            this.Stop();
        }

        /// <summary>
        /// Starts the thread that monitors the DirectShow event queue. 
        /// </summary>
        public virtual void StartThreadToMonitorDShowEvents()
        {
            this.LnLog("StartThreadToMonitorDShowEvents...");

            // does thread already exist?
            if (runThread != null)
            {
                // A monitor thread that is already running is reused. A thread in any other state
                // is replaced by a new one.
                if (runThread.ThreadState == System.Threading.ThreadState.Running)
                {
                    this.Log("runThread is active.");
                    this.LogLn("StartThreadToMonitorDShowEvents done.");
                    return;
                }
            }

            // start a thread to receive and process media events
            ManualResetEvent runThreadMREvent = new ManualResetEvent(true);
            // The event starts out signalled and is reset here, so the WaitOne below only returns
            // once Run signals it.
            if (runThreadMREvent.Reset() == false)
            {
                this.HandleRecorderException(Constants.E_FAIL, "Could not set runThreadMREvent to nonsignaled.");
            }

            this.runThread = ThreadFactory.CreateThread(this.Run);
            // A foreground thread keeps the process alive until Run returns. Dispose sets exitApp
            // and joins the thread to end it.
            this.runThread.IsBackground = false;
            this.runThread.Name = "Playback thread";
            // The event is passed to Run so it can signal that it has started. The event is closed
            // only after that signal arrives.
            this.runThread.Start(runThreadMREvent);

            // wait for signal from Run method that runThread is started
            if (runThreadMREvent.WaitOne() == false)
            {
                this.HandleRecorderException(Constants.E_FAIL, "runThreadMREvent didn't receive signal.");
            }

            runThreadMREvent.Close();

            this.LogLn("StartThreadToMonitorDShowEvents done.");
        }


        [SuppressMessage("Microsoft.Usage", "CA1806")]
        [SuppressMessage("Microsoft.Design", "CA1031")]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            this.LnLog("PlaybackGraph::Dispose...");

            if (!isDisposed)
            {
                try
                {
                    if (disposing)
                    {
                        // Stop flags are set first so the Run loop can see them during the sleep
                        // and the join.
                        this.isStopping = true;
 
                        // wait on thread that was looping
                        this.exitApp = true;
                        Thread.Sleep(500);
                        if (this.runThread != null)
                        {
                            this.Log("runThread is alive.");

                            try
                            {
                                this.Log("Wait for runThread to exit...");
                                // Waits up to 30 seconds. After that the reference is dropped
                                // whether or not the thread has exited.
                                this.runThread.Join(30000);
                            }
                            catch (Exception e1)
                            {
                                this.Log(e1.ToString());
                            }
                            this.runThread = null;
                            this.Log("runThread is aborted");
                        }
                    } // end managed resources clean up

                    if (pDShowFactory != null)
                    {
                        // The handler is removed before the factory is disposed, so no progress
                        // callback reaches this object afterwards.
                        this.pDShowFactory.TSIndexingProgressCallback -= new TSIndexingProgress(OnEventTSIndexingProgress);

                        // remove "capture*.grf" files in the current working dir
                        this.pDShowFactory.DShowUtility.RemoveTempGraphFiles();

                        // clean up unmanaged objects
                        this.pDShowFactory.Dispose();
                    }
                }
                finally
                {
                    base.Dispose(disposing);
                }
            }
            this.isDisposed = true;

            this.graphState = GraphState.Disposed;

            this.LogLn("PlaybackGraph::Dispose done.");
        }	
		
        /// <summary>
        /// Disposes the preview graph
        /// </summary>
        public override void Dispose()
        {
            base.Dispose();
        }


        /// <summary>
        /// Step frames
        /// </summary>
        /// <param name="lFrames">number of frames to step</param>
        public void StepFrames(int lFrames)
        {
            this.LnLog("StepFrames...");

            PauseGraph();

            long currentPositionRef = this.currentPositionRef;
            long avgTimePerFrame = this.avgTimePerFrame;
            if (avgTimePerFrame > 0)
            {
                // Time units are 100 ns. For example, 3 frames at 400000 per frame (25 fps) moves
                // the position by 1200000.
                currentPositionRef = currentPositionRef + (lFrames * avgTimePerFrame);
            }
            else
            {
                // Without a known frame time, each frame steps one second (10000000 units), so -2
                // moves back two seconds.
                currentPositionRef = currentPositionRef + (lFrames * 10000000L);
            }

            // The position used is the stored field. The graph is paused first, so the step does
            // not run on while playing.
            this.SeekTo(currentPositionRef);
        }


        /// <summary>
        /// Saves a bitmap of the current video frame to the specified file
        /// </summary>
        /// <param name="fullPathToOutputFile">fully qualified name for saved image file, with
        /// extension .bmp</param>
        public void GrabAScreenImage(String fullPathToOutputFile)
        {
            this.pDShowFactory.GrabAScreenImage(this.dar, fullPathToOutputFile);
        }

        /// <summary>
        /// Get buffering percentage.
        /// </summary>
        /// <returns>buffering percentage</returns>
        public virtual uint GetBufferProgress()
        {
            return 0;
        }

        /// <summary>
        /// Save target to another file
        /// </summary>
        /// <param name="fullPathToOutputFile">path to the target file</param>
        public virtual void SaveFile(string fullPathToOutputFile)
        {
            return;
        }


        /// <summary>
        /// Connects the video renderer filters in preview mode
        /// </summary>
        protected virtual void ConnectVideoRenderer()
        {
            return;
        }


        /// <summary>
        /// Gets the volume of the audio renderer
        /// </summary>
        /// <returns>integer volume of audio renderer</returns>
        protected virtual int GetAudioRendererVolume()
        {
            return this.pDShowFactory.GetAudioRendererVolume();
        }


        /// <summary>
        /// Sets the volume of the audio renderer
        /// </summary>
        /// <param name="volume">new volume for the audio renderer</param>
        protected void SetAudioRendererVolume(int volume)
        {
            this.pDShowFactory.SetAudioRendererVolume(volume);
        }

        /// <summary>
        /// Stops the preview graph
        /// </summary>
        protected virtual void StopGraph()
        {
            int hr = this.pDShowFactory.StopGraph();
            // A negative HRESULT is a failure. The state is still set to Stopped only if
            // HandleException returns.
            if (hr < 0)
            {
                this.HandleException(hr, "Could not stop the graph.");
            }

            this.graphState = GraphState.Stopped;
        }


        /// <summary>
        /// Write entry to log file
        /// </summary>
        /// <param name="msg">message to log</param>
        protected override void Log(String msg)
        {
            base.Log(msg);
        }


        /// <summary>
        /// Write entry to log file with a lagging new-line marker
        /// </summary>
        /// <param name="msg">message to log</param>
        protected override void LogLn(String msg)
        {
            base.LogLn(msg);
        }


        /// <summary>
        /// Write entry to log file with a leading new-line marker
        /// </summary>
        /// <param name="msg">message to log</param>
        protected override void LnLog(String msg)
        {
            base.LnLog(msg);
        }


        /// <summary>
        /// Exception handling
        /// </summary>
        /// <param name="hr">hresult</param>
        /// <param name="errMsg">message</param>
        protected virtual void HandleException(int hr, String errMsg)
        {
            base.HandleRecorderException(hr, errMsg);
        }


        /// <summary>
        /// Check if the stream contains audio, video, or both
        /// </summary>
        protected virtual void CheckStreamContent()
        {
            return;
        }


        /// <summary>
        /// Progress event handler
        /// </summary>
        /// <param name="progress">index progress</param>
        protected void OnEventTSIndexingProgress(double progress)
        {
            // Runs on whatever thread the factory raises the callback from, and narrows the value
            // from double to float.
            this.indexProgress = (float)progress;
        }

        /// <summary>
        /// Whether the stream has both audio and video
        /// </summary>
        /// <returns>true if both are there, false otherwise</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        protected bool HasAudioAndVideo()
        {
            return this.streamContent == StreamContent.AudioVideo;
        }

        /// <summary>
        /// Whether the stream contains audio only
        /// </summary>
        /// <returns>true if is the case, false otherwise</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        protected bool HasAudioOnly()
        {
            return this.streamContent == StreamContent.Audio;
        }

        /// <summary>
        /// Whether the stream contains video only
        /// </summary>
        /// <returns>true if is the case, false otherwise</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        protected bool HasVideoOnly()
        {
            return this.streamContent == StreamContent.Video;
        }

        /// <summary>
        /// Convert input value to dB
        /// </summary>
        /// <param name="value">value to check</param>
        /// <returns>size in dB</returns>
        private double value2db(double value)
        {
            if (value > 0)
            {
                // Amplitude ratio to decibels. For example, 0.5 gives about -6.02 dB. Zero or
                // negative input returns 0 instead of negative infinity.
                return Math.Log10(value) * 20;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Conver input dB value to magnitude
        /// </summary>
        /// <param name="db">the dB value to check</param>
        /// <returns>double size</returns>
        private double db2value(double db)
        {
            // The inverse of value2db. For example, -6.02 dB gives about 0.5.
            return Math.Pow(10, db / 20);
        }

        #endregion Methods


        // ==========================================================

        #region Fields

        // ==========================================================

        private bool isDisposed;

        /// <summary>
        /// sourceVideoFullPath
        /// </summary>
        protected String sourceVideoFullPath;

        /// <summary>
        /// handle to the video preview window
        /// </summary>
        protected unsafe HWND__* previewWindow;

        /// <summary>
        /// the rectangle to draw the preview into
        /// </summary>
        protected tagRECT rcDest;

        /// <summary>
        /// height of the preview video
        /// </summary>
        protected int previewHeight;

        /// <summary>
        /// width of the preview video
        /// </summary>
        protected int previewWidth;

        /// <summary>
        /// subtype GUID of the preview video
        /// </summary>
        protected Guid previewSubtype;

        /// <summary>
        /// Thread that receives events from DirectShow
        /// </summary>
        protected Thread runThread;

        /// <summary>
        /// current position
        /// </summary>
        protected long currentPositionRef;

        /// <summary>
        /// content length
        /// </summary>
        protected long durationRef;

        /// <summary>
        /// If want to use pitch shift
        /// </summary>
        protected bool usePitchShift;

        /// <summary>
        /// For demuxing 
        /// </summary>
        protected StreamContent streamContent;

        /// <summary>
        /// video stream id number to use
        /// </summary>
        protected short videoStreamIndex;
        /// <summary>
        /// audio stream id number to use
        /// </summary>
        protected short audioStreamIndex;

        /// <summary>
        /// PlaybackRate
        /// </summary>
        protected double playbackRate;

        // Indexing related
        /// <summary>
        /// index progress: 0-100
        /// </summary>
        protected float indexProgress;

        /// <summary>
        /// Average time taken by a frame
        /// </summary>
        protected long avgTimePerFrame;

        /// <summary>
        /// DirectShow graph factory
        /// </summary>
        protected DShowFactory pDShowFactory = null;

        /// <summary>
        /// AspectRatio
        /// </summary>
        protected AspectRatio dar;

        /// <summary>
        /// The path to write generated index file to, if not 
        /// using the default one
        /// </summary>
        protected String indexPath;

        /// <summary>
        /// Whether index is done
        /// </summary>
        protected Boolean isIndexDone;


        /// <summary>
        /// If an audio renderer is present in the system
        /// </summary>
        protected Boolean foundAudioRenderer;

        /// <summary>
        /// Raw PCM audio buffer we get from the SampleGrabber callbacks
        /// </summary>
        protected List<byte> rawPCMAudioBuffer;


        /// <summary>
        /// If set, exit this application
        /// </summary>
        protected Boolean exitApp = false;

        /// <summary>
        /// Original stop time of the selected section.
        /// Gets updated when a new section is selected.
        /// </summary>
        protected long origStopTime;

        /// <summary>
        /// If the source is provided by a uniform resource identifier (URI)
        /// </summary>
        protected Boolean isSourceDataURL;

        /// <summary>
        /// Buffering progress
        /// </summary>
        protected uint bufferingPercentage;

        #endregion Fields
    }

    #endregion PlaybackGraph
}

using System;
using System.Threading;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// Build and the run thread of the capture graph: the thread signals that it started, then
    /// passes the graph's events on until the graph stops.
    /// </summary>
    public partial class CaptureGraph
    {
        public override void Build()
        {
            LnLog("CaptureGraph::Build...");
            this.graphState = GraphState.Building;
            int hr = this.pDShowFactory.AddVideoCapture(this.captureDevice.FriendlyID);
            if (hr < 0)
                this.HandleRecorderException(hr, "Could not add the capture device to the graph.");
            this.graphState = GraphState.Built;
            LogLn("CaptureGraph::Build done.");
        }

        /// <summary>
        /// Starts the graph running and marks the capture as started.
        /// </summary>
        public virtual void StartCapture()
        {
            LnLog("CaptureGraph::StartCapture...");
            this.StartInternal(null);
            this.startRecordingTimeTick = DateTime.Now.Ticks;
            this.isCapturing = true;
            LogLn("CaptureGraph::StartCapture done.");
        }

        /// <summary>
        /// Routes the crossbar to the selected video and audio inputs.
        /// </summary>
        protected virtual void SetCrossbarRoute()
        {
            int hr = this.pDShowFactory.SetCrossbarRoute(this.videoInput, this.audioInput);
            if (hr < 0)
                this.HandleRecorderException(hr, "Could not route the crossbar.");
        }

        public virtual CaptureDeviceVideoProperty GetCaptureDeviceVideoProperty(AnalogueVideoQuality avq)
        {
            return this.pDShowFactory.GetCaptureDeviceVideoProperty(avq);
        }

        public virtual void SetCaptureDeviceVideoProperty(AnalogueVideoQuality avq, int lValue)
        {
            int hr = this.pDShowFactory.SetCaptureDeviceVideoProperty(avq, lValue);
            if (hr < 0)
                this.HandleRecorderException(hr, "Could not set the capture device video property.");
        }

        /// <summary>
        /// Builds the live graph of a capture device: the device's capture filters feed an SBE sink
        /// that records the time-shift buffer, and the preview renderer when a window is given.
        /// </summary>
        protected virtual void BuildPreviewGraphTimeShiftSBESink()
        {
            LnLog("BuildPreviewGraphTimeShiftSBESink...");
            this.AddVideoCapture();
            this.ConnectSBECaptureStream();
            this.ConnectVideoRenderer();
            LogLn("BuildPreviewGraphTimeShiftSBESink done.");
        }

        /// <summary>
        /// Adds the SBE sink of this tuner and connects the capture stream to it.
        /// </summary>
        protected virtual void ConnectSBECaptureStream()
        {
            byte friendlyID = this.captureDevice == null ? (byte)0 : this.captureDevice.FriendlyID;
            this.AddSBESinkFilter(friendlyID);
            int hr = this.pDShowFactory.RenderSource();
            if (hr < 0)
                this.HandleRecorderException(hr, "Could not connect the capture stream to the SBE sink.");
        }

        /// <summary>
        /// Builds the playback side of time-shifting: an SBE source reading this tuner's buffer,
        /// rendered into the preview window.
        /// </summary>
        protected virtual void BuildPreviewGraphTimeShiftSBESource(SBEMode mode)
        {
            LnLog(string.Format("BuildPreviewGraphTimeShiftSBESource ({0})...", mode));
            byte friendlyID = this.captureDevice == null ? (byte)0 : this.captureDevice.FriendlyID;
            this.AddSBESource(this.captureFilename, true, friendlyID);
            int hr = this.pDShowFactory.RenderSource();
            if (hr < 0)
                this.HandleRecorderException(hr, "Could not render the SBE source.");
            this.ConnectVideoRenderer();
            LogLn("BuildPreviewGraphTimeShiftSBESource done.");
        }

        /// <summary>
        /// Adds the ASF writer that streams the capture over HTTP on the tuner's streaming port.
        /// </summary>
        protected virtual void BuildWMStreamingGraph()
        {
            LnLog("BuildWMStreamingGraph...");
            this.pDShowFactory.AddASFFileWriter(this.captureFilename);
            this.ConfigAsfWriter();
            int hr = this.pDShowFactory.RenderSource();
            if (hr < 0)
                this.HandleRecorderException(hr, "Could not connect the capture stream to the ASF writer.");
            LogLn("BuildWMStreamingGraph done.");
        }

        /// <summary>
        /// Stops the WM streaming graph.
        /// </summary>
        protected virtual void StopWMStreaming()
        {
            LnLog("StopWMStreaming...");
            this.pDShowFactory.DisconnectWMWriterNetworkSink();
            this.StopGraph();
            LogLn("StopWMStreaming done.");
        }

        /// <summary>
        /// Releases the graph after a failed constructor.
        /// </summary>
        protected virtual void DestroyGraph()
        {
            if (this.pDShowFactory != null)
            {
                this.pDShowFactory.Dispose();
            }
            this.graphState = GraphState.Disposed;
        }

        /// <summary>
        /// Sets the analogue video standard of the capture filter.
        /// </summary>
        protected virtual void SetCaptureTvFormat(int tvFormat)
        {
            Log(string.Format("tvFormat: {0}", tvFormat));
            int hr = this.pDShowFactory.SetCaptureTvFormat(tvFormat);
            if (hr < 0)
                this.HandleRecorderException(hr, "Could not set the TV format.");
        }

        protected override void Run(object eventObj)
        {
            WaitHandleWrapper handles = eventObj as WaitHandleWrapper;
            this.graphState = GraphState.Running;
            if (handles != null)
            {
                this.channelScanEvent = handles.pChannelScanWaitHandle;
                if (handles.pRunThreadWaitHandle != null)
                    handles.pRunThreadWaitHandle.Set();
            }
            int eventCode, param1, param2;
            while (!this.isStopping)
            {
                if (this.pDShowFactory.GetEvent(out eventCode, out param1, out param2, 100))
                {
                    this.OnEvent(eventCode, param1, param2);
                }
            }
            // Stop only raises the flag; the run thread stops the graph itself.
            this.StopInternal();
            this.graphState = GraphState.Stopped;
        }
    }
}

/*
 * Holds the state of a capture graph that can preview and record: device names, preview and
 * capture formats, the preview window, and unmanaged pointers to the capture, encoder,
 * synchronizer, multiplexer, writer and renderer filters. Switching to capture adds the
 * multiplexer and file writer, configures them and connects the capture streams. Switching back to
 * preview undoes those steps in reverse order. Start and Pause are refused here, and several
 * device names are set through write-only properties and read back through get_ methods.
 */
namespace RecorderPrototype.DeviceControl
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Threading;

    public partial class CaptureGraph : Graph
    {
        private bool isDisposed;
        protected bool isPreviewing;
        protected bool isCapturing;
        protected unsafe HWND__* previewWindow;
        protected string captureFilename;
        protected int captureHeight;
        protected int captureWidth;
        protected Guid captureSubtype;
        protected int previewHeight;
        protected int previewWidth;
        protected Guid previewSubtype;
        protected AudioInput audioInput;
        protected VideoInput videoInput;
        protected string videoCaptureDevice;
        protected string audioCaptureDevice;
        protected string crossbar;
        protected Thread runThread;
        protected unsafe IBaseFilter* pVideoCapture;
        protected unsafe IBaseFilter* pAudioCapture;
        protected unsafe IBaseFilter* pCrossbar;
        protected unsafe IBaseFilter* pVideoEncoder;
        protected unsafe IBaseFilter* pAvSynch;
        protected unsafe IBaseFilter* pAudioEncoder;
        protected unsafe IBaseFilter* pMux;
        protected unsafe IBaseFilter* pFileWriter;
        protected unsafe IBaseFilter* pVideoRenderer;
        protected unsafe IBaseFilter* pAudioRenderer;
        protected unsafe IMediaEventEx* pIMediaEvent;
        protected unsafe IMediaControl* pIMediaControl;
        protected unsafe IVMRWindowlessControl* pIVmrWindowlessControl;
        protected unsafe IVMRFilterConfig* pIVmrFilterConfig;
        protected unsafe IFileSinkFilter* pIFileSink;
        protected unsafe IAMDroppedFrames* pIDroppedFrames;
        protected unsafe IAMVfwCompressDialogs* pIVfwCompressDialogs;

        /// <summary>
        /// Order matters. The multiplexer and file writer must be in the graph before their
        /// settings are applied, and the settings are applied before the capture streams are
        /// connected to them.
        /// </summary>
        protected virtual void PrepareForCapture()
        {
            this.AddMuxAndFileWriter();
            this.SetMuxSettings();
            this.ConnectCaptureStreams();
        }

        /// <summary>
        /// Reverses PrepareForCapture. The streams are disconnected first, so the multiplexer and
        /// file writer are no longer linked when they are removed.
        /// </summary>
        protected virtual void PrepareForPreview()
        {
            this.DisconnectCaptureStreams();
            this.RemoveMuxAndFileWriter();
        }

        public override void Pause()
        {
            throw new RecorderException(-2147467259, "Pause not implemented");
        }

        /// <summary>
        /// Always throws, so running a capture graph depends on an override of Start.
        /// </summary>
        public override void Start()
        {
            throw new RecorderException(-2147467259, "Start not implemented.");
        }

        [SpecialName]
        public string get_AudioCaptureDevice(string s)
        {
            return this.audioCaptureDevice;
        }

        public string AudioCaptureDevice
        {
            set
            {
                this.audioCaptureDevice = value;
            }
        }

        public AudioInput AudioPanelInput
        {
            get
            {
                return this.audioInput;
            }
            set
            {
                this.audioInput = value;
            }
        }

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

        [SpecialName]
        public string get_Crossbar(string s)
        {
            return this.crossbar;
        }

        public string Crossbar
        {
            set
            {
                this.crossbar = value;
            }
        }

        public bool IsCapturing
        {
            // The bool is marshalled as a single byte for callers across the interop boundary.
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.isCapturing;
            }
        }

        public bool IsPreviewing
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.isPreviewing;
            }
        }

        public unsafe IntPtr PreviewWindow
        {
            set
            {
                // Stores the handle as an unmanaged window pointer. The getter wraps the same
                // pointer back into an IntPtr.
                this.previewWindow = (HWND__*)value.ToInt32();
            }
            get
            {
                return new IntPtr(this.previewWindow);
            }
        }

        [SpecialName]
        public string get_VideoCaptureDevice(string s)
        {
            return this.videoCaptureDevice;
        }

        public string VideoCaptureDevice
        {
            set
            {
                this.videoCaptureDevice = value;
            }
        }

        public VideoInput VideoPanelInput
        {
            get
            {
                return this.videoInput;
            }
            set
            {
                this.videoInput = value;
            }
        }
    }
}

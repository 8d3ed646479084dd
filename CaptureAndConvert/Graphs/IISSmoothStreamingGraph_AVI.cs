/*
 * Manages a smooth-streaming conversion graph built on the MP4 (AVC) conversion base, with two
 * native mux handles for video and audio output. Filter validation checks the MP3 decoder for the
 * running OS, the MPEG video decoder, and the audio and AC3 decoders. Per-tuner registry settings
 * decide whether video or audio live streaming is on. The mux handles are ended either by
 * On_EC_COMPLETE or, if still open, by Dispose; each path nulls the field so a handle is ended
 * only once.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
using System.IO;
using util = CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    public partial class IISSmoothStreamingGraph_AVI : ToAVCConvertGraph
    {
        /// <summary>
        /// Native mux handles used for the video and audio outputs; On_EC_COMPLETE finalises them
        /// and Dispose ends any that are still open before clearing the references.
        /// </summary>
        private unsafe IISSmoothStreamingMux* sampleGrabberCBVideoStream = null;
        private unsafe IISSmoothStreamingMux* sampleGrabberCBAudioStream = null;

        /// <summary>
        /// Index-matched with stockFilterFileNames2: the validation loop runs over this array's
        /// length and reads the same index from whichever list suits the OS, so the second list
        /// needs at least as many entries.
        /// </summary>
        public static string[] stockFilterFileNames = 
        {
            Constants.mp3DecoderAXFileName
        };

        public static string[] stockFilterFileNames2 = 
        {
            Constants.mp3DMODecoderAXFileName
        };

        /// <summary>
        /// These names are resolved under cvDirectShowPath with Path.Combine, unlike the stock
        /// names, which are appended to stockDirectShowPath.
        /// </summary>
        public static string[] filterFileNames =
        {
            Constants.elecardMpegVideoDecoderV34FileName
        };

        private bool isDisposed = false;
        /// <summary>
        /// Key passed to the registry lookups that turn live streaming on or off for this tuner.
        /// </summary>
        private byte tunerFriendlyID;
        private bool encodeVideoStream = false;
        private bool encodeAudioStream = false;

        /// <summary>
        /// constructor
        /// </summary>
        public IISSmoothStreamingGraph_AVI(byte tunerFriendlyID, string sourceFilename)
            : base(new long[0], new bool[1], sourceFilename, null)
        {
            // The base receives an empty split-point array, a one-element segment array and a null
            // target path.
            try
            {
                isDisposed = false;
                this.tunerFriendlyID = tunerFriendlyID;
                this.encodeVideoStream = true;
                this.encodeAudioStream = true;
            }
            catch
            {
                // Disposes the partly built object before rethrowing, so base resources don't wait
                // for finalization.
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
        public IISSmoothStreamingGraph_AVI()
        {
            try
            {
                this.isDisposed = false;
                this.encodeVideoStream = true;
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
            LnLog("IISSmoothStreamingGraph_AVI::ValidateConvertGraphFilters...");

            // validate filters first...
            for (int i = 0; i < stockFilterFileNames.Length; ++i)
            {
                string filename = null;
                // Pre-Vista systems use the first list; later systems use the DMO decoder list
                // only if the OS detector reports support for it, and otherwise a recorder failure
                // is raised.
                if (util.DirectShowUtils.osDetector.IsVersionEarlierThanVista)
                {
                    filename = stockFilterFileNames[i];
                }
                else if (util.DirectShowUtils.osDetector.SupportMP3DecoderDMO())
                {
                    filename = stockFilterFileNames2[i];
                }
                else
                {
                    HandleRecorderException(Constants.E_FAIL, "Unsupported platform is detected");
                }

                LnLog(String.Format("Checking '{0}'...", filename));
                // Plain concatenation, so stockDirectShowPath is relied on to end with a directory
                // separator.
                filename = util.DirectShowUtils.stockDirectShowPath + filename;
                if (!File.Exists(filename))
                {
                    util.DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL, "Could not find .ax file!", filename);
                }
            }

            foreach (string s in filterFileNames)
            {
                LnLog(String.Format("Checking '{0}'...", s));
                string str = Path.Combine(util.DirectShowUtils.cvDirectShowPath, s);
                if (!File.Exists(str))
                {
                    util.DirectShowUtils.HandleMissingComponentException(Constants.E_FAIL, "Could not find .ax file!", str);
                }
            }

            // Codec and AC3 decoder checks come after the file checks, so a missing file is
            // reported first.
            pDShowFactory.DShowUtility.CheckAudioCodecs();

            pDShowFactory.DShowUtility.ValidateAC3Decoder();

            LogLn("IISSmoothStreamingGraph_AVI::ValidateConvertGraphFilters done.");
        }

        protected virtual int GetNumberOfSeekingInterfaces()
        {
            return 2;
        }

        protected unsafe void On_EC_COMPLETE()
        {
            this.LnLog("ON_EC_COMPLETE...");

            // Works on a local copy, then clears the field, so a later Dispose sees null and does
            // not end the same mux again.
            IISSmoothStreamingMux* _sampleGrabberCBVideoStream = this.sampleGrabberCBVideoStream;
            if (_sampleGrabberCBVideoStream != null)
            {
                NativeMethods.EndSmoothStreamingMux(_sampleGrabberCBVideoStream);
                this.sampleGrabberCBVideoStream = null;
            }

            IISSmoothStreamingMux* _sampleGrabberCBAudioStream = this.sampleGrabberCBAudioStream;
            if (_sampleGrabberCBAudioStream != null)
            {
                NativeMethods.EndSmoothStreamingMux(_sampleGrabberCBAudioStream);
                this.sampleGrabberCBAudioStream = null;
            }

            this.LogLn("ON_EC_COMPLETE done.");
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected override bool IsVideoLiveStreamingEnabled()
        {
            // Overrides the base, which always returns false, with the per-tuner registry setting.
            return util.RegistryEditor.Instance().IsLiveStreamingAudioVideoEnabled(this.tunerFriendlyID);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected override bool IsAudioLiveStreamingEnabled()
        {
            return util.RegistryEditor.Instance().IsLiveStreamingAudioOnlyEnabled(this.tunerFriendlyID);
        }

        #region IDisposable Members
        protected override unsafe void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            LnLog("IISSmoothStreamingGraph_AVI::Dispose...");

            // A repeated Dispose skips ending the muxes and the base dispose, but still sets the
            // Disposed state and logs.
            if (!this.isDisposed)
            {
                try
                {
                    if (disposing)
                    {
                        // Setting isStopping makes the base Run loop leave after its current
                        // Transcode call and mark the graph Aborting; the half-second sleep comes
                        // before the muxes are ended.
                        this.isStopping = true;

                        Thread.Sleep(500);
                    }

                    // Any mux not already ended by On_EC_COMPLETE is ended here before its
                    // pointer is cleared.
                    if (this.sampleGrabberCBVideoStream != null)
                    {
                        NativeMethods.EndSmoothStreamingMux(this.sampleGrabberCBVideoStream);
                        this.sampleGrabberCBVideoStream = null;
                    }

                    if (this.sampleGrabberCBAudioStream != null)
                    {
                        NativeMethods.EndSmoothStreamingMux(this.sampleGrabberCBAudioStream);
                        this.sampleGrabberCBAudioStream = null;
                    }
                }
                finally
                {
                    // Runs even if ending a mux throws, so base resources are still released.
                    base.Dispose(disposing);
                }
            }
            this.isDisposed = true;
            this.graphState = GraphState.Disposed;

            LogLn("IISSmoothStreamingGraph_AVI::Dispose done.");
        }

        #endregion
    }
}

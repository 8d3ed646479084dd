#region Using directives

using System;
using System.Text;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using DirectShowLib;
using ElvaRia.ElvaRiaLib;

#endregion

namespace ElvaRia.VelreZa
{
    /// <summary>
    /// Select the MPEG video decoder to playback mpg and wmv file
    /// </summary>
    public class MPEGVideoDecoderSelector : CVEditPlayerGraph
    {
        private bool isDisposed;
        private MPEGVideoDecoder videoDecoder;
        /// <summary>
        /// Shared instance from CVEditPlayerDShowUtils.Instance(); this class does not release it.
        /// </summary>
        private CVEditPlayerDShowUtils pDShowUtil;

        #region New DVR 4 settings

        /// <summary>
        /// The four settings below are write-only here; their values are stored but not read in
        /// this class.
        /// </summary>
        private int deinterlaceMode = 0;
        private int deinterlaceMode2 = 0;
        private bool enableHardwareAcceleration = false;
        private int formatVideoInfo = 0;

        #endregion

        /// <summary>
        /// pre: none
        /// post: a new object is created 
        /// </summary>
        public MPEGVideoDecoderSelector()
        {
            bool success = false; 

            try
            {
                isDisposed = false;
                // Elecard_3_4 stays the choice until SelectDecoder finds a recognized setting.
                videoDecoder = MPEGVideoDecoder.Elecard_3_4; //Default value
                pDShowUtil = CVEditPlayerDShowUtils.Instance();

                success = true; 
            }
            finally
            {
                // Runs only if a step above throws, for example the Instance() call.
                if (!success) Dispose();
            }
        }

        /// <summary>
        /// Holds the default until SelectDecoder is called, then the value it chose.
        /// </summary>
        public MPEGVideoDecoder VideoDecoderToUse
        {
            get
            {
                return videoDecoder;
            }
        }

        #region CVEditPlayerGraph Methods

        /// <summary>
        /// In MPEGVideoDecoderSelector, we don't actually build a graph
        /// This method is to meet the requirement of base class 
        /// CVEditPlayerGraph, CVEditPlayerGraph is the base class of 
        /// PlaybackGraph
        /// </summary>
        public override void Build()
        {
        }

        /// <summary>
        /// In MPEGVideoDecoderSelector, we don't actually start a graph
        /// This method is to meet the requirement of base class 
        /// CVEditPlayerGraph, CVEditPlayerGraph is the base class of 
        /// PlaybackGraph
        /// </summary>
        public override void Start()
        {
        }


        /// <summary>
        /// return a String object
        /// </summary>
        /// <returns></returns>
        public override String ToString()
        {
            String res = null;
            String[] parts = new String[3];

            res = String.Format("{0}\r\n{1}\r\n{2}",
                        parts);

            return res;
        }

        #endregion CVEditPlayerGraph Methods

        #region Other Methods

        /// <summary>
        /// Select a MPEG video decoder
        /// </summary>
        public void SelectDecoder()
        {
            String tmp = null;

            LnLog("SelectDecoder...");

            // Null means the setting is absent, which falls back to the default below.
            tmp = CVEditPlayerRegistryEditor.ReadCVLibraryRegistry(CVEditPlayerConstants.REG_MPEG_VIDEO_DECODER);
            if (tmp != null)
            {
                // Compared after trimming and upper-casing both sides, so " elecard..." and
                // "ELECARD..." match alike.
                if (tmp.Trim().ToUpper().Equals(CVEditPlayerConstants.REG_V_ElecardMPEGVideoDecoder_V34.Trim().ToUpper()))
                {
                    videoDecoder = MPEGVideoDecoder.Elecard_3_4;
                }
                else
                {
                    if (tmp.Trim().ToUpper().Equals(CVEditPlayerConstants.REG_V_ElecardMPEGVideoDecoder_V41.Trim().ToUpper()))
                    {
                        videoDecoder = MPEGVideoDecoder.Elecard_4_1;
                    }
                    else
                    {
                        // A value that matches none of the three names leaves the current choice
                        // unchanged, not reset to the default.
                        if (tmp.Trim().ToUpper().Equals(CVEditPlayerConstants.REG_V_MSNativeMPEGVideoDecoder.Trim().ToUpper()))
                        {
                            videoDecoder = MPEGVideoDecoder.MS_MPEG_NATIVE;
                        }
                    }
                }
            }
            else
            {
                // Only the absent setting resets to the default; Elecard_3_4_Video_Scaler is never
                // chosen here.
                videoDecoder = MPEGVideoDecoder.Elecard_3_4;
            }

            Log(String.Format("MPEG Video Decoder to use: {0}", videoDecoder.ToString()));

            LogLn("SelectDecoder done.");
        }
        #endregion

        #region Thread Methods

        /// <summary>
        /// Left empty; this class runs no worker thread.
        /// </summary>
        protected override void Run()
        {
        }


        #endregion

        #region IDisposable methods

        protected override void Dispose(bool disposing)
        {
            LnLog("{0}MPEGVideoDecoderSelector::Dispose..."); 
            // Repeated calls skip the base disposal but still log and set the Disposed state.
            if (!isDisposed)
            {
                try
                {
                    //nothing needs to be done here
                }
                finally
                {
                    // In a finally block so the base always runs, even if cleanup added in the try
                    // throws.
                    base.Dispose(disposing);
                }
            }
            isDisposed = true;
            // Set on every call, so the object reports Disposed after any Dispose.
            graphState = CVEditPlayerGraphState.Disposed;
            LogLn("{0}MPEGVideoDecoderSelector::Dispose done.");
        }
        #endregion

        #region DVR 4 Settings

        public int DeinterlaceMode
        {
            set
            {
                deinterlaceMode = value; 
            }
        }

        public int DeinterlaceMode2
        {
            set
            {
                deinterlaceMode2 = value; 
            }
        }

        public bool EnableHardwareAcceleration
        {
            set
            {
                enableHardwareAcceleration = value;
            }
        }

        public int FormatVideoInfo
        {
            set
            {
                formatVideoInfo = value;
            }
        }

        #endregion

    }
}

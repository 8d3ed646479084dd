/*
 * Holds the settings and results for reading an ASF file through an unmanaged IWMSyncReader.
 * SetParams checks and stores a time range and stream flags. DetectDAR works out an aspect-ratio
 * class from pixel-aspect data or, failing that, from the frame size given to the constructor. It
 * tries ReadPARFromDUESamples and then ReadPARFromVideoStreamHeader, checking the matching found
 * flag after each call, and falls back to width/height only when both flags stay false. Results
 * are read through the DAR and DisplayAspectRatio properties, and bad input is reported through
 * DirectShowUtils.HandleRecorderException.
 */
using System;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    public partial class ASFSyncReader:IDisposable
    {
        /// <summary>
        /// Unmanaged reader pointer; the constructor sets it to null.
        /// </summary>
        private unsafe IWMSyncReader*  m_pReader;
        private ushort                   m_wAudioStreamNum;
        private ushort                   m_wVideoStreamNum;                  
        /// <summary>
        /// Range stored by SetParams; an end of 0 leaves the range open-ended.
        /// </summary>
        private ulong                   m_cnsStart;
        private ulong                   m_cnsEnd;
        /// <summary>
        /// Int flags stored by SetParams; the constructor defaults the audio and video flags to 1
        /// and the other two to 0.
        /// </summary>
        private int                     m_fCompressed;  
        private int                     m_fAudioStream;                 
        private int                     m_fVideoStream;                 
        private int                     m_fRangeInFrames;
        private int frameWidth;
        private int frameHeight;
        /// <summary>
        /// dar and displayAspectRatio start as otherAR and 1.0, and DetectDAR assigns them only in
        /// its frame-size fallback.
        /// </summary>
        private AspectRatio dar;
        private bool foundPARInVideoStreamHeader;
        private bool foundPARInDUE;
        private double displayAspectRatio;
        private bool isDisposed;

        unsafe public ASFSyncReader(int frameWidth, int frameHeight)
        {
             this.m_pReader          = (IWMSyncReader*)0;
             this.m_wAudioStreamNum  = 0;
             this.m_wVideoStreamNum  = 0;
             this.m_cnsStart         = 0;
             this.m_cnsEnd           = 0;  
             this.m_fCompressed      = 0;   
             this.m_fAudioStream     = 1;   
             this.m_fVideoStream     = 1;  
             this.m_fRangeInFrames   = 0;

             this.frameWidth = frameWidth;
             this.frameHeight = frameHeight;
             this.dar = AspectRatio.otherAR;
             this.foundPARInVideoStreamHeader = false;
             this.foundPARInDUE = false;
             this.displayAspectRatio = 1.0;
             this.isDisposed = false;
        }

        public void DetectDAR()
        {
            this.LnLog("DetectDAR...");
            
            // The size is rejected only when width and height are both 0.
            if ((this.frameWidth == 0) && 
                 (this.frameHeight == 0))
            {
                string err = "Invalid frame size detected!";
                DirectShowUtils.Instance();
                DirectShowUtils.HandleRecorderException(Consts.E_INVALIDARG, err);   
            }

            this.ReadPARFromDUESamples();
            if (this.foundPARInDUE)
            {
                this.LogLn("PAR is found in DUE.");
            }
            else
            {
                this.Log("PAR is not found in DUE.");

                this.ReadPARFromVideoStreamHeader();
                if (this.foundPARInVideoStreamHeader)
                {
                    this.LogLn("PAR is found in video stream header.");
                }
                else
                {
                    this.Log("PAR is not found in video steram header.");

                    // Fallback ratio from the stored frame size: 720x576 gives 1.25, which
                    // GetAspectRatio_Display maps to a known class or to otherAR.
                    float ratio = ((float)this.frameWidth / (float)this.frameHeight);

                    AspectRatio dar = DirectShowUtils.Instance().GetAspectRatio_Display(ratio);
                    this.dar = dar;

                    if (dar == AspectRatio.otherAR)
                    {
                        float bad_ratio = ratio;
                        int height = this.frameHeight;
                        int width = this.frameWidth;
                        this.LnLog(String.Format("BAD SAR!! {0}x{1}, ratio: {2}", width, height, bad_ratio));

                        // For otherAR the nearer of 4:3 (1.333) and 16:9 (1.778) wins. 1.25 is
                        // 0.083 from 4:3 and 0.528 from 16:9, so it becomes 4:3, and an exact tie
                        // also picks 4:3 because of <=.
                        double diff_4_by_3 = Math.Abs(ratio - 1.333);
                        double diff_16_by_9 = Math.Abs(ratio - 1.778);
                        if (diff_4_by_3 <= diff_16_by_9)
                        {
                            this.Log("Ratio is closer to 4:3.");
                            this.dar = AspectRatio._4_by_3;
                        }
                        else
                        {
                            this.Log("Ratio is closer to 16:9.");
                            this.dar = AspectRatio._16_by_9;
                        }
                    }

                    // The raw ratio is kept, not the snapped class, so DisplayAspectRatio (1.25)
                    // can differ from DAR (4:3).
                    this.displayAspectRatio = ratio;
                    this.LogLn("DetectDAR done.");
                }
            }
        }

        public virtual void Dispose()
        {
            // Logs the caller's name from stack frame 1, calls the bool overload with true, then
            // tells the GC not to finalize this object.
            this.LnLog(String.Format("ASFSyncReader::Dispose() is invoked by {0}:",
                new System.Diagnostics.StackTrace().GetFrame(1).GetMethod().Name));
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        //
        ///////////////////////////////////////////////////////////////////////////////
        // Sets parameters. 
        ///////////////////////////////////////////////////////////////////////////////
        //
        public void SetParams(uint cnsStart,
                              uint cnsEnd,
                              int fCompressed,
                              int fAudioPresent,
                              int fVideoPresent,
                              int fRangeInFrames)
        {
             //
            // Fail if the specified end time is later than the specified
            // start time.
            //

            if (( 0 != cnsEnd) && (cnsEnd <= cnsStart) ) 
            {
                // Reached when cnsEnd is nonzero and not greater than cnsStart: start 500 with end
                // 500 is rejected, while an end of 0 always passes.
                string err = "Inalid parameters!";
                DirectShowUtils.Instance();
                DirectShowUtils.HandleRecorderException(Consts.E_INVALIDARG, err);
            }


            //
            // Set all of our member variables.
            //
            m_cnsStart                  = cnsStart;
            // The uint arguments widen into the ulong fields; the four flags are stored as given,
            // with no range check.
            m_cnsEnd                    = cnsEnd;
            m_fCompressed               = fCompressed;
            m_fAudioStream              = fAudioPresent;
            m_fVideoStream              = fVideoPresent;
            m_fRangeInFrames            = fRangeInFrames;
        }



        protected void HandleWMException(int hr, string errMsg)
        {
            DirectShowUtils.Instance();
            DirectShowUtils.HandleRecorderException(hr, errMsg);
        }

        /// <summary>
        /// Log, LogLn and LnLog forward straight to the Logger methods of the same name.
        /// </summary>
        protected void Log(string msg)
        {
            Logger.Log(msg);
        }

        protected void LogLn(string msg)
        {
            Logger.LogLn(msg);
        }
        protected void LnLog(string msg)
        {
            Logger.LnLog(msg);
        }

        /// <summary>
        /// Builds a bracketed prefix of the current local long time, a comma, and the short date,
        /// in the current culture's formats.
        /// </summary>
        protected string LogPrefix()
        {
            return ("[" + System.DateTime.Now.ToLongTimeString() + "," + System.DateTime.Now.ToShortDateString() + "]");
        }


        public AspectRatio DAR
        {
            get { return this.dar; }
        }

        public double DisplayAspectRatio
        {
            get { return this.displayAspectRatio; }
        }
        /// <summary>
        /// Both stream numbers are stored as ushort and widen to int here; the constructor sets
        /// them to 0.
        /// </summary>
        public int VideoStreamNumber
        {
            get { return m_wVideoStreamNum; }
        }

        public int AudioStreamNumber
        {
            get { return m_wAudioStreamNum; }
        }
    }
}

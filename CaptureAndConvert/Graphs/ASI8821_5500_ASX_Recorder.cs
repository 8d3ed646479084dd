using System;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// Recorder for the ASI8821/5500 radio card using the ASX interface
    /// </summary>
    public partial class ASI8821_5500_ASX_Recorder 
    {        
        /// <summary>
        /// Constructor
        /// </summary>
        public ASI8821_5500_ASX_Recorder()
        {
        }

        /// <summary>
        /// Stops capture from tuner
        /// </summary>
        [SuppressMessage("Microsoft.Globalization", "CA1303")]
        public unsafe void StopRecord()
        {
            this.LnLog("StopRecord...");

            // The order matters: stop the recorder, then close it, then delete the system handle.
            // The numbers passed to CheckError tell the calls apart in the error report.
            Module1.ASX_Recorder_Stop(this.hRecorder);
            this.CheckError(this.hRecorder, 88);

            this.Log("Recording complete.\n");

            Module1.ASX_Recorder_Close(this.hRecorder);
            this.CheckError(this.hRecorder, 94);

            // Deleting the system handle is not followed by a check.
            Module1.ASX_System_Delete(this.hSystem);

            this.LogLn("StopRecord done.");
        }

        /// <summary>
        /// Write line
        /// </summary>
        /// <param name="msg">message to log</param>
        private void LnLog(String msg)
        {
            // Logging failures are swallowed so a log I/O error can't interrupt recording. A null
            // logger or null message writes nothing.
            try
            {
                if (logger != null && msg != null)
                {
                    // The leading CRLF puts a blank line before the entry. LogLn puts it after the
                    // entry instead.
                    logger.WriteLine(String.Format("\r\n{0} {1}",
                        DirectShowUtils.Instance().GetNowTime(),
                        msg));
                    logger.Flush();
                }
            }
            catch (Exception)
            {
                // don't let log IO error keep us from doing the processing
            }
        }

        /// <summary>
        /// Write line
        /// </summary>
        /// <param name="msg">message to log</param>
        private void Log(String msg)
        {
            try
            {
                if (logger != null && msg != null)
                {
                    logger.WriteLine(String.Format("{0} {1}",
                        DirectShowUtils.Instance().GetNowTime(),
                        msg));
                    logger.Flush();
                }
            }
            catch (Exception)
            {
                // don't let log IO error keep us from doing the processing
            }
        }


        /// <summary>
        /// Write line
        /// </summary>
        /// <param name="msg">message to log</param>
        private void LogLn(String msg)
        {
            try
            {
                if (logger != null && msg != null)
                {
                    logger.WriteLine(String.Format("{0} {1}\r\n",
                        DirectShowUtils.Instance().GetNowTime(),
                        msg));
                    logger.Flush();
                }
            }
            catch (Exception)
            {
                // don't let log IO error keep us from doing the processing
            }
        }

        /// <summary>
        /// Get the logger
        /// </summary>
        public TextWriterTraceListener Logger
        {
            get { return this.logger; }
            set { this.logger = value; }
        }


        /// <summary>
        /// The handle of the system we use to record
        /// </summary>
        private unsafe void* hSystem;

        /// <summary>
        /// The handle of the recorder
        /// </summary>
        private unsafe void* hRecorder;

        /// <summary>
        /// logger
        /// </summary>
        private TextWriterTraceListener logger;
    }
}

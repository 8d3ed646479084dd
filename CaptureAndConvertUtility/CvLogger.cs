using System;
using FenviNor.Log;
using System.IO;

namespace CaptureAndConvertUtility
{
    /// <summary>
    /// Writes CaptureAndConvert log files named with the "CacLog" prefix under the application's
    /// Logs folder.
    /// </summary>
    public class CvLogger : LoggerBase
    {

        public CvLogger()
        {
            DirectoryPath = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, @"Logs\CaptureAndConvert\");
            strLogFileTimeStampFormat = "yyyyMMddHHmmss";
            this.FilePrefix = "CacLog";
            // Trace output is also routed into these log files.
            this.AddToTraceListener = true;  // This is for backward compatibility: so that System.Diagnoistics.Trace is logged into log files directly
        }

        /// <summary>
        /// The shared logger of this kind, as the processors call it on the class.
        /// </summary>
        public static LoggerBase Logger { get { return LoggerManager<CvLogger>.Logger; } }

        public static void RecordMessage(Exception ex, string message, string traceCode)
        {
            LoggerManager<CvLogger>.RecordMessage(ex, message, traceCode);
        }

        protected override void AssignAdditionalLogWriter()
        {
            // For compatibility with Log file records in older version
            base.AssignAdditionalLogWriter();

            // A record in CvLog will also be recorded to CaptureAndConvert.Utilities.Logger
            try
            {
                // Add additional log file
                CaptureAndConvert.Utilities.Logger.AddLogFile(hdlLogWriter);
            }
            catch (Exception e)
            {
                // A failure to attach the extra writer is reported to the console and does not
                // stop logging.
                Console.WriteLine(e.ToString());
            }
        }
    }
}

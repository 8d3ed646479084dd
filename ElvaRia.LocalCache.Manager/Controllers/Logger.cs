using System;
using System.IO;
using FenviNor.Log;
using ElvaRia.Upload.Components;

namespace ElvaRia.LocalCache.Manager.Controllers
{
    /// <summary>
    /// A static class to deal with all the logging.
    /// </summary>
    public class Logger
    {
        /// <summary>
        /// Runs once, on first use of Logger, before any message is recorded or the logger closed.
        /// </summary>
        static Logger()
        {
            LoggerManager<LocalCacheManagerBaseLogger>.CategoryName = "LocalCache Manager";

            LoggerManager<LocalCacheManagerBaseLogger>.InitializeLogger();

            // These instances are created only for the side effects of their constructors and are
            // not kept.
            new CvLog();
            new FenviNor.CvLog();
            
            // Routes the component loggers to the same instance as this program, so all output
            // goes to one log.
            LoggerManager<CvLogger>.Logger =  LoggerManager<LocalCacheManagerBaseLogger>.Logger;
            LoggerManager<FenviNor.CvLogger>.Logger = LoggerManager<LocalCacheManagerBaseLogger>.Logger;
        }

        public static void Log(Exception ex, string message, string uniqueTraceCode)
        {
            LoggerManager<LocalCacheManagerBaseLogger>.RecordMessage(ex, message, uniqueTraceCode);
        }

        /// <summary>
        /// Closes only this program's logger; the component loggers share that instance.
        /// </summary>
        public static void CloseLoggers()
        {
            LoggerManager<LocalCacheManagerBaseLogger>.CloseLogger();
        }
    }

    /// <summary>
    /// Subclasses the logger.
    /// </summary>
    public class LocalCacheManagerBaseLogger : LoggerBase
    {
        public LocalCacheManagerBaseLogger()
            : base()
        {
            // For example, with the program in C:\App\ the logs go to C:\App\Logs\ElvaRia
            // LocalCache Manager\.
            DirectoryPath = Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, string.Format("{0}{1}\\", "Logs\\", "ElvaRia LocalCache Manager"));
            FilePrefix = "RenteRelLog";
        }
    }
}

/*
 * Static logging over one shared TextWriterTraceListener. Add247CaptureLogFile stores the
 * listener, registers it with Trace.Listeners unless one with the same name is already there, and
 * turns on Trace.AutoFlush. Log and its two wrappers write straight to that listener and flush it,
 * under a type-wide lock. They do nothing while no listener is stored.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using CaptureAndConvert.Graphs;

namespace CaptureAndConvert.Utilities
{
	/// <summary>
	/// Static logging class for invasive logging of video capture and conversion analysis.
	/// </summary>
    public class Logger
    {
        public static TextWriterTraceListener logWriter;

        /// <summary>
        /// Description:add an TextWriterTraceListener into application. 
        /// If a TextWriterTraceListener with same name is already in application, new TextWriterTraceListener will not be added; otherwise, will be added.
        /// </summary>
        /// <param name="logWriter">TextWriterTraceListener instance.</param>
        public static void Add247CaptureLogFile(TextWriterTraceListener logWriter)
        {
            Logger.logWriter = logWriter;
            Logger.logWriter.Name = logWriter.Name;

            // The collapsed name is used only in the log line below: four backslashes become two
            // on the first Replace, then one in the loop.
            string fileName = logWriter.Name.Replace(@"\\", @"\");

            if (fileName.IndexOf(@"\\") != -1)
            {
                do
                {
                    fileName = fileName.Replace(@"\\", @"\");
                } while (fileName.IndexOf(@"\\") != -1);
            }

            Logger.logWriter.WriteLine("\r\nNew file name: " + fileName);

            // The lookup is by name, so a different listener object with the same name counts as
            // registered and this one is not added.
            TextWriterTraceListener logFile = Logger.GetLogFileFromTraceListeners(logWriter.Name);

            if (logFile == null)
            {
                Trace.Listeners.Add(Logger.logWriter);
                Logger.logWriter.WriteLine("\r\n" + logWriter.Name + " is not added to TraceListener yet.");
            }
            else
            {
                Logger.logWriter.WriteLine("\r\n" + logWriter.Name + " is added to TraceListener already.");
                Logger.logWriter.Flush();
            }

            Trace.AutoFlush = true;

            Logger.logWriter.WriteLine("Log started : " + DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToLongTimeString() + "\r\n");
        }

        public static void Remove247CaptureLogFile()
        {
            // Only the field is cleared: the listener stays in Trace.Listeners, so Trace output
            // still reaches it while Log calls do nothing.
            logWriter = null;
        }

        public static TextWriterTraceListener GetLogFileFromTraceListeners(string logFileName)
        {
            if (logFileName != null && Trace.Listeners != null)
            {
                // The indexer gives null when no listener has this name, and the as cast gives
                // null for a listener that isn't a TextWriterTraceListener.
                return Trace.Listeners[logFileName] as TextWriterTraceListener;
            }

            return null;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public static void Log(string msg)
        {
            try
            {
                // A null message or a missing listener is a no-op, and any write failure is
                // swallowed, so logging never throws to the caller.
                if (msg != null)
                {
                    if (logWriter != null)
                    {
                        logWriter.WriteLine(msg);
                        logWriter.Flush();
                    }
                }
            }
            catch (Exception) { }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public static void LogLn(string msg)
        {
            Log(string.Format("{0}\r\n", msg));
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public static void LnLog(string msg)
        {
            Log(string.Format("\r\n{0}", msg));
        }
    }
}

#define TRACE

using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.CompilerServices;

namespace CaptureAndConvert.Utilities
{
	/// <summary>
	/// This class provides the ability to print out tracing message to log file.
	/// </summary>
	public class Logger
	{
		/// <summary>
		/// Shared default listener used by every overload that takes no listener; null means those
		/// calls write nothing.
		/// </summary>
		public static TextWriterTraceListener logWriter;
		
		/// <summary>
		/// Deletes any existing file of that name first, so each call starts an empty log rather
		/// than appending.
		/// </summary>
		public static TextWriterTraceListener CreateANewLogFileAndAddToTraceListener(string logFileName)
		{
			FileInfo logFile = new FileInfo(logFileName);
			if (logFile.Exists)
				logFile.Delete();
			
			string pureLogFileName = logFileName;
			// Collapses runs of backslashes until none remain, e.g. "a\\\\b" becomes "a\b", so the
			// listener name matches what AddLogFile later produces for the same path.
			if (logFileName.IndexOf(@"\\") != -1)
			{
				// The file name may contain two backslashes consecutively.
				// the error occurs whenever there is two double or single backslash consecutively: "CaptureAndConvert\\COMMON_PROGRAMFILES228978303_tmp_10_06_2009_16_7_52.log".
				do
					pureLogFileName = pureLogFileName.Replace(@"\\", @"\");
				while ( pureLogFileName.IndexOf(@"\\") != -1);
			}
			
			logWriter = new TextWriterTraceListener(pureLogFileName);
			// LogWriter.Name will be used as key when log message is added to trace listener, so it must be unique.
			logWriter.Name = pureLogFileName;
			
			// Adds to the global listener collection, so every Trace call in the process also
			// reaches this file, not only Logger calls.
			Trace.Listeners.Add(logWriter);
			// Global switch: every listener is flushed after each write.
			Trace.AutoFlush = true;
			
			return logWriter;
		}

		/// <summary>
		/// Adds an Existing/New log file to the Trace Listeners.
		/// </summary>
		public static void AddLogFile(TextWriterTraceListener logWriter)
		{
			// Every file has a TextWriterTraceListener object corresponding to it.
			string pureLogFileName = logWriter.Name;
			// Same backslash collapsing as CreateANewLogFileAndAddToTraceListener, so a name that
			// was collapsed there is found again by lookup here.
			if (pureLogFileName.IndexOf(@"\\") != -1)
			{
				// The file name may contain two backslashes consecutively.
				// the error occurs whenever there is two double or single backslash consecutively: "CaptureAndConvert\\COMMON_PROGRAMFILES228978303_tmp_10_06_2009_16_7_52.log".
				do
					pureLogFileName = pureLogFileName.Replace(@"\\", @"\");
				while ( pureLogFileName.IndexOf(@"\\") != -1);
			}
			
			
			// Replaces the shared default listener even when this listener was already registered.
			Logger.logWriter = logWriter;
			Logger.logWriter.Name = pureLogFileName;

			// Lookup is by Name, so a listener is treated as already added only if its collapsed
			// name matches.
			TextWriterTraceListener listener = Trace.Listeners[logWriter.Name] as TextWriterTraceListener;
			if (listener == null)
			{
				Trace.Listeners.Add(Logger.logWriter);
				Logger.logWriter.WriteLine("\r\nAdded a new TextWriterTraceListener: " + logWriter.Name);
			}
			else
			{
				Logger.logWriter.WriteLine("\r\nDetected that trace listener to add was added before: " + logWriter.Name);
				Logger.logWriter.Flush();
			}

			
			Trace.AutoFlush = true;
		}

		/// <summary>
		/// Closes and disposes the writer before removing it from the collection; the static
		/// logWriter is left as is and may still point to the closed listener.
		/// </summary>
		public static void CloseLogFileAndRemoveFromTraceListener(TextWriterTraceListener logWriter)
		{
			if (logWriter != null)
			{
				logWriter.Close();
				logWriter.Dispose();
				
				if (Trace.Listeners != null)
					Trace.Listeners.Remove(logWriter);
			}			
		}
		
		/// <summary>
		/// Only clears the shared default; the listener stays in Trace.Listeners and its file stays
		/// open.
		/// </summary>
		public static void Remove247CaptureLogFile()
		{
			logWriter = null;
		}
		
		/// <summary>
		/// Looks up by the exact listener Name, which is the collapsed-backslash file name, not the
		/// raw path.
		/// </summary>
		public static TextWriterTraceListener GetLogFileFromTraceListeners(string logFileName)
		{
			if (logFileName != null && Trace.Listeners != null)
				return Trace.Listeners[logFileName] as TextWriterTraceListener;
			
			return null;
		}
		
		/// <summary>
		/// Closes every listener in the process, including ones not added by Logger.
		/// </summary>
		public static void ClearAllLogFiles()
		{
			Trace.Close();
			Trace.Listeners.Clear();
		}
		
		public static void LogException(TextWriterTraceListener logWriter, Exception ex)
		{
			if (ex != null)
			{
				// Leading line break keeps a multi-line exception trace from joining the previous
				// entry.
				LogInternal(logWriter, string.Format("\r\n{0} {1}", DirectShowUtils.Instance().GetNowTime(), ex.ToString()));
			}
		}
		
		public static void LogException(Exception ex)
		{
			if (ex != null)
			{
				LogInternal(logWriter, string.Format("\r\n{0} {1}", DirectShowUtils.Instance().GetNowTime(), ex.ToString()));
			}
		}
		
		/// <summary>
		/// Null messages are dropped silently; the timestamp comes from DirectShowUtils.
		/// </summary>
		public static void Log(TextWriterTraceListener logWriter, string msg)
		{
			if (msg != null)
				LogInternal(logWriter, string.Format("{0} {1}", DirectShowUtils.Instance().GetNowTime(), msg));
		}
		
		public static void Log(string msg)
		{
			if (msg != null)
				LogInternal(logWriter, string.Format("{0} {1}", DirectShowUtils.Instance().GetNowTime(), msg));
		}
		
		public static void LogLn(TextWriterTraceListener logWriter, string msg)
		{
			if (msg != null)
				// Log new line with a messaage
				LogInternal(logWriter, string.Format("{0} {1}\r\n", DirectShowUtils.Instance().GetNowTime(), msg));
		}
		
		public static void LogLn(string msg)
		{
			if (msg != null)
				LogInternal(logWriter, string.Format("{0} {1}\r\n", DirectShowUtils.Instance().GetNowTime(), msg));
		}
		
		public static void LnLog(TextWriterTraceListener logWriter, string msg)
		{
			if (msg != null)
				LogInternal(logWriter, string.Format("\r\n{0} {1}", DirectShowUtils.Instance().GetNowTime(), msg));
		}
		
		public static void LnLog(string msg)
		{
			if (msg != null)
				LogInternal(logWriter, string.Format("\r\n{0} {1}", DirectShowUtils.Instance().GetNowTime(), msg));
		}
		
		/// <summary>
		/// Synchronized on the Logger type, so concurrent writers do not interleave lines within
		/// one listener.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public static void LogInternal(TextWriterTraceListener logWriter, string msg)
		{
			try
			{
				if (logWriter != null && msg != null)
				{
					logWriter.WriteLine(msg);
					// Flushes every message so the log survives a crash.
					logWriter.Flush();
				}
			}
			catch (Exception)
			{
			}
		}
	}
}

using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.IO;

namespace ElvaRia.VelreZa
{
	/// <summary>
	/// Simple class for debug logging
	/// </summary>
	public class Logger
	{
		public static TextWriterTraceListener logWriter;

		/// <summary>
		/// Create a log file with the given name.  Remove an existing file of that name first. 
		/// </summary>
		public static TextWriterTraceListener CreateANewLogFileAndAddToTraceListener(string logFileName)
		{
			String fileNameToShow = null;
			FileInfo fileInfo = null;
			fileNameToShow = null;
			fileInfo = new FileInfo(logFileName);
			if (fileInfo.Exists)
				fileInfo.Delete();

			logWriter = new TextWriterTraceListener(logFileName);
			logWriter.Name = logFileName;
			// Collapses doubled backslashes for display only; the listener keeps the unmodified
			// name. For example "C:\\\\logs\\\\a.txt" shows as "C:\logs\a.txt".
			fileNameToShow = logWriter.Name.Replace("\\\\", "\\");
			// A single Replace pass can leave new pairs when three or more backslashes in a row
			// become two, so repeat until none remain.
			while(fileNameToShow.IndexOf("\\\\") != -1)
			{
				fileNameToShow = fileNameToShow.Replace("\\\\", "\\");;
			}
			logWriter.WriteLine("\r\nNew fle name: " + fileNameToShow);
			// The listener name is the file name, which is the key GetLogFileFromTraceListeners
			// looks up.
			Trace.Listeners.Add(logWriter); //added to trace listeners
			Trace.AutoFlush = true;
            logWriter.WriteLine("Log started : " + System.DateTime.Now.ToShortDateString() + " " + System.DateTime.Now.ToLongTimeString() + "\r\n");
			return logWriter;
		}

		/// <summary>
		/// Add the log file to the trace listener.  If the log is already in the listener, no need to add again. 
		/// </summary>
		public static void AddLogFile(TextWriterTraceListener logWriter)
		{
			String fileNameToShow = null;
			TextWriterTraceListener fileFound = null;
			Logger.logWriter = logWriter;
			Logger.logWriter.Name = logWriter.Name;
			fileNameToShow = logWriter.Name.Replace("\\\\", "\\");
			while(fileNameToShow.IndexOf("\\\\") != -1)
			{
				fileNameToShow = fileNameToShow.Replace("\\\\", "\\");;
			}
			Logger.logWriter.WriteLine("\r\nNew fle name: " + fileNameToShow);
			// The lookup is by name, so a different listener with the same name counts as already
			// added.
			fileFound  = GetLogFileFromTraceListeners(logWriter.Name);
			if(fileFound == null)
			{
				Trace.Listeners.Add(Logger.logWriter); //added to trace listeners
				Logger.logWriter.WriteLine("\r\n" +  logWriter.Name + " is not added to TraceListener yet.");
			}
			else
			{
				Logger.logWriter.WriteLine("\r\n" +  logWriter.Name + " is added to TraceListener already.");
				Logger.logWriter.Flush();
			}
			
			Trace.AutoFlush = true;
			Logger.logWriter.WriteLine("ElvaRia Editor Player Log started : " + System.DateTime.Now.ToShortDateString() + " " + System.DateTime.Now.ToLongTimeString() + "\r\n");
		}

		/// <summary>
		/// Close the log file if it was not closed before then it will remove it from trace listener.
		/// </summary>
		public static void CloseLogFileAndRemoveFromTraceListener(TextWriterTraceListener logWriter)
		{
			if(logWriter != null)
			{
				// Removal from the collection follows closing, so the listener must not be used
				// afterwards.
				logWriter.Close();
				logWriter.Dispose();
				if(Trace.Listeners != null)
					Trace.Listeners.Remove(logWriter);
			}
		}

		/// <summary>
		/// Return a TextWriterTraceListener of the file that has been added to the listeners.  
		/// </summary>
		public static TextWriterTraceListener GetLogFileFromTraceListeners(string logFileName)
		{
			// A null name returns null instead of indexing the collection.
			if(logFileName != null && Trace.Listeners != null)
				return Trace.Listeners[logFileName] as TextWriterTraceListener;
			else
				return null;
		}

		/// <summary>
		/// Closed and removed all log files.  
		/// </summary>
		public static void ClearAllLogFiles()
		{
			// Closing first flushes and closes every listener before the collection is emptied;
			// logWriter still refers to the closed one.
			Trace.Close();
			Trace.Listeners.Clear();
		}

		/// <summary>
		/// Log the message to the log file.  Based n if we had added a log file at the beginning.  
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)] 
		public static void Log(string msg)
		{
			try 
			{
				if (msg != null) 
				{
					if (logWriter != null)
					{
						logWriter.WriteLine(msg);
						logWriter.Flush();
					}
					else
						Trace.WriteLine(msg);
				}
			} 
			catch (Exception) 
			{
			}
		}

		public static void LogLn(string msg)
		{
			Log(String.Format("{0}\r\n", msg));
		}
		public static void LnLog(string msg)
		{
			Log(String.Format("\r\n{0}", msg));
		}
	}
}

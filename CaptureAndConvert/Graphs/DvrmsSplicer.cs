/*
 * Holds two file paths and a start and stop position as plain get/set properties with no
 * validation. It also offers time-stamped logging helpers and an error handler that forwards to
 * DirectShowUtils.
 */
using System;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	public class DvrmsSplicer
	{
		private string sourceDvrmsFile;
		private string targetDvrmsFile;
		private long startPosition;
		private long stopPosition;

		/// <summary>
		/// Both paths start as null and both positions at 0 until a caller sets them through the
		/// properties.
		/// </summary>
		public DvrmsSplicer()
		{
			this.sourceDvrmsFile = null;
			this.targetDvrmsFile = null;
			this.startPosition = 0;
			this.stopPosition = 0;
		}

		public string SourceDvrmsFile
		{
			get { return this.sourceDvrmsFile; }
			set { this.sourceDvrmsFile = value; }
		}

		public string TargetDvrmsFile
		{
			get { return this.targetDvrmsFile; }
			set { this.targetDvrmsFile = value; }
		}

		public long StartPosition
		{
			get { return this.startPosition; }
			set { this.startPosition = value; }
		}

		public long StopPosition
		{
			get { return this.stopPosition; }
			set { this.stopPosition = value; }
		}

		#region Logging Methods
		// Add our time/date prefix.
		protected string LogPrefix()
		{
			// DateTime.Now is read twice, once for the time and once for the date, each formatted
			// with the current culture's long-time and short-date patterns.
			return "[" + DateTime.Now.ToLongTimeString() + "," + DateTime.Now.ToShortDateString() + "]";
		}

		/// <summary>
		/// The three variants differ only in line breaks: Log adds none, LogLn appends CRLF after
		/// the message, and LnLog puts CRLF before the prefix.
		/// </summary>
		protected void Log(string msg)
		{
			Logger.Log(string.Format("{0} {1}", LogPrefix(), msg));
		}

		protected void LogLn(string msg)
		{
			Logger.Log(string.Format("{0} {1}\r\n", LogPrefix(), msg));
		}

		protected void LnLog(string msg)
		{
			Logger.Log(string.Format("\r\n{0} {1}", LogPrefix(), msg));
		}
		#endregion

		#region Error Handling Methods
		/// <summary>
		/// hr and errMsg are passed unchanged to HandleRecorderException after the DirectShowUtils
		/// instance is touched.
		/// </summary>
		protected void HandleException(int hr, string errMsg)
		{
			DirectShowUtils.Instance(); // Make sure the DirectShowUtils instance is ready for logging usage.
			DirectShowUtils.HandleRecorderException(hr, errMsg);
		}
		#endregion
	}
}

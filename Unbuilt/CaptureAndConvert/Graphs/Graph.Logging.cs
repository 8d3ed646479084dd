/*
 * Routes the graph's log messages by the graph's runtime type. Capture graphs write to dvrLog
 * prefixed with the recorder id, converting graphs write to dvrLog prefixed with conv, and any
 * other graph writes to the global Logger. The format overloads build the string with
 * string.Format and pass it to the matching plain overload. Any exception raised while logging is
 * handed to HandleRecorderException.
 */
using System;
using System.Drawing.Imaging;
using DirectShowLib;
using DirectShowLib.Sbe;
using DirectShowLib.Dvd;
using CaptureAndConvert.Utilities;
using Microsoft;
using Logger=CaptureAndConvert.Utilities.Logger;
using System.Runtime;

using System.Runtime.CompilerServices;

namespace CaptureAndConvert.Graphs
{
	public partial class Graph : GTObject
	{
		protected XmlUtil xmlUtil;
		////////////////////////////////////////////////////////////////////
		// Public methods
		////////////////////////////////////////////////////////////////////
		public Graph(CaptureDevice device) : base()
		{
			this.Initialize(device);
		}

		protected override void Log(string inputMessage)
		{
			try
			{
				// A capture or converting graph with no dvrLog drops the message; it does not fall
				// back to Logger. Example: recorderId 2 and the message "Built" give the line
				// [T2]Built.
				if (this is CaptureGraph)
				{
					if (this.dvrLog != null)
					{
						this.dvrLog.WriteLine(string.Format("[T{0}]{1}", this.recorderId, inputMessage));
					}
				}
				else if (this is ConvertingGraph)
				{
					if (this.dvrLog != null)
					{
						this.dvrLog.WriteLine(string.Format("[{0}]{1}", "conv", inputMessage));
					}
				}
				else
				{
					Logger.Log(inputMessage);
				}
			}
			catch (Exception ex)
			{
				this.HandleRecorderException(-2147467259, ex.ToString());
			}
		}
		/// <summary>
		/// Unlike Log, the capture branch writes with Write and puts the line break before the
		/// message, so the text starts a new line and is not ended by one. The converting branch
		/// adds no line break at all.
		/// </summary>
		protected override void LnLog(string inputMessage)
		{
			try
			{
				if (this is CaptureGraph)
				{
					if (this.dvrLog != null)
					{
						this.dvrLog.Write(string.Format("\r\n[T{0}]{1}", this.recorderId, inputMessage));
					}
				}
				else if (this is ConvertingGraph)
				{
					if (this.dvrLog != null)
					{
						this.dvrLog.Write(string.Format("[{0}]{1}", "conv", inputMessage));
					}
				}
				else
				{
					Logger.LnLog(inputMessage);
				}
			}
			catch (Exception ex)
			{
				this.HandleRecorderException(-2147467259, ex.ToString());
			}
		}

		protected override void LogLn(string inputMessage)
		{
			try
			{
				if (this is CaptureGraph)
				{
					if (this.dvrLog != null)
					{
						this.dvrLog.WriteLine(string.Format("[T{0}]{1}", this.recorderId, inputMessage));
					}
				}
				else if (this is ConvertingGraph)
				{
					if (this.dvrLog != null)
					{
						this.dvrLog.WriteLine(string.Format("[{0}]{1}", "conv", inputMessage));
					}
				}
				else
				{
					Logger.LogLn(inputMessage);
				}
			}
			catch (Exception ex)
			{
				this.HandleRecorderException(-2147467259, ex.ToString());
			}
		}

		protected override void Log(string format, params object[] args)
		{
			this.Log(string.Format(format , args));
		}
		protected override void LogLn(string format, params object[] args)
		{
			this.LogLn(string.Format(format, args));
		}
		protected override void LnLog(string format, params object[] args)
		{
			this.LnLog(string.Format(format, args));
		}
	} // End of class 'Graph'
} // End of namespace CaptureAndConvert.Graphs

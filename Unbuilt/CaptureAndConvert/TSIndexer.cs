/*
 * Builds a graph that reads the transport stream file named at construction and feeds it into an
 * MPEG-2 demuxer, and logs to the global Logger with a time stamp. BuildCaptureGraph adds and
 * configures the demuxer, then adds the file source and connects the source to the demuxer, in
 * that order.
 */
using System;
using DirectShowLib;
using System.IO;
using CaptureAndConvert.Graphs;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert
{
	/// <summary>
	/// TSIndexer is a dedicated module to create IT file. This is used for 
	/// DVB-T live analysis.
	/// </summary>
	public partial class TSIndexer : Graph
	{
		protected IBaseFilter pDemuxer;
		protected IBaseFilter pFileSourceReader;
		protected string tsFileName;
		protected float progress;
		protected bool exitTSIndex;
		private bool isDisposed;

		/// <summary>
		/// Only stores the file name and resets progress and the exit flag; the file is not opened
		/// here.
		/// </summary>
		public TSIndexer(string tsFileName)
		{
			try
			{
				pDemuxer = null;
				pFileSourceReader = null;
				this.tsFileName = tsFileName;
				this.progress = 0;
				this.exitTSIndex = false;
			}
			catch 
			{
				this.Dispose();
				throw;
			}
		}
		public float Progress
		{
			get
			{
				return this.progress;
			}
		}
		public override void BuildCaptureGraph()
		{
			this.AddDemuxer();
			ConfigMPEGDemuxer();
			this.AddFileSourceFilter();
			this.ConnectTSIndexFilters();
		}
		protected void ConnectTSIndexFilters()
		{
			// Any negative HRESULT, which marks a failure, is passed on with its own value.
			int hr = DirectShowUtils.Instance(null).ConnectFilters2(this.pGraph, this.pFileSourceReader, this.pDemuxer);
			if (hr < 0)
			{
				this.HandleRecorderException(hr, "Could not connect source file filter to mpeg2 demuxer");
			}
			Log("File Source (Async) --> Elecard mpeg demuxer connected");
		}

		/// <summary>
		/// These overrides replace the routing in Graph. Messages always go to the global Logger,
		/// null messages are dropped and exceptions raised while logging are swallowed.
		/// </summary>
		protected override void Log(string msg)
		{
			try
			{
				if (msg != null)
				{
					Utilities.Logger.Log(string.Format("{0} {1}", LogPrefix(), msg));
				}
			}
			catch (Exception){}
		}
		protected override void LnLog(string msg)
		{
			try
			{
				if (msg != null)
				{
					Utilities.Logger.LnLog(string.Format("\r\n{0} {1}", LogPrefix(), msg));
				}
			}
			catch (Exception){}
		}
		protected override void LogLn(string msg)
		{
			try
			{
				if (msg != null)
				{
					Utilities.Logger.LogLn(string.Format("{0} {1}\r\n", LogPrefix(), msg));
				}
			}
			catch (Exception){}
		}
		/// <summary>
		/// Gives the form [long time,short date], with each part in the current culture's format.
		/// </summary>
		protected string LogPrefix()
		{
			return "[" +DateTime.Now.ToLongTimeString()+","
				+DateTime.Now.ToShortDateString()+ "]";
		}
	} // End of TSIndexer class
}

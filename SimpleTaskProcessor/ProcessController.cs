/*
 * Runs a report job on a background thread between a source and a destination directory, and
 * reports progress through a shared state object. Start aborts any live worker and then launches
 * Run on a new thread. Run posts messages and raises the started, finished or aborted events
 * around ProcessTasks, which hands both stored paths to LibraryRequestAnalyzer.GenerateReport.
 * Each Message assignment raises MessageChanged, which this controller answers by setting
 * hdlSignal.
 */
using FenviNor;
using System;
using System.IO;
using System.Threading;

namespace SimpleTaskProcessor
{
	// Thread running part of SimpleTaskProcessor software
	internal class ProcessController : CvController
	{
		#region Private Connectors And Variables

		private string				strSrcDirPath;
		private string				strDesDirPath;
		private ProcessState		hdlState;
		private Thread				hdlThdProc;

		#endregion

		#region External Properties

		internal string SourceDirectoryPath
		{
			get {
				if(strSrcDirPath == null)	strSrcDirPath = string.Empty;
				return strSrcDirPath;
			}
			set {
				string		strPath = string.Empty;
				DirectoryInfo	dirInfo = null;
				if(value != null)
				{
					// Trimming every trailing separator and then adding one leaves exactly one, so
					// "data\\\\" becomes "data\\"; a relative path is resolved against the current
					// directory, and a null value keeps the old path.
					strPath = value.TrimEnd(System.IO.Path.DirectorySeparatorChar)
														+ System.IO.Path.DirectorySeparatorChar;
					dirInfo = new DirectoryInfo(strPath);
					strSrcDirPath = dirInfo.FullName;
				}
			}
		}

		internal string DestinationDirectoryPath
		{
			get {
				if(strDesDirPath == null)	strDesDirPath = string.Empty;
				return strDesDirPath;
			}
			set {
				string		strPath = string.Empty;
				DirectoryInfo	dirInfo = null;
				if(value != null)
				{
					// Same normalisation as SourceDirectoryPath; a null value keeps the previous
					// destination.
					strPath = value.TrimEnd(System.IO.Path.DirectorySeparatorChar)
														+ System.IO.Path.DirectorySeparatorChar;
					dirInfo = new DirectoryInfo(strPath);
					strDesDirPath = dirInfo.FullName;
				}
			}
		}
		internal ProcessState State
		{
			get {
				if(hdlState == null)	hdlState = new ProcessState();
				return hdlState;
			}
		}
		#endregion

		#region Constructor And Destructor

		internal ProcessController() : base()
		{
			strSrcDirPath = string.Empty;
			strDesDirPath = string.Empty;

			hdlState = new ProcessState();
			hdlThdProc = null;

			this.Initialize();
		}

		~ProcessController()
		{
			this.Dispose(false);
		}

		#endregion

		#region Initializing Methods

		private void Initialize()
		{
			SourceDirectoryPath = Environment.CurrentDirectory;
			DestinationDirectoryPath = Environment.CurrentDirectory;

			// This subscription routes every state message, including those written on the worker
			// thread, to OnStateMessageChanged.
			this.hdlState.MessageChanged += new EventHandler(this.OnStateMessageChanged);
		}

		#endregion

		#region Public Methods (Overridden and Implemented ---- IDisposable & Object)

		public override void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		protected override void Dispose(bool disposing)
		{
			if(!this.Disposed)
			{
				if(this.hdlState != null)
				{
					// A new delegate for the same target and method still removes the earlier
					// subscription, because delegates compare by target and method.
					this.hdlState.MessageChanged -= new EventHandler(this.OnStateMessageChanged);
				}
			}
			base.Dispose(disposing);
		}

		#endregion

		#region External Event Handling Methods

		#region Event Declaration

		/// <summary>
		/// ProcessStarted and ProcessFinished are raised on the worker thread, while Stop raises
		/// ProcessAborted on its caller's thread.
		/// </summary>
		internal event ControllerEventHandle	ProcessStarted;
		internal event ControllerEventHandle	ProcessAborted;
		internal event ControllerEventHandle	ProcessFinished;

		#endregion

		protected virtual void OnProcessStarted(object sender, EventArgs e)
		{
			if(ProcessStarted != null)		ProcessStarted(sender, e);
		}

		protected virtual void OnProcessAborted(object sender, EventArgs e)
		{
			if(ProcessAborted != null)		ProcessAborted(sender, e);
		}

		protected virtual void OnProcessFinished(object sender, EventArgs e)
		{
			if(ProcessFinished != null)		ProcessFinished(sender, e);
		}

		#endregion

		#region State Changed Event Handling Methods

		internal class ProcessState
		{
			#region Private Connectors And Variables

			private string		strMsg;

			#endregion

			#region Event Declaration

			internal event EventHandler		MessageChanged;

			#endregion

			#region Constructor

			internal ProcessState()
			{
				strMsg = string.Empty;
			}

			#endregion

			#region External Properties

			internal string Message
			{
				get { return strMsg; }
				set
				{
					// The setter stores null as empty and trims the text, so "Process
					// started.\r\n" is stored as "Process started."; it raises MessageChanged even
					// when the text is unchanged.
					if(value == null)	 strMsg = string.Empty;
					else				 strMsg = value.Trim();
					this.OnMessageChanged(EventArgs.Empty);
				}
			}
			#endregion

			private void OnMessageChanged(EventArgs e)
			{
				if(MessageChanged != null)		MessageChanged(this, e);
			}
		}

		protected virtual void OnStateMessageChanged(object sender, EventArgs e)
		{
			// The event carries no text, so handlers must read State.Message themselves.
			hdlSignal.Set();
		}

		#endregion

		#region Running Methods

		internal void Start()
		{
			// Aborting first means at most one worker runs at a time.
			this.Abort();
			hdlThdProc = new Thread(new ThreadStart(this.Run));
			hdlThdProc.Priority = ThreadPriority.Lowest;
			hdlThdProc.Start();
		}

		internal void Stop()
		{
			this.Abort();
			// This message and the ProcessAborted event happen even when no worker was running.
			hdlState.Message = "Process aborted.\r\n";
			this.OnProcessAborted(this, EventArgs.Empty);
		}

		private void Abort()
		{
			try
			{
				// Only a thread that has started and has not yet stopped or aborted is aborted,
				// and Join waits for it to end; any failure is reported through Message instead of
				// being thrown.
				if(hdlThdProc != null && (hdlThdProc.ThreadState 
						& (ThreadState.Unstarted | ThreadState.Stopped | ThreadState.Aborted)) == 0)
				{
					hdlThdProc.Abort();
					hdlThdProc.Join();
				}
			}
			catch(Exception ex)
			{
				hdlState.Message = "Error occurred while aborting process.\r\n"
												+ ex.ToString();
			}
		}

		private void Run()
		{
			try
			{
				hdlState.Message = "Process started.\r\n";
				this.OnProcessStarted(this, EventArgs.Empty);
				ProcessTasks();
				hdlState.Message = "Process finished.\r\n";
				this.OnProcessFinished(this, EventArgs.Empty);
			}
			catch(Exception ex)
			{
				// Thread.Abort surfaces here as ThreadAbortException, so an aborted worker also
				// posts these two messages and raises ProcessAborted; each assignment fires its
				// own MessageChanged event.
				hdlState.Message = "Error occurred while running process.\r\n"
													+ ex.ToString() + "\r\n";
				hdlState.Message = "Process finished.\r\n";
				this.OnProcessAborted(this, EventArgs.Empty);
			}
		}

		#endregion

		#region Process Tasks

		private void ProcessTasks()
		{
			#region Prepared called methods/classes

			LibraryRequestAnalyzer				hdlLibraryRequestAnalyzer = new LibraryRequestAnalyzer();
			#endregion 

			// Both paths already end in one directory separator because of the property setters.
			hdlLibraryRequestAnalyzer.GenerateReport(strSrcDirPath,strDesDirPath);
		}
		#endregion
	}
}

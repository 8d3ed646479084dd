using System;
using System.Runtime.CompilerServices;

using System.Security;


namespace ElvaRia.VelreZa
{
	/// <summary>
	/// Base class for all DirectShow filter graphs. It provides common functionality for
	/// building and running DirectShow graphs.
	/// 
	/// The virtual Build() method must be implemented by child classes as each type of 
	/// graph will have it's own set of DirectShow filters. Build() should construct the
	/// entire graph.  Private methods should be used to build various section of the 
	/// graph or reusable configurations.
	/// </summary>
	public abstract partial class CVEditPlayerGraph : IDisposable
	{
		#region Member Variables
		private bool isDisposed = false;

		// graph state
		protected CVEditPlayerGraphState graphState = CVEditPlayerGraphState.Init;

		protected bool isStopping = false;

		/// <summary>
		/// Raw interface pointers are not tracked by the garbage collector, so their lifetime is
		/// managed by hand.
		/// </summary>
		protected unsafe ICaptureGraphBuilder2 *pCaptureGraphBuilder;

		// Filter Graph Manager.
		protected unsafe IGraphBuilder *pGraph;

		// Media Event Interface. Could also use this to find the filter graph state.
		protected unsafe IMediaEventEx *pIMediaEvent;

		// Media Control Interface.
		protected unsafe IMediaControl *pIMediaControl;

		// keep delegate references alive
		protected OnCVEditPlayerEvent eventCallback = null;

		protected OnCVEditPlayerFailure failureCallback = null;
		#endregion

		/// <summary>
		/// Build() - must be implemented by child class
		/// </summary>
		public abstract void Build();

		/// <summary>
		/// Start() - must be implemented by child class
		/// </summary>
		public abstract void Start();

		/// <summary>
		/// Run() - do the graph behavior for the class
		/// </summary>
		protected abstract void Run();

		#region Properties

		public CVEditPlayerGraphState State
		{
			get
			{
				return graphState;
			}
		}

		public OnCVEditPlayerEvent EventCallback
		{
			get
			{
				return eventCallback;
			}
			// Only one handler is held; assigning replaces the previous one, and null turns events
			// off.
			set
			{
				eventCallback = value;
			}
		}

		public OnCVEditPlayerFailure FailureCallback
		{
			get
			{
				return failureCallback;
			}
			set
			{
				failureCallback = value;
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Synchronized locks on this instance, so concurrent Dispose calls run one at a time
		/// rather than overlapping.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public virtual void Dispose()
		{
			Dispose(true);
			// Called only after Dispose(true) has returned, so a throw during cleanup leaves
			// finalization still registered.
			GC.SuppressFinalize(this);
		}

		protected void OnFailure(ApplicationException re)
		{
			// Callbacks are optional; with none registered the failure is dropped here.
			if (failureCallback !=null)
				failureCallback(re);
		}
		
		protected void OnEvent(int eventCode, int param1, int param2)
		{
			// With no callback registered, the event is ignored.
			if (eventCallback != null)
				eventCallback(eventCode, param1, param2);
		}

		protected void Log(string msg)
		{
			Logger.Log(msg);
		}

		protected void LnLog(string msg)
		{
			Logger.LnLog(msg);
		}

		protected void LogLn(string msg)
		{
			Logger.LogLn(msg);
		}

		/// <summary>
		/// Default handler for failed property and method calls on the unmanaged COM objects.
		/// Can be overridden by child classes for more specific error handling.
		/// 
		/// Will throw VelreZaException
		/// </summary>
		protected virtual void HandleException(int hr, string errMsg)
		{
			VelreZaException e = null;
			// State is set to Error before the throw, so State reports Error even when the caller
			// catches the exception.
			graphState = CVEditPlayerGraphState.Error;
			e = new VelreZaException(hr, errMsg);
			// The leading "\r\n" starts the exception text on a new log line.
			Log(string.Format("\r\n{0}", e.ToString()));
			throw e;
		}

		/// <summary>
		/// This method can be called when a COM object cannot be created. means an      
		/// expected filter or codec is not installed.
		/// </summary>
		/// <param name="hr">HR returned from the failed method call.</param>
		/// <param name="missingComponent">Type of filter, codec etc that is missing (user-friendly string).</param>
		/// <param name="errMsg">Description of the error that has occurred.</param>
		protected virtual void HandleMissingComponentException(int hr, string errMsg, string missingComponent)
		{
			MissingComponentException e = null;
			// Same order as HandleException: mark Error, log, then throw.
			graphState = CVEditPlayerGraphState.Error;
			e = new MissingComponentException(hr, errMsg, missingComponent);
			Log(string.Format("\r\n{0}",e.ToString()));
			throw e;
		}

		/// <summary>
		/// method can be called when VelreZa cannot support the type of
		/// stream in the filename it was given.
		/// </summary>
		/// <param name="hr">HR returned from the failed method call.</param>
		/// <param name="filename">Name of the file that the user was trying to play back.</param>
		/// <param name="errMsg">Description of the error that has occurred.</param>
		protected virtual void HandleUnsupportedSourceException(int hr, string errMsg, string filename)
		{
			UnsupportedSourceException e = null;
			// Same order as HandleException: mark Error, log, then throw.
			graphState = CVEditPlayerGraphState.Error;
			e = new UnsupportedSourceException(hr, errMsg, filename);
			Log(string.Format("\r\n{0}", e.ToString()));
			throw e;
		}

		public void box()
		{
			GC.SuppressFinalize(this);
			Dispose(false);
		}
		#endregion
	}
}

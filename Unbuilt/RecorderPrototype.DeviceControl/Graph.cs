using System;
using strmiids;
using MediaResampler;
using MediaTypesManaged;
using System.Runtime.CompilerServices;

namespace RecorderPrototype.DeviceControl
{
	/// <summary>
	/// A DirectShow filter graph manager object with camera inputs and configurable outputs.
	/// </summary>
	public abstract partial class Graph: IDisposable {

		#region Fields

		/// <summary>
		/// Allows tracking of calls to dispose.
		/// </summary>
		private bool isDisposed = false;

		/// <summary>
		/// Holds the current state of the dshowgraph.
		/// </summary>
		protected GraphState graphState;

		/// <summary>
		/// True if and only if this.Stop was called (to abort Preview or Capture).
		/// </summary>
		protected bool isStopping = false;

		/// <summary>
		/// Pointer to a capture graph builder object, used to build the Capture Graph.
		/// </summary>
		protected unsafe ICaptureGraphBuilder2* pCaptureGraphBuilder = null;

		/// <summary>
		/// Pointer to a filter graph builder iobject, used to build the Capture Graph.
		/// </summary>
		protected unsafe IGraphBuilder *pGraph = null;

		#endregion

		#region Delegates, events and accessors

		/// <summary>
		/// Called when the manager receives a MediaEvent, and sent the event parameters. Can be set for pop-up display purposes.
		/// </summary>
		protected OnEvent eventCallback;

		/// <summary>
		/// Called when the manager recerives a failure event, and sends the RecorderException.
		/// </summary>
		protected OnFailure failureCallback;

		/// <summary>
		/// The state of the underlying DShow Filter Graph Manager.
		/// </summary>
		public GraphState State {
			get {
				return graphState;
			}
		}

		/// <summary>
		/// Callback when notifying of a DShow MediaEvent.
		/// </summary>
		public OnEvent EventCallback {
			get {
				return eventCallback;
			}
			set {
				// Assignment replaces any earlier handler rather than adding to it. Null turns
				// event reporting off.
				eventCallback = value;
			}
		}

		/// <summary>
		/// Callback when notifying of a DShow error.
		/// </summary>
		public OnFailure FailureCallback {
			get {
				return failureCallback;
			}
			set {
				// Assignment replaces any earlier handler. Null turns failure reporting off.
				failureCallback = value;
			}
		}
		#endregion

		#region Functions
		/// <summary>
		/// Builds the filter graph for capture and preview. May be called more than once to change inputs and outputs.
		/// </summary>
		public abstract void Build();

		/// <summary>
		/// Starts capture and/or preview.
		/// </summary>
		public abstract void Start();

		/// <summary>
		/// Pauses the filter graph.
		/// </summary>
		public abstract void Pause();

		/// <summary>
		/// Runs the filter graph.
		/// </summary>
		public abstract void Run();

		/// <summary>
		/// Stops the filter graph and releases any open resources (implicitly calls Dispose).
		/// </summary>
		public virtual void Stop() {
			// Only raises the flag. The base class does no other teardown here.
			isStopping = true;
			Console.WriteLine("IsStopping? {0}", isStopping);
		}

		/// <summary>
		/// Performs cleanups and tells the CLR to not check for finalizers if Dispose has been called.
		/// </summary>
		public virtual void Dispose() {
			Dispose(true);
			// Placed after Dispose(true), so if the cleanup throws, this line is skipped and the
			// finalizer stays registered.
			GC.SuppressFinalize(this);
		}
    #endregion

    #region Helpers

		/// <summary>
		/// Informs handler of an error to display back in C#.
		/// </summary>
		protected void OnFailure(RecorderException re) {
			// Callbacks are optional. With no handler set, the failure is dropped without notice.
			if (failureCallback != null) {
				failureCallback(re);
			}
		}

		/// <summary>
		/// Informs handler of a MediaEvent to display back in C#.
		/// </summary>
		protected void OnEvent(int eventCode, int param1, int param2) {
			// With no handler set, the media event is dropped without notice.
			if(eventCallback != null) {
				eventCallback(eventCode,param1,param2);
			}
		}
		#endregion

		#region C++ extension methods
		/// <summary>
		/// Eliminates annoying warning from code generation -- C# does not support explicit dtors.
		/// </summary>
		public void __dtor() {
			// Passes false to Dispose, unlike Dispose(), which passes true. The finalizer is
			// suppressed before the cleanup runs.
			GC.SuppressFinalize(this);
			Dispose(false);
		}
		#endregion
	}
}

namespace CaptureAndConvert.Graphs
{
	using System;
	using System.Timers;

	using DShowNET;
	using CaptureAndConvert.Utilities;

	public abstract partial class Graph : IDisposable
	{
		private bool isDisposed = false;

		protected GraphState graphState;
		protected bool		 isStopping						= false;

		protected unsafe ICaptureGraphBuilder2 *pCaptureGraphBuilder	= null;
		protected unsafe IGraphBuilder *pGraph						= null;
		
		protected OnEvent eventCallback;
		protected OnFailure failureCallback;

		protected CaptureDevice captureDevice = null;


		#region Properties
		public GraphState State
		{
			get	{ return graphState; }
		}

		public OnEvent EventCallback
		{
			get{ return this.eventCallback; }
			set{ this.eventCallback = value;}
		}

		public OnFailure FailureCallback
		{
			get{ return this.failureCallback; }
			set{ this.failureCallback = value;}
		}
		#endregion


		public abstract void BuildCaptureGraph();
		public abstract void Start();
		protected abstract void Run(); 

		/// <summary>
		/// Only raises isStopping; this does not halt the graph itself.
		/// </summary>
		public virtual void Stop()
		{
			this.isStopping = true;		
		}


		#region Disposal/finalization 

		public virtual void Dispose()
		{
			Dispose(true);
			// This object will be cleaned up by the Dispose method.
			// Therefore, you should call GC.SupressFinalize to
			// take this object off the finalization queue 
			// and prevent finalization code for this object
			// from executing a second time.
			GC.SuppressFinalize(this);
		}

		#endregion


		protected void OnFailure(System.ApplicationException re)
		{			
			// The local copy keeps a handler removed on another thread between the null check and
			// the call from causing a NullReferenceException.
			OnFailure exceptionHandlers = failureCallback;

			// If any delegates have been added on, invoke them all
			if (exceptionHandlers != null) exceptionHandlers(re);
		}

		protected void OnEvent(int eventCode, int param1, int param2)
		{			
			// Local copy for the same reason as in OnFailure.
			OnEvent eventHandlers = eventCallback;

			// If any delegates have been added on, invoke them all
			if (eventHandlers != null) eventHandlers(eventCode, param1, param2);
		}

		protected virtual void Log(string msg)
		{
			Logger.Log(msg);
		}
		protected virtual void LnLog(string msg)
		{
			Logger.LnLog(msg);
		}
		protected virtual void LogLn(string msg)
		{
			Logger.LogLn(msg);
		}


		/// <summary>
		/// Sets State to Error before throwing. Errors from logging or diagnostics are caught and
		/// logged, so they do not replace the RecorderException.
		/// </summary>
		protected virtual void HandleRecorderException(int hr, string errMsg)
		{
			this.graphState = GraphState.Error;

			RecorderException re = new RecorderException(hr, errMsg);

			try
			{
				Log(string.Format("\r\n{0}", re.ToString()));
				// test for more detailed info
				DirectShowUtils.GetDvrDiagnosticInfo(null);
			}
			catch (Exception ex)
			{
				Log(ex.ToString());
			}

			throw re;
		}

		protected virtual void HandleMissingComponentException(int hr, string errMsg, string missingComponent)
		{
			this.graphState = GraphState.Error;

			MissingComponentException re = new MissingComponentException(hr, errMsg, missingComponent);

			// Unlike HandleRecorderException, this Log call sits outside the try, so an exception
			// from it propagates instead of the MissingComponentException.
			Log(string.Format("\r\n{0}", re.ToString()));

			try
			{
				// test for more detailed info
				DirectShowUtils.GetDvrDiagnosticInfo(null);
			}
			catch (Exception ex)
			{
				Log(ex.ToString());
			}


			throw re;
		}

		protected virtual void HandleUnsupportedSourceException(int hr, string errMsg, string filename)
		{
			this.graphState = GraphState.Error;

			UnsupportedSourceException re = new UnsupportedSourceException(hr, errMsg, filename);

			Log(string.Format("\r\n{0}", re.ToString()));

			try
			{
				// test for more detailed info
				DirectShowUtils.GetDvrDiagnosticInfo(null);
			}
			catch (Exception ex)
			{
				Log(ex.ToString());
			}
	 

			throw re;
		}


		/// <summary>
		/// Suppresses finalization first, then calls Dispose with false rather than true, so this
		/// takes a different path from Dispose().
		/// </summary>
		public void Release()
		{
			// This object will be cleaned up by the Dispose method.
			// Therefore, you should call GC.SupressFinalize to
			// take this object off the finalization queue 
			// and prevent finalization code for this object
			// from executing a second time.
			GC.SuppressFinalize(this);

			Dispose(false);
		}
	}
}

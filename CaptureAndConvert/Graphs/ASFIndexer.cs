/*
 * Prepares a Windows Media indexer for one finished file: the constructor keeps the file path,
 * creates an unnamed manual-reset event that starts unsignaled, and places a callback that holds
 * that event handle in unmanaged memory. The AVI-to-WMV run loop builds one indexer per output
 * file and calls ConfigureIndex, StartIndex and Dispose in that order.
 */
using System;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Reflection;
using System.Windows.Forms;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
	unsafe public partial class ASFIndexer : IDisposable
	{
		private String inputWMFile;

		private IWMIndexer2* pWMIndexer2;

		private void*		g_hEvent;
	
		private ASFIndexCallbackImp* pIndexCallback;

		private bool isDisposed = false;

		[DllImport("kernel32.dll")]
		private static extern void* CreateEventA(void* lpEventAttributes, int bManualReset, int bInitialState, sbyte* lpName);

		public ASFIndexer( String inputWMFile )
		{
			this.inputWMFile = inputWMFile;
			pWMIndexer2 = null;
			isDisposed = false;

			g_hEvent = CreateEventA(
				null, 1, 0, null);
			unsafe
			{
				// The callback lives in AllocHGlobal memory, outside the managed heap, so the
				// address kept in pIndexCallback does not move during garbage collection.
				ASFIndexCallbackImp* callback = (ASFIndexCallbackImp*)Marshal.AllocHGlobal(sizeof(ASFIndexCallbackImp));
				*callback = new ASFIndexCallbackImp(g_hEvent);
				pIndexCallback = callback;
			}
		}

		public virtual void Dispose()
		{
			StackTrace trace = new StackTrace();
			// Frame 1 is the method that called Dispose, so the log names whoever released the
			// indexer.
			MethodBase callerMethod = trace.GetFrame(1).GetMethod();
			Logger.LnLog(String.Format("ASFIndexer::Dispose() is invoked by {0}:", callerMethod.Name));
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		protected void HandleWMException( int hr, String errMsg )
		{
			DirectShowUtils utils = DirectShowUtils.Instance();
			DirectShowUtils.HandleRecorderException(hr, errMsg);
		}

		protected void Log( String msg )
		{
			Logger.Log(msg);
		}

		protected void LogLn( String msg )
		{
			Logger.LogLn(msg);
		}

		protected void LnLog( String msg )
		{
			Logger.LnLog(msg);
		}

		protected String LogPrefix()
		{
			return "[" + DateTime.Now.ToLongTimeString() + "," + DateTime.Now.ToShortDateString() + "]";
		}
	}
}

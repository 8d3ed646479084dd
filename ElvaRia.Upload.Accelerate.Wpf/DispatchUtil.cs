using System;
using System.Windows;

namespace ElvaRia.Upload.Accelerate.Wpf
{
	/// <summary>
	/// The class defines the dispatching utility methods
	/// </summary>
	internal static class DispatchUtil
	{
		/// <summary>
		/// Dispatch the callback to application dispatch queue 
		/// </summary>
		/// <param name="callback">the callback method</param>
		public static void Dispatch(this Action callback)
		{
			try
			{
				// With no running application the callback is skipped. Invoke blocks the calling
				// thread until the UI thread has run the callback.
				if (Application.Current != null)
				{
					Application.Current.Dispatcher.Invoke(callback);
				}
			}
			catch
			{
			}
		}
	}
}

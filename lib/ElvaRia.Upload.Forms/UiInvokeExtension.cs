using System;
using System.Windows;

namespace ElvaRia.Upload.Forms
{
    /// <summary>
    /// Runs UI updates on the UI thread.
    /// </summary>
    public static partial class UiInvokeExtension
    {
        /// <summary>
        /// Runs the action on the WPF application's dispatcher; on that thread it runs at once.
        /// With no WPF application it runs on the caller's thread.
        /// </summary>
        public static void DispatchWpf(this Action action)
        {
            var application = Application.Current;
            if (application == null || application.Dispatcher.CheckAccess())
            {
                action();
            }
            else
            {
                application.Dispatcher.Invoke(action);
            }
        }
    }
}

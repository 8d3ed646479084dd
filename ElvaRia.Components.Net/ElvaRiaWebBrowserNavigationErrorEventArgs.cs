using System;
using AxSHDocVw;

namespace ElvaRia.Components.Net
{
    /// <summary>
    /// Wraps the browser's navigation error event; StatusCode is its status code as text.
    /// </summary>
    public class ElvaRiaWebBrowserNavigationErrorEventArgs
    {
        public ElvaRiaWebBrowserNavigationErrorEventArgs(DWebBrowserEvents2_NavigateErrorEvent e)
        {
            NavigateErrorEvent = e;
        }

        public DWebBrowserEvents2_NavigateErrorEvent NavigateErrorEvent { get; private set; }

        public String StatusCode
        {
            get { return Convert.ToString(NavigateErrorEvent.statusCode); }
        }
    }
}

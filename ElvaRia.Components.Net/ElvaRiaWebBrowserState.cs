using System;

namespace ElvaRia.Components.Net
{
    /// <summary>
    /// Load state of the browser control, kept as a set of flags.
    /// </summary>
    [Flags]
    public enum ElvaRiaWebBrowserState
    {
        NoneLoaded = 1,
        ActiveXControlLoaded = 2,
        ActiveXControlError = 4,
        WindowsWebBrowserLoaded = 8,
        WindowsWebBrowserError = 16,
        WindowsWebBrowserEventError = 32
    }

    public delegate void ElvaRiaWebBrowserErrorHandler(object sender, ElvaRiaWebBrowserErrorEventArgs e);
    public delegate void ElvaRiaWebBrowserDocumentCompletedHandler(object sender, ElvaRiaWebBrowserDocumentCompletedEventArgs e);
    public delegate void ElvaRiaWebBrowserNavigatingHandler(object sender, ElvaRiaWebBrowserNavigatingEventArgs e);
    public delegate void ElvaRiaWebBrowserNavigationErrorHandler(object sender, ElvaRiaWebBrowserNavigationErrorEventArgs e);
}

/*
 * Hosts the ActiveX web browser inside a Windows Forms control and installs itself as the
 * document's UI handler so it can supply its own context menu. It turns the browser's COM events
 * into its own Navigating, DocumentCompleted, NavigationError and BrowserError events, each raised
 * with a null sender. Construction loads the ActiveX control at once and records progress in the
 * bit flags of m_bsBrowserState, which Navigate, Stop and Menu test to choose a backend.
 * loadWebBrowser is a reflection-driven path to the managed WebBrowser that falls back to the
 * ActiveX control on failure. When Proxy is set, Navigate first writes the proxy into WinINet's
 * process-wide settings, and BeforeNavigate2 reissues header-less navigations with a Basic
 * Proxy-Authorization header.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Reflection;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Resources;
using AxSHDocVw;
using mshtml;
using MsHtmHstInterop;

namespace ElvaRia.Components.Net
{
    [Serializable]
    public class ElvaRiaWebBrowser : Control, MsHtmHstInterop.IDocHostUIHandler
    {
        /// <summary>
        /// urlmon session options apply to the whole process, so SetUserAgent and GetUserAgent
        /// affect every browser in it, not only this control.
        /// </summary>
        [DllImport("urlmon.dll", CharSet = CharSet.Ansi)]
        private static extern int UrlMkSetSessionOption(int dwOption, string pBuffer, int dwBufferLength, int dwReserved);

        [DllImport("urlmon.dll", CharSet = CharSet.Ansi)]
        private static extern int UrlMkGetSessionOption(int dwOption, StringBuilder pBuffer, int dwBufferLength, ref int pdwBufferLength, int dwReserved);
 
        /// <summary>
        /// Called with handle 0, this overload targets WinINet's global settings rather than one
        /// connection.
        /// </summary>
        [DllImport("wininet", SetLastError = true, CharSet = CharSet.Auto)]
        public static extern Boolean InternetSetOption(
            int hInternet,
            int dwOption,
            string lpBuffer,
            int dwBufferLength);

        /// <summary>
        /// Matches the native proxy structure field by field, and sequential layout keeps that
        /// order. Both pointers are filled with ANSI strings in configurateProxySettings.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct INTERNET_PROXY_INFO
        {
            public int dwAccessType;
            public IntPtr proxy;
            public IntPtr proxyBypass;
        }

        /// <summary>
        /// IntPtr overload used by configurateProxySettings to pass the marshalled
        /// INTERNET_PROXY_INFO block.
        /// </summary>
        [DllImport("wininet.dll", SetLastError = true)]
        private static extern bool InternetSetOption(IntPtr hInternet, int dwOption,
          IntPtr lpBuffer, int lpdwBufferLength);

        #region Variables

        private const int URLMON_OPTION_USERAGENT = 0x10000001;
        private const string CONTEXTMENU_CLASS_NAME = "System.Windows.Forms.ContextMenu";
        private const string MENUITEM_CLASS_NAME = "System.Windows.Forms.MenuItem";
        private const string NET_2_0_FORMS_DLL_PATH = @"C:\WINDOWS\Microsoft.NET\Framework\v2.0.50727\System.Windows.Forms.dll";
        /// <summary>
        /// Type names are resolved by string through m_asmFormAssembly.GetType. A wrong name makes
        /// the reflective calls that follow throw, which loadWebBrowser catches before falling back
        /// to the ActiveX control.
        /// </summary>
        private const string WEBBROWSER_CLASS_NAME = "System.Windows.Forms.WebBrowser";
        private const string WEBBROWSER_DOC_COMPLETED_HANDLER_NAME = "System.Windows.Forms.WebBrowserDocumentCompletedEventHandler";
        private const string WEBBROWSER_NAVIGATING_HANDLER_NAME = "System.Windows.Forms.WebBrowserNavigatingEventHandler";

        private Assembly m_asmFormAssembly;
        private AxWebBrowser m_axWebBrowser;
        /// <summary>
        /// Bit flags: NoneLoaded until a backend loads, a Loaded flag for the active backend, and
        /// Error flags that accumulate. They are tested with (state &amp; flag) == flag, so several
        /// can be set at once.
        /// </summary>
        private ElvaRiaWebBrowserState m_bsBrowserState;
        /// <summary>
        /// Shown by ShowContextMenu; while null, no context menu appears at all.
        /// </summary>
        private ContextMenu m_cmuContextMenu;
        private readonly String m_strDllPath;
        /// <summary>
        /// Typed as Control so the code needs no compile-time WebBrowser type; every
        /// browser-specific call on it goes through reflection.
        /// </summary>
        private Control m_wbWebBrowser;

        #endregion

        /// <summary>
        /// When set, Navigate installs this proxy process-wide and axWebBrowser_BeforeNavigate2
        /// adds Basic credentials taken from Proxy.Credentials.
        /// </summary>
        public IWebProxy Proxy { get; set; }

        #region Events

        private ElvaRiaWebBrowserErrorHandler m_evhBrowserError;
        /// <summary>
        /// Holds the error raised while no BrowserError handler existed. A later unheard error
        /// replaces an earlier one, so at most one is replayed.
        /// </summary>
        private ElvaRiaWebBrowserErrorEventArgs m_evUnheardError;

        /// <summary>
        /// A load failure is raised in the constructor, before anyone can subscribe, so an error
        /// nobody heard is passed to the first handler as it subscribes.
        /// </summary>
        public event ElvaRiaWebBrowserErrorHandler BrowserError
        {
            add
            {
                m_evhBrowserError += value;
                if (m_evUnheardError != null)
                {
                    ElvaRiaWebBrowserErrorEventArgs e = m_evUnheardError;
                    // Cleared before the call so the stored error is delivered once, even if this
                    // handler throws.
                    m_evUnheardError = null;
                    value(null, e);
                }
            }
            remove { m_evhBrowserError -= value; }
        }
        public event ElvaRiaWebBrowserDocumentCompletedHandler DocumentCompleted;
        public event ElvaRiaWebBrowserNavigatingHandler Navigating;
        public event ElvaRiaWebBrowserNavigationErrorHandler NavigationError;

        #endregion

        #region Constructor

        /// <summary>
        /// Loading happens inside construction, so any load failure reaches subscribers through the
        /// replay in BrowserError's add accessor.
        /// </summary>
        public ElvaRiaWebBrowser()
            : this(NET_2_0_FORMS_DLL_PATH)
        {
        }

        /// <summary>
        /// A null or empty path falls back to the same constant. loadBrowser runs last because load
        /// failures OR error flags into the state initialised first.
        /// </summary>
        private ElvaRiaWebBrowser(String dllPath)
        {
            m_bsBrowserState = ElvaRiaWebBrowserState.NoneLoaded;

            if (dllPath != null && !dllPath.Equals(String.Empty))
            {
                m_strDllPath = dllPath;
            }
            else
            {
                m_strDllPath = NET_2_0_FORMS_DLL_PATH;
            }

            this.loadBrowser();
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Runs before every navigation. If Proxy yields Basic credentials with a user name, a
        /// header-less navigation is cancelled and reissued with a Proxy-Authorization header. The
        /// reissued one carries headers, so the check below skips it and no loop forms. Navigating
        /// is raised in both cases.
        /// </summary>
        private void axWebBrowser_BeforeNavigate2(Object sender, DWebBrowserEvents2_BeforeNavigate2Event e)
        {
            ElvaRiaWebBrowserNavigatingEventArgs ev = new ElvaRiaWebBrowserNavigatingEventArgs(e);
            ev.Url = e.uRL.ToString();

            if (e.headers == null && Proxy != null) // No redirect for non-proxy URL
            {
                bool ok = true;
                NetworkCredential credentials = null;

                // Any failure while fetching credentials, such as an unparsable URL, is swallowed
                // and leaves credentials null, so the navigation continues unchanged.
                try
                {
                    if (Proxy != null && Proxy.Credentials != null)
                    {
                        credentials = Proxy.Credentials.GetCredential(new Uri(ev.Url), "Basic");
                    }
                }
                catch { }

                if (credentials == null || String.IsNullOrEmpty(credentials.UserName))
                    ok = false;

                if (ok)
                {
                    // Basic scheme: "user:password" as ASCII, then base64, with characters outside
                    // ASCII becoming '?'. Example: user a and password b give "a:b", bytes 61 3A
                    // 62, encoded as "YTpi".
                    string auth = string.Format("{0}:{1}", credentials.UserName, credentials.Password);
                    byte[] binAuth = Encoding.ASCII.GetBytes(auth);
                    string authBase64 = Convert.ToBase64String(binAuth);

                    object flags = 0;
                    object targetFrameName = "";
                    // Ends with Environment.NewLine, the CRLF that terminates a header line.
                    object postData = string.Format("Proxy-Authorization: Basic {0}{1}", authBase64, Environment.NewLine);

                    // ev is still raised below for this cancelled attempt, and the reissued
                    // navigation raises Navigating again with this flag unset.
                    ev.IsAuthenticationChallenge = true;
                    // Cancels this navigation and restarts it on the object that fired the event
                    // (pDisp), so a frame is renavigated in place. The header string goes into the
                    // Headers position of IWebBrowser2.Navigate.
                    e.cancel = true;
                    ((SHDocVw.IWebBrowser2)e.pDisp).Navigate(ev.Url, ref flags, ref flags, ref targetFrameName, ref postData);
                }                
            }

            this.OnNavigating(ev);
        }

        /// <summary>
        /// about:blank is the page loadAxWebBrowser loads at start-up; completions for any
        /// about:blank URL are not reported.
        /// </summary>
        private void axWebBrowser_DocumentCompleted(Object sender, DWebBrowserEvents2_DocumentCompleteEvent e)
        {
            if (!e.uRL.ToString().Equals("about:blank"))
            {
                ElvaRiaWebBrowserDocumentCompletedEventArgs ev = new ElvaRiaWebBrowserDocumentCompletedEventArgs();
                ev.Url = e.uRL.ToString();
                this.OnDocumentCompleted(ev);
            }
        }

        private void axWebBrowser_NavigateError(Object sender, DWebBrowserEvents2_NavigateErrorEvent e)
        {
            ElvaRiaWebBrowserNavigationErrorEventArgs ev = new ElvaRiaWebBrowserNavigationErrorEventArgs(e);
            this.OnNavigationError(ev);
        }

        /// <summary>
        /// Sets WinINet option 42 with no buffer on a null handle, which applies to the whole
        /// process rather than one connection.
        /// </summary>
        public void ClearSessionCookies()
        {
            InternetSetOption(0, 42, null, 0);
        }

        public void ClearCache()
        {
            ElvaRiaWebBrowserHelper.ClearCache();
        }

        /// <summary>
        /// Creates the ActiveX browser, docks it to fill this control, loads about:blank, installs
        /// this object as the document UI handler and hooks three COM events. On any exception,
        /// ActiveXControlError is added (NoneLoaded stays set) and BrowserError is raised; during
        /// construction that error is held for the first subscriber.
        /// </summary>
        private void loadAxWebBrowser()
        {
            try
            {
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ElvaRiaWebBrowser));
                m_axWebBrowser= new AxWebBrowser();
                ((System.ComponentModel.ISupportInitialize)(m_axWebBrowser)).BeginInit();
                // Layout is suspended while the child is configured and added, then resumed
                // without forcing a layout pass.
                this.SuspendLayout();
                // The persisted control state comes from this class's embedded resources and is
                // assigned inside the BeginInit/EndInit bracket, before the control is added.
                m_axWebBrowser.OcxState = ((AxHost.State)(resources.GetObject("m_axWebBrowser.OcxState")));
                m_axWebBrowser.Dock = DockStyle.Fill;
                m_axWebBrowser.Enabled = true;
                m_axWebBrowser.Location = new Point(0, 0);
                m_axWebBrowser.TabIndex = 0;
                this.Controls.Add(this.m_axWebBrowser);
                ((System.ComponentModel.ISupportInitialize)(this.m_axWebBrowser)).EndInit();
                this.ResumeLayout(false);
                object nNavigateFlags = 0;
                object targetFrameName = string.Empty;
                object postData = string.Empty;
                object headers = string.Empty;

                // Loads a first document so that m_axWebBrowser.Document exists for the ICustomDoc
                // cast below. The event handlers are attached only after this.
                m_axWebBrowser.Navigate("about:blank", ref nNavigateFlags, ref targetFrameName, ref postData, ref headers);

                ((MsHtmHstInterop.ICustomDoc)(m_axWebBrowser.Document)).SetUIHandler(this);
                m_axWebBrowser.BeforeNavigate2 += new DWebBrowserEvents2_BeforeNavigate2EventHandler(axWebBrowser_BeforeNavigate2);
                m_axWebBrowser.DocumentComplete += new DWebBrowserEvents2_DocumentCompleteEventHandler(axWebBrowser_DocumentCompleted);
                m_axWebBrowser.NavigateError += new DWebBrowserEvents2_NavigateErrorEventHandler(axWebBrowser_NavigateError);

                // Navigate, Stop and Menu test the flag set here.
                m_bsBrowserState &= ~(ElvaRiaWebBrowserState.NoneLoaded);
                m_bsBrowserState |= ElvaRiaWebBrowserState.ActiveXControlLoaded;
            }
            catch (Exception exception)
            {
                m_bsBrowserState |= ElvaRiaWebBrowserState.ActiveXControlError;

                ElvaRiaWebBrowserErrorEventArgs ev = new ElvaRiaWebBrowserErrorEventArgs();
                ev.BrowserState = m_bsBrowserState;
                ev.CustomMessage = "An error occured while the application attempted to loaded the axWebBrowser COM object. The MediaStoreWebBrowser object should be disposed.";
                ev.ErrorException = exception;
                this.OnBrowserError(ev);
            }
        }

        private void loadBrowser()
        {
            this.loadAxWebBrowser();
        }

        /// <summary>
        /// Creates the managed WebBrowser by reflection, docks it, disables its built-in context
        /// menu, suppresses script errors and hooks its events. If the object is not a Control,
        /// nothing is added and the state is unchanged. If any step throws, WindowsWebBrowserError
        /// is recorded, BrowserError is raised and the ActiveX control is loaded instead. If that
        /// also fails, only the later error is kept for a late subscriber.
        /// </summary>
        private void loadWebBrowser()
        {
            Object oWebBrowser;
            Object[] oaAllowWebBrowserDropArgs;
            Object[] oaScriptErrorsSuppressedArgs;
            ElvaRiaWebBrowserErrorEventArgs ev;

            try
            {
                oWebBrowser = Activator.CreateInstance(m_asmFormAssembly.GetType(WEBBROWSER_CLASS_NAME));

                if (oWebBrowser is Control)
                {
                    m_wbWebBrowser = (Control)oWebBrowser;
                    m_wbWebBrowser.Dock = DockStyle.Fill;
                    m_wbWebBrowser.Enabled = true;
                    m_wbWebBrowser.Location = new Point(0, 0);
                    m_wbWebBrowser.TabIndex = 0;
                    this.Controls.Add(m_wbWebBrowser);

                    oaAllowWebBrowserDropArgs = new Object[] {
                        false
                    };

                    // Property names are passed as strings; a missing member throws and sends
                    // control to the fallback in the catch.
                    m_wbWebBrowser.GetType().InvokeMember("IsWebBrowserContextMenuEnabled", BindingFlags.SetProperty, null, m_wbWebBrowser, oaAllowWebBrowserDropArgs);

                    oaScriptErrorsSuppressedArgs = new Object[] {
                        true
                    };

                    m_wbWebBrowser.GetType().InvokeMember("ScriptErrorsSuppressed", BindingFlags.SetProperty, null, m_wbWebBrowser, oaScriptErrorsSuppressedArgs);

                    // Events are hooked before the Loaded flag is set, so a failure here leaves
                    // WindowsWebBrowserLoaded unset and triggers the fallback.
                    this.wbWebBrowserSetEvents();

                    m_bsBrowserState &= ~(ElvaRiaWebBrowserState.NoneLoaded);
                    m_bsBrowserState |= ElvaRiaWebBrowserState.WindowsWebBrowserLoaded;
                }
            }
            catch (Exception exception)
            {
                m_bsBrowserState |= ElvaRiaWebBrowserState.WindowsWebBrowserError;

                ev = new ElvaRiaWebBrowserErrorEventArgs();
                ev.BrowserState = m_bsBrowserState;
                ev.CustomMessage = "An error occured while the application attempted to loaded the WebBrowser control. The axWebBrowser COM object will be loaded instead.";
                ev.ErrorException = exception;
                this.OnBrowserError(ev);

                this.loadAxWebBrowser();
            }
        }

        #region Implementation of IDocHostUIHandler

        /// <summary>
        /// Members with empty bodies return normally, so the browser receives success with no
        /// host-side effect.
        /// </summary>
        void MsHtmHstInterop.IDocHostUIHandler.EnableModeless(int fEnable)
        {
        }

        /// <summary>
        /// These three hand back null, so the host supplies no replacement data object, drop target
        /// or external object.
        /// </summary>
        void MsHtmHstInterop.IDocHostUIHandler.FilterDataObject(MsHtmHstInterop.IDataObject pDO, out MsHtmHstInterop.IDataObject ppDORet)
        {
            ppDORet = null;
        }

        void MsHtmHstInterop.IDocHostUIHandler.GetDropTarget(MsHtmHstInterop.IDropTarget pDropTarget, out MsHtmHstInterop.IDropTarget ppDropTarget)
        {
            ppDropTarget = null;
        }

        void MsHtmHstInterop.IDocHostUIHandler.GetExternal(out object ppDispatch)
        {
            ppDispatch = null;
        }

        void MsHtmHstInterop.IDocHostUIHandler.GetHostInfo(ref MsHtmHstInterop._DOCHOSTUIINFO pInfo)
        {
        }

        void MsHtmHstInterop.IDocHostUIHandler.GetOptionKeyPath(out string pchKey, uint dw)
        {
            pchKey = null;
        }

        void MsHtmHstInterop.IDocHostUIHandler.HideUI()
        {
        }

        void MsHtmHstInterop.IDocHostUIHandler.OnDocWindowActivate(int fActivate)
        {
        }

        void MsHtmHstInterop.IDocHostUIHandler.OnFrameWindowActivate(int fActivate)
        {
        }

        void MsHtmHstInterop.IDocHostUIHandler.ResizeBorder(ref MsHtmHstInterop.tagRECT prcBorder, MsHtmHstInterop.IOleInPlaceUIWindow pUIWindow, int fRameWindow)
        {
        }

        /// <summary>
        /// ppt arrives in screen coordinates and is converted to this control's client coordinates
        /// for ContextMenu.Show. Returning normally tells the browser the host handled the menu, so
        /// its own menu does not appear, even when Menu is null.
        /// </summary>
        void MsHtmHstInterop.IDocHostUIHandler.ShowContextMenu(uint dwID, ref MsHtmHstInterop.tagPOINT ppt, object pcmdtReserved, object pdispReserved)
        {
            if (m_cmuContextMenu != null)
            {
                m_cmuContextMenu.Show(
                    this, 
                    this.PointToClient(new System.Drawing.Point(ppt.x, ppt.y)));
            }
        }

        void MsHtmHstInterop.IDocHostUIHandler.ShowUI(uint dwID, MsHtmHstInterop.IOleInPlaceActiveObject pActiveObject, MsHtmHstInterop.IOleCommandTarget pCommandTarget, MsHtmHstInterop.IOleInPlaceFrame pFrame, MsHtmHstInterop.IOleInPlaceUIWindow pDoc)
        {
        }

        /// <summary>
        /// A COMException with HRESULT 1 (S_FALSE) reports the key as unhandled, so the browser
        /// applies its own accelerator handling.
        /// </summary>
        void MsHtmHstInterop.IDocHostUIHandler.TranslateAccelerator(ref MsHtmHstInterop.tagMSG lpmsg, ref Guid pguidCmdGroup, uint nCmdID)
        {
            throw new COMException("", 1);
        }

        void MsHtmHstInterop.IDocHostUIHandler.TranslateUrl(uint dwTranslate, ref ushort pchURLIn, IntPtr ppchURLOut)
        {
        }

        void MsHtmHstInterop.IDocHostUIHandler.UpdateUI()
        {
        }

        #endregion

        #endregion

        #region Public Methods

        /// <summary>
        /// Proxy setup runs first so the WinINet settings are in place before the navigation
        /// starts. The managed WebBrowser is used if loaded, otherwise the ActiveX control; with
        /// neither flag set, the call does nothing.
        /// </summary>
        public void Navigate(String url)
        {
            if (this.Proxy != null)
            {
                this.configurateProxySettings(url);
            }

            if ((m_bsBrowserState & ElvaRiaWebBrowserState.WindowsWebBrowserLoaded) == ElvaRiaWebBrowserState.WindowsWebBrowserLoaded)
            {
                Type type = m_wbWebBrowser.GetType();

                Object[] args = new Object[]{
                    url
                };

                // The Navigate overload is chosen at run time from the single string argument.
                type.InvokeMember("Navigate", BindingFlags.InvokeMethod, null, m_wbWebBrowser, args);
            }
            else if ((m_bsBrowserState & ElvaRiaWebBrowserState.ActiveXControlLoaded) == ElvaRiaWebBrowserState.ActiveXControlLoaded)
            {                
                m_axWebBrowser.Navigate(url);                               
            }
        }        

        /// <summary>
        /// With no subscriber, the error is stored rather than dropped, and the BrowserError add
        /// accessor delivers it later.
        /// </summary>
        protected void OnBrowserError(ElvaRiaWebBrowserErrorEventArgs e)
        {
            if (m_evhBrowserError != null)
            {
                m_evhBrowserError(null, e);
            }
            else
            {
                m_evUnheardError = e;
            }
        }

        protected void OnDocumentCompleted(ElvaRiaWebBrowserDocumentCompletedEventArgs e)
        {
            if (DocumentCompleted != null)
            {
                DocumentCompleted(null, e);
            }
        }

        protected void OnNavigating(ElvaRiaWebBrowserNavigatingEventArgs e)
        {
            if (Navigating != null)
            {
                Navigating(null, e);
            }
        }

        protected void OnNavigationError(ElvaRiaWebBrowserNavigationErrorEventArgs e)
        {
            if (NavigationError != null)
            {
                NavigationError(null, e);
            }
        }

        /// <summary>
        /// Calls Refresh2 on the ActiveX control with level 3, whichever backend is loaded.
        /// </summary>
        public void RefreshPage()
        {
            object oFlag = 3;
            m_axWebBrowser.Refresh2(ref oFlag);
        }

        /// <summary>
        /// Only the ActiveX control is stopped; with just the managed browser loaded, this does
        /// nothing.
        /// </summary>
        public void Stop()
        {
            if ((m_bsBrowserState & ElvaRiaWebBrowserState.ActiveXControlLoaded) == ElvaRiaWebBrowserState.ActiveXControlLoaded)
            {
                m_axWebBrowser.Stop();
            }
        }

        /// <summary>
        /// Changes the user agent for the whole process through urlmon. The string is marshalled as
        /// ANSI with ua.Length as its length, so a null ua throws NullReferenceException.
        /// </summary>
        public void SetUserAgent(string ua)
        {
            UrlMkSetSessionOption(URLMON_OPTION_USERAGENT, ua, ua.Length, 0);
        }

        public void SetUserAgentParam(string param)
        {
            // Get useragent and insert the parameter into it
            string ua = GetUserAgent();
            // Lazily matches from just after a '(' to the next ')' that follows a letter n, N, s
            // or S. For example, "Agent/1.0 (compatible; Test 1.0)" matches "compatible; Test 1.0"
            // because "Test" contains an s.
            string match = @"(?<=\().*?[nNsS].*?(?=\))";
            Match regMatch = new Regex(match).Match(ua);
            if (regMatch.Success)
            {
                string s1 = regMatch.Value + "; " + param;
                // Every match in ua is replaced with s1, which is built from the first match. With
                // param X, the example becomes "Agent/1.0 (compatible; Test 1.0; X)".
                s1 = Regex.Replace(ua, match, s1);
                SetUserAgent(s1);
            }
            else
            {
                // Without a matching parenthesised part, the user agent is left untouched and a
                // plain Exception carries both strings.
                throw new Exception(String.Format("User agent [{0}] does not match expression: {1}", ua, match));
            }
        }

        /// <summary>
        /// Reads the process-wide user agent into a 255-character buffer and returns its text.
        /// </summary>
        public string GetUserAgent()
        {
            StringBuilder buffer = new StringBuilder(255);
            int bufferLen = 0;
            UrlMkGetSessionOption(URLMON_OPTION_USERAGENT, buffer, buffer.Capacity, ref bufferLen, 0);
            return buffer.ToString();
        }

        #endregion

        #region Reflected events handler

        /// <summary>
        /// Static with (Object, Object) parameters so Delegate.CreateDelegate can bind it to the
        /// handler type loaded from m_asmFormAssembly. wbWebBrowserSetEvents finds it by this exact
        /// name as a non-public static method, so renaming it or making it an instance method
        /// breaks that lookup. Url is read by reflection and turned into a string.
        /// </summary>
        private static void wbWebBrowser_DocumentCompleted(Object sender, Object ev)
        {
            try
            {
                Object oUrl = ev.GetType().InvokeMember("Url", BindingFlags.GetProperty, null, ev, null);
                oUrl = oUrl.GetType().InvokeMember("ToString", BindingFlags.InvokeMethod, null, oUrl, null);

                ElvaRiaWebBrowserDocumentCompletedEventArgs e = new ElvaRiaWebBrowserDocumentCompletedEventArgs();
                e.Url = Convert.ToString(oUrl);
            }
            catch (Exception exception)
            {
                ElvaRiaWebBrowserErrorEventArgs e = new ElvaRiaWebBrowserErrorEventArgs();
                e.BrowserState = ElvaRiaWebBrowserState.WindowsWebBrowserEventError;
                e.CustomMessage = exception.Message;
                e.ErrorException = exception;
            }
        }

        /// <summary>
        /// Attached to the managed browser's Navigating event by wbWebBrowserSetEvents, under the
        /// same name and static lookup rule as the handler above. The event object is cast to
        /// CancelEventArgs, so any other argument type lands in the catch.
        /// </summary>
        private static void wbWebBrowser_UrlChanged(Object sender, Object ev)
        {
            try
            {
                Object oUrl = ev.GetType().InvokeMember("Url", BindingFlags.GetProperty, null, ev, null);
                oUrl = oUrl.GetType().InvokeMember("ToString", BindingFlags.InvokeMethod, null, oUrl, null);

                ElvaRiaWebBrowserNavigatingEventArgs e = new ElvaRiaWebBrowserNavigatingEventArgs((CancelEventArgs)ev);
                e.Url = Convert.ToString(oUrl);
            }
            catch (Exception exception)
            {
                ElvaRiaWebBrowserErrorEventArgs e = new ElvaRiaWebBrowserErrorEventArgs();
                e.BrowserState = ElvaRiaWebBrowserState.WindowsWebBrowserEventError;
                e.CustomMessage = exception.Message;
                e.ErrorException = exception;
            }
        }

        /// <summary>
        /// For each event, this resolves the handler delegate type by name, binds the matching
        /// static method to it and calls the event's add_ accessor by reflection. Any failure
        /// propagates to loadWebBrowser's catch.
        /// </summary>
        private void wbWebBrowserSetEvents()
        {
            Type type;
            MethodInfo method;
            Delegate eventDelegate;
            Object[] arr;
            Object[] arr1;

            type = m_asmFormAssembly.GetType(WEBBROWSER_NAVIGATING_HANDLER_NAME);
            method = this.GetType().GetMethod("wbWebBrowser_UrlChanged", BindingFlags.NonPublic | BindingFlags.Static);
            eventDelegate = Delegate.CreateDelegate(type, method);
            arr = new Object[] { eventDelegate };
            m_wbWebBrowser.GetType().InvokeMember("add_Navigating", BindingFlags.InvokeMethod, null, m_wbWebBrowser, arr);

            type = m_asmFormAssembly.GetType(WEBBROWSER_DOC_COMPLETED_HANDLER_NAME);
            method = this.GetType().GetMethod("wbWebBrowser_DocumentCompleted", BindingFlags.NonPublic | BindingFlags.Static);
            eventDelegate = Delegate.CreateDelegate(type, method);
            arr1 = new Object[] { eventDelegate };
            m_wbWebBrowser.GetType().InvokeMember("add_DocumentCompleted", BindingFlags.InvokeMethod, null, m_wbWebBrowser, arr1);
        }

        #endregion

        #region Exposed Properties

        /// <summary>
        /// IsOffline, Silent and Document go straight to m_axWebBrowser without consulting
        /// m_bsBrowserState.
        /// </summary>
        public Boolean IsOffline
        {
            get { return m_axWebBrowser.Offline; }
            set { m_axWebBrowser.Offline = value; }
        }

        /// <summary>
        /// The setter stores the menu for ShowContextMenu and also assigns it to the managed
        /// browser when that backend is loaded.
        /// </summary>
        public ContextMenu Menu
        {
            get
            {
                return m_cmuContextMenu;
            }
            set
            {
                m_cmuContextMenu = value;

                if ((m_bsBrowserState & ElvaRiaWebBrowserState.WindowsWebBrowserLoaded) == ElvaRiaWebBrowserState.WindowsWebBrowserLoaded)
                {
                    m_wbWebBrowser.ContextMenu = value;
                }
            }            
        }

        public Boolean Silent
        {
            get { return m_axWebBrowser.Silent; }
            set { m_axWebBrowser.Silent = value; }
        }

        public Object Document
        {
            get { return m_axWebBrowser.Document; }
        }

        /// <summary>
        /// Builds a text report of the current document: each cookie on its own line with a count,
        /// then the body HTML. Returns an empty string when Document is not an HTMLDocument.
        /// </summary>
        public String DiagnosticDetails
        {
            get
            {
                StringBuilder sb = new StringBuilder();

                if (this.Document is HTMLDocument)
                {
                    HTMLDocument doc = this.Document as HTMLDocument;

                    sb.Append("=== Cookies ===");
                    sb.Append(Environment.NewLine);
                    sb.Append(Environment.NewLine);

                    int cookieCount = 0;
                    if (doc.cookie != null)
                    {
                        // Splitting on ';' keeps the leading space, so "a=1; b=2" gives "a=1" and
                        // " b=2", count 2. An empty cookie string still yields one empty entry,
                        // counted as 1.
                        foreach (string cookie in doc.cookie.Split(';'))
                        {
                            sb.Append(cookie);
                            sb.Append(Environment.NewLine);
                            cookieCount++;
                        }
                    }

                    sb.AppendFormat("{0} cookies found.", cookieCount.ToString());
                    sb.Append(Environment.NewLine);
                    sb.Append(Environment.NewLine);

                    sb.Append("=== Body ===");
                    sb.Append(Environment.NewLine);
                    sb.Append(Environment.NewLine);

                    if (doc.body != null)
                    {
                        sb.Append(doc.body.innerHTML);
                        sb.Append(Environment.NewLine);
                    }
                }

                return sb.ToString();
            }
        }

        #endregion

        #region proxy

        private void configurateProxySettings(String url)
        {
            string proxyURL = this.Proxy.GetProxy(new UriBuilder(url).Uri).OriginalString;

            INTERNET_PROXY_INFO proxyInfo;
            proxyInfo.dwAccessType = 3;
            // The struct holds raw pointers, so both strings are copied into unmanaged ANSI memory
            // that must stay allocated until InternetSetOption has read them.
            proxyInfo.proxy = Marshal.StringToHGlobalAnsi(proxyURL);
            proxyInfo.proxyBypass = Marshal.StringToHGlobalAnsi("local");

            IntPtr pIpi = Marshal.AllocCoTaskMem(Marshal.SizeOf(proxyInfo));
            // The struct is copied into CoTaskMem so a pointer to it can be passed, and its
            // marshalled size is sent as the buffer length.
            Marshal.StructureToPtr(proxyInfo, pIpi, true);

            InternetSetOption(IntPtr.Zero, 38, pIpi, Marshal.SizeOf(proxyInfo));

            int lastError = Marshal.GetLastWin32Error();
        }

        #endregion proxy
    }	
}

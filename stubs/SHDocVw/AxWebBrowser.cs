// Stand-in for the aximp-generated AxSHDocVw interop and the SHDocVw browser interface (the
// ActiveX web browser shdocvw.dll, CLSID 8856F961-340A-11D0-A96B-00C04FD705A2). There is no COM
// host here: creating the control fails in EndInit as an unregistered class does, so callers take
// their load-failure path.
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace AxSHDocVw
{
    public class AxWebBrowser : Control, ISupportInitialize
    {
        private const int REGDB_E_CLASSNOTREG = unchecked((int)0x80040154);

        public AxHost.State OcxState { get; set; }
        public bool Silent { get; set; }
        public bool Offline { get; set; }
        public object Document { get; private set; }

        public event DWebBrowserEvents2_BeforeNavigate2EventHandler BeforeNavigate2;
        public event DWebBrowserEvents2_DocumentCompleteEventHandler DocumentComplete;
        public event DWebBrowserEvents2_NavigateErrorEventHandler NavigateError;

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
            throw new COMException("The ActiveX web browser class is not registered: no COM host on this system.", REGDB_E_CLASSNOTREG);
        }

        public void Navigate(string url)
        {
            throw new InvalidOperationException("The ActiveX web browser was not created.");
        }

        public void Navigate(string url, ref object flags, ref object targetFrameName, ref object postData, ref object headers)
        {
            Navigate(url);
        }

        public void Refresh2(ref object level)
        {
            throw new InvalidOperationException("The ActiveX web browser was not created.");
        }

        public void Stop()
        {
            throw new InvalidOperationException("The ActiveX web browser was not created.");
        }
    }

    public delegate void DWebBrowserEvents2_BeforeNavigate2EventHandler(object sender, DWebBrowserEvents2_BeforeNavigate2Event e);
    public delegate void DWebBrowserEvents2_DocumentCompleteEventHandler(object sender, DWebBrowserEvents2_DocumentCompleteEvent e);
    public delegate void DWebBrowserEvents2_NavigateErrorEventHandler(object sender, DWebBrowserEvents2_NavigateErrorEvent e);

    public class DWebBrowserEvents2_BeforeNavigate2Event
    {
        public object pDisp;
        public object uRL;
        public object flags;
        public object targetFrameName;
        public object postData;
        public object headers;
        public bool cancel;

        public DWebBrowserEvents2_BeforeNavigate2Event(object pDisp, object uRL, object flags, object targetFrameName, object postData, object headers, bool cancel)
        {
            this.pDisp = pDisp;
            this.uRL = uRL;
            this.flags = flags;
            this.targetFrameName = targetFrameName;
            this.postData = postData;
            this.headers = headers;
            this.cancel = cancel;
        }
    }

    public class DWebBrowserEvents2_DocumentCompleteEvent
    {
        public object pDisp;
        public object uRL;

        public DWebBrowserEvents2_DocumentCompleteEvent(object pDisp, object uRL)
        {
            this.pDisp = pDisp;
            this.uRL = uRL;
        }
    }

    public class DWebBrowserEvents2_NavigateErrorEvent
    {
        public object pDisp;
        public object uRL;
        public object frame;
        public object statusCode;
        public bool cancel;

        public DWebBrowserEvents2_NavigateErrorEvent(object pDisp, object uRL, object frame, object statusCode, bool cancel)
        {
            this.pDisp = pDisp;
            this.uRL = uRL;
            this.frame = frame;
            this.statusCode = statusCode;
            this.cancel = cancel;
        }
    }
}

namespace SHDocVw
{
    // The browser object a BeforeNavigate2 event passes in pDisp: the top-level browser or the
    // frame's own. None exists here, since the ActiveX browser cannot be created.
    public interface IWebBrowser2
    {
        void Navigate(string URL, ref object Flags, ref object TargetFrameName, ref object PostData, ref object Headers);
    }
}

using System;
using System.ComponentModel;
using AxSHDocVw;

namespace ElvaRia.Components.Net
{
    /// <summary>
    /// Wraps the browser's navigating event; Cancel is read from and written to that event, so a
    /// handler setting it stops the navigation.
    /// </summary>
    public class ElvaRiaWebBrowserNavigatingEventArgs
    {
        private readonly DWebBrowserEvents2_BeforeNavigate2Event m_evBeforeNavigate;
        private readonly CancelEventArgs m_evCancel;

        public ElvaRiaWebBrowserNavigatingEventArgs(DWebBrowserEvents2_BeforeNavigate2Event e)
        {
            m_evBeforeNavigate = e;
            Url = String.Empty;
        }

        public ElvaRiaWebBrowserNavigatingEventArgs(CancelEventArgs e)
        {
            m_evCancel = e;
            Url = String.Empty;
        }

        public String Url { get; set; }

        public Boolean IsAuthenticationChallenge { get; set; }

        public Boolean Cancel
        {
            get { return m_evBeforeNavigate != null ? m_evBeforeNavigate.cancel : m_evCancel.Cancel; }
            set
            {
                if (m_evBeforeNavigate != null)
                {
                    m_evBeforeNavigate.cancel = value;
                }
                else
                {
                    m_evCancel.Cancel = value;
                }
            }
        }
    }
}

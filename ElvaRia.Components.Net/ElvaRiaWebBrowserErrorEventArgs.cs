/*
 * Carries one browser failure to BrowserError subscribers: the state flags at the time, a message
 * and the exception. Each constructor sets CustomMessage to empty and then overwrites it with any
 * message given, so passing null leaves null. ErrorException stays null and BrowserState stays at
 * the enum's zero value unless supplied.
 */
using System;

namespace ElvaRia.Components.Net
{
    public class ElvaRiaWebBrowserErrorEventArgs
    {
        #region Variables

        private ElvaRiaWebBrowserState m_bsBrowserState;
        private Exception m_exErrorException;
        private String m_strCustomMessage;
        
        #endregion

        #region Constructor

        /// <summary>
        /// ElvaRiaWebBrowser uses this form and fills the three properties afterwards.
        /// </summary>
        public ElvaRiaWebBrowserErrorEventArgs()
        {
            m_strCustomMessage = String.Empty;
        }

        public ElvaRiaWebBrowserErrorEventArgs(ElvaRiaWebBrowserState browserState)
        {
            m_strCustomMessage = String.Empty;
            m_bsBrowserState = browserState;
        }

        public ElvaRiaWebBrowserErrorEventArgs(ElvaRiaWebBrowserState browserState, String errorMessage)
        {
            m_strCustomMessage = String.Empty;
            m_bsBrowserState = browserState;
            m_strCustomMessage = errorMessage;
        }

        public ElvaRiaWebBrowserErrorEventArgs(ElvaRiaWebBrowserState browserState, String errorMessage, Exception errorException)
        {
            m_strCustomMessage = String.Empty;
            m_bsBrowserState = browserState;
            m_strCustomMessage = errorMessage;
            m_exErrorException = errorException;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Holds a combination of flags, since ElvaRiaWebBrowser copies its whole m_bsBrowserState
        /// here.
        /// </summary>
        public ElvaRiaWebBrowserState BrowserState
        {
            get
            {
                return m_bsBrowserState;
            }
            set
            {
                m_bsBrowserState = value;
            }
        }

        public String CustomMessage
        {
            get
            {
                return m_strCustomMessage;
            }
            set
            {
                m_strCustomMessage = value;
            }
        }

        public Exception ErrorException
        {
            get
            {
                return m_exErrorException;
            }
            set
            {
                m_exErrorException = value;
            }
        }

        #endregion
    }
}

/*
 * Carries the URL of a finished document load to DocumentCompleted subscribers; Url is its only
 * data and is empty unless set.
 */
using System;

namespace ElvaRia.Components.Net
{
    public class ElvaRiaWebBrowserDocumentCompletedEventArgs
    {
        #region Variables
        
        private String m_strUrl;
        
        #endregion

        #region Constructor
        
        public ElvaRiaWebBrowserDocumentCompletedEventArgs()
        {
            m_strUrl = String.Empty;
        }

        /// <summary>
        /// A null url leaves Url null, because it overwrites the empty default.
        /// </summary>
        public ElvaRiaWebBrowserDocumentCompletedEventArgs(String url)
        {
            m_strUrl = String.Empty;

            m_strUrl = url;
        }

        #endregion

        #region Properties

        public String Url
        {
            get
            {
                return m_strUrl;
            }
            set
            {
                m_strUrl = value;
            }
        }

        #endregion
    }
}

using System;
using System.Collections;
using System.Collections.Generic;
using System.Security.Permissions;

namespace CaptureAndConvert
{
    /// <summary>
    /// Class used to throw exceptions caused by ASX functions returning non-zero values,
    /// also provides a method to retrieve the text describing the error
    /// </summary>
    public partial class RecorderException_DAB : Exception
    {

        /// <summary>
        /// Assigns the return code from the ASX DLL to an internal field
        /// </summary>
        /// <param name="err">ASX error code</param>
        /// <param name="message">message</param>
        public RecorderException_DAB(ushort err, string message)
            : base(message)
        {
            // The message is overwritten by the formatted text, which also fills hrErrorText. The
            // Message property returns this formatted text.
            hr = err;
            formattedMessage = message;
            formattedMessage = GetFormattedErrorText(message);
        }

        /// <summary>
        /// constructor with a message
        /// </summary>
        /// <param name="message">message</param>
        public RecorderException_DAB(string message)
            : base(message)
        {
            // Without an ASX code, hr is 0, and the formatted text reports code 0x0.
            hr = 0;
            formattedMessage = message;
            formattedMessage = GetFormattedErrorText(message);
        }

        /// <summary>
        /// default constructor
        /// </summary>
        public RecorderException_DAB()
        {
        }

        /// <summary>
        /// Gets the error test that is appended to the user's message
        /// </summary>
        public override string Message
        {
            // With the default constructor this is null, because formattedMessage is never set.
            get { return formattedMessage; }
        }

        /// <summary>
        /// Returns the HRESULT of the ASX function that failed
        /// </summary>
        public int HResult
        {
            get { return hr; }
        }

        /// <summary>
        /// Returns the text associated with the error
        /// </summary>
        public string HRErrorText
        {
            get { return hrErrorText; }
        }

        /// <summary>
        /// Gets the user's message plus some detail about the error
        /// </summary>
        /// <param name="message">message</param>
        /// <returns>Message plus HRESULT code in text</returns>
        private string GetFormattedErrorText(string message)
        {
            hrErrorText = GetErrorText(hr);

            IList msglist = new ArrayList();
            msglist.Add(String.Format("\r\nMessage: {0}\r\n", message));
            // The code is written in lowercase hex, for example 0x2a for 42.
            msglist.Add(String.Format("HPI Error code: 0x{0:x}\r\n", hr));
            msglist.Add(String.Format("HPI Error: {0}\r\n", hrErrorText));

            String[] s = new String[msglist.Count];
            msglist.CopyTo(s, 0);

            return String.Concat(s);
        }

        /// <summary>
        /// ASX framework error code
        /// </summary>
        protected ushort hr;

        /// <summary>
        /// the native ASX error
        /// </summary>
        protected int asxError;

        /// <summary>
        /// the native error translated to a string
        /// </summary>
        protected string hrErrorText;

        /// <summary>
        /// Exception message with more detail - this is the actual exception
        /// returned by this class
        /// </summary>
        protected string formattedMessage;
    }
}

/*
 * An exception carrying a DirectShow HRESULT, a message and an optional error code. It replaces
 * Message with a multi-line text that is built once in the constructor.
 */
using System;

namespace CaptureAndConvert
{
    public partial class RecorderException : ApplicationException
    {
        public RecorderException(int hr, string message, int ec)
            : base(message) 
        {
            this.hr = hr;
            errorCode = ec;
            this.message = message;
            // This runs before the formatting, which reads errorText on the DirectShow Error line.
            GetErrorText();
            this.message = string.Format("\r\nMessage: {0}\r\n", this.message);
            // {0:x} prints lower-case hex of the int's bits, so hr = -1 gives 0xffffffff.
            this.message += string.Format("HRESULT: 0x{0:x}\r\n", this.hr);
            this.message += string.Format("DirectShow Error: {0}\r\n", errorText);
            this.message += string.Format("Error Code: {0}{1}{2}", errorCode,
                Environment.NewLine, Environment.NewLine);
        }


        public RecorderException(int hr, string message)
            : base(message)
        {
            this.hr = hr;
            errorCode = 0;
            this.message = message;
            GetErrorText();
            // Same text as the three-argument form, but without the Error Code line and the
            // trailing blank lines.
            this.message = string.Format("\r\nMessage: {0}\r\n", this.message);
            this.message += string.Format("HRESULT: 0x{0:x}\r\n", this.hr);
            this.message += string.Format("DirectShow Error: {0}\r\n", errorText);
        }
        

		    public override string Message 
        {
			      get { return message; }
		    }
        
		    /// <summary>
		    /// This hides Exception.HResult, so code holding the object as an Exception reads the
		    /// base value, not hr.
		    /// </summary>
		    public new int HResult 
        {
			      get { return hr; }
		    }

        public int ErrorCode
        {
            get { return errorCode;  }
        }

        public string ErrorText
        {
            get { return errorText; }
        }

        private int hr;
        private string errorText;
        private int errorCode;
        protected string message;
    }		
}

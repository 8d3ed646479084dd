/*
 * Exception types for the recorder that carry a DirectShow HRESULT and optional event and error
 * codes, and replace the plain message with a multi-line report. The message-taking base
 * constructors store the codes first and then build the report, because the report reads them. The
 * subclass constructors that take a component or file name append one more line to that report
 * after the base constructor has run.
 */
using System;
using System.Collections;

namespace CaptureAndConvert
{
    public partial class RecorderException : Exception
    {
        protected int hr;
        protected string hrErrorText;

        protected int eventCode;
        protected int errorCode;
        protected string errorCodeText;

        protected string formattedMessage;

        /// <summary>
        /// The event code and error code appear in the report only when they are nonzero.
        /// </summary>
        public RecorderException(int hr, String message, int lEventCode, int errorCode)
            : base(message)
        {
            this.hr = hr;
            this.eventCode = lEventCode;
            this.errorCode = errorCode;

            this.formattedMessage = message;
            this.formattedMessage = GetFormattedErrorText(message);
        }

        public RecorderException(int hr, String message)
            : base(message)
        {
            this.hr = hr;
            this.eventCode = 0;
            this.errorCode = 0;

            this.formattedMessage = message;
            this.formattedMessage = GetFormattedErrorText(message);

        }

        /// <summary>
        /// With no HRESULT given, the code defaults to Constants.E_FAIL, so the report still
        /// carries an HRESULT line.
        /// </summary>
        public RecorderException(String message)
            : base(message)
        {
            this.hr = Constants.E_FAIL;
            this.eventCode = 0;
            this.errorCode = 0;

            this.formattedMessage = message;
            this.formattedMessage = GetFormattedErrorText(message);

        }

        /// <summary>
        /// Builds no report, so Message returns null and every code is zero.
        /// </summary>
        public RecorderException()
        {
        }

        /// <summary>
        /// Returns the formatted report rather than the text passed to the constructor; subclasses
        /// extend the report by appending to formattedMessage.
        /// </summary>
        public override string Message
        {
            get
            {
                return this.formattedMessage;
            }
        }

        public Int32 HResult
        {
            get
            {
                return this.hr;
            }
        }

        public Int32 EventCode
        {
            get
            {
                return this.eventCode;
            }
        }

        public Int32 ErrorCode
        {
            get
            {
                return this.errorCode;
            }
        }

        public string HRErrorText
        {
            get
            {
                return this.hrErrorText;
            }
        }

        /// <summary>
        /// Sets hrErrorText, then adds the message, HRESULT and DirectShow error lines, then the
        /// event and error code lines only when those codes are nonzero. Codes print as unpadded
        /// lower-case hex, so an hr of 255 shows as 0xff and -1 as 0xffffffff. Every line ends in
        /// CRLF, which lets subclasses append whole lines directly.
        /// </summary>
        private string GetFormattedErrorText(string message)
        {
            this.hrErrorText = GetErrorText(this.hr);
            IList formattedTextLines = new ArrayList();

            // Message
            formattedTextLines.Add(String.Format("\r\nMessage: {0}\r\n", message));

            // HRESULT
            formattedTextLines.Add(String.Format("HRESULT: 0x{0:x}\r\n", this.hr));
            formattedTextLines.Add(String.Format("DirectShow Error: {0}\r\n", this.hrErrorText));

            if (this.eventCode != 0)
            {
                formattedTextLines.Add(String.Format("Event Code: 0x{0:x}\r\n", this.eventCode));
            }

            if (this.errorCode != 0)
            {
                // errorCodeText is filled only here, so it stays null when the error code is zero.
                this.errorCodeText = GetErrorText(this.errorCode);

                formattedTextLines.Add(String.Format("Error Code: 0x{0:x}\r\n", this.errorCode));
                formattedTextLines.Add(String.Format("Error Message: {0}\r\n\r\n", this.errorCodeText));
            }

            string[] formattedTextArray = new string[formattedTextLines.Count];
            formattedTextLines.CopyTo(formattedTextArray, 0);
            // Concat all of the formatted text lines together

            return String.Concat(formattedTextArray);
        }
    }

    public class MissingComponentException : RecorderException
    {
        protected string missingComponent;

        /// <summary>
        /// Uses the message-only base constructor, so the HRESULT is E_FAIL and no component name
        /// is stored or shown.
        /// </summary>
        public MissingComponentException(string message) : base(message)
        {
        }

        /// <summary>
        /// The component line is appended after the base report, so it comes after any error code
        /// lines.
        /// </summary>
        public MissingComponentException(Int32 hr, string message, string missingComponent)
            : base(hr, message)
        {
            this.missingComponent = missingComponent;
            this.formattedMessage += String.Format("Missing Component: {0}\r\n", missingComponent);
        }

        public string MissingComponent
        {
            get
            {
                return this.missingComponent;
            }
        }
    };

    public class UnsupportedSourceException : RecorderException
    {
        protected string filename;

        public UnsupportedSourceException(Int32 hr, string message, string filename, Boolean messageOnly)
            : base(message)
        {
        }

        /// <summary>
        /// Records the file name and adds it as the last line, followed by a blank line.
        /// </summary>
        public UnsupportedSourceException(Int32 hr, string message, string filename)
            : base(hr, message)
        {
            this.filename = filename;
            this.formattedMessage += String.Format("File Name: {0}\r\n\r\n", filename);
        }

        public string FileName
        {
            get
            {
                return this.filename;
            }
        }
    };
}

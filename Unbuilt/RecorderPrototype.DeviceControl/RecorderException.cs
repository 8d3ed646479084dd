/*
 * Exception that pairs a message with an HRESULT and an optional extra error code, and puts the
 * HRESULT in hex in front of its text form.
 */
namespace RecorderPrototype.DeviceControl
{
    using System;

    public partial class RecorderException : Exception
    {
        private int hr;
        private string errorText;
        private int errorCode;

        public RecorderException(int hr, string message)
            : base(message)
        {
            this.hr = hr;
            // The shorter constructor leaves the extra code at zero. Both constructors assign the
            // fields before calling GetErrorText.
            this.errorCode = 0;
            this.GetErrorText();
        }

        public RecorderException(int hr, string message, int ec)
            : base(message)
        {
            this.hr = hr;
            this.errorCode = ec;
            this.GetErrorText();
        }

        public override string ToString()
        {
            // Hex formatting of the raw int: hr 255 prints as "HRESULT: ff", and negative values
            // print as eight hex digits.
            return (string.Format("HRESULT: {0:x} ", this.hr) + base.ToString());
        }

        public int ErrorCode
        {
            get
            {
                return this.errorCode;
            }
        }

        public int HResult
        {
            get
            {
                return this.hr;
            }
        }
    }
}

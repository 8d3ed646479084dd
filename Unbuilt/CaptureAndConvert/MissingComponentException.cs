using System;

namespace CaptureAndConvert
{
    public class MissingComponentException : CaptureAndConvert.RecorderException
    {
        private String missingComponent;

        public String MissingComponent
        {
            get { return missingComponent; }
        }

        /// <summary>
        /// Initialize a new instance of the MissingComponentException class.
        /// </summary>
        /// <param name="hr">A value indicating hr of exception.</param>
        /// <param name="message">A value indicating the message base.</param>
        /// <param name="missingComponent">A value indicating the missing component.</param>
        public MissingComponentException(int hr, String message, String missingComponent)
            :base(hr, message)
        {
            this.missingComponent = missingComponent;
            // Appends to the message built by the base class, so the missing component always ends
            // the text and is followed by a line break.
            this.message = this.message + String.Format("Missing Component: {0}\r\n", missingComponent);
        }
    }
}

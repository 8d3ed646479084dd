/*
 * Exception that carries an HRESULT, a message and a file name. The three-argument constructor
 * replaces the message with a multi-line report that asks for two log files and lists the message,
 * HRESULT, error text and file name.
 */
#region Using directives

using System;

#endregion

namespace ElvaRia.VelreZa
{
	/// <summary>
	/// Summary description for UnsupportedSourceException.
	/// </summary>
	public partial class UnsupportedSourceException : ApplicationException
	{
        private int hr; 
        private String errorText; 
        private String filename; 

        protected String message; 

        public UnsupportedSourceException(int hr, String message, String filename, bool messageOnly) : 
            base(message)
        {
            this.hr = hr; 
            this.filename = filename;
            this.message = message; 
            
            GetErrorText(); 
        }

        public UnsupportedSourceException(int hr, String message, String filename) :
            base(message)
        {
            this.hr = hr;
            this.filename = filename;
            this.message = message; 

            // GetErrorText is called before the array below is built, so errorText already holds
            // whatever it stored. With hr = -1 the HRESULT line reads 0xffffffff, since the x
            // format prints a negative int as its two's-complement hex.
            GetErrorText(); 

            string[] parts = {
                                        "\r\nPlease include the following 2 log files in the DVR capture folder. \r\n"+
                                        "1. ElvaRiaDVRLog.txt\r\n"+
                                        "2. DxDiag.xml\r\n\r\n",
                                        String.Format("\r\nMessage: {0}\r\n", this.message),
                                        String.Format("HRESULT: 0x{0:x}\r\n", this.hr),
                                        String.Format("DirectShow Error: {0}\r\n", this.errorText),
                                        String.Format("File Name: {0}\r\n\r\n", this.filename)
                               };

            this.message = parts[0] + parts[1] + parts[2] + parts[3] + parts[4];
        }

        /// <summary>
        /// Returns the stored text, which is the plain message from the four-argument constructor
        /// or the composed report from the three-argument one.
        /// </summary>
        public override String Message
        {
            get
            {
                return this.message;
            }
        }

        public int HResult
        {
            get 
            {
                return hr; 
            }
        }
       
	}
}

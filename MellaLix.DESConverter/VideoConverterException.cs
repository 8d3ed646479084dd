/*
 * Defines the converter's exception types. VideoConverterException carries a DirectShow HRESULT,
 * an optional numeric error code and error text, and replaces Message with a multi-line report
 * built once in the constructor. MissingComponentException derives from it and exposes the name of
 * a missing component.
 */
using System;

namespace MellaLix.DESConverter 
{
	/// <summary>
	/// Begin by creating an exception derived from .NET Framework Exception class.
	/// </summary>
	public partial class VideoConverterException : ApplicationException
	{
		int hr;  // DirectShow Error Code
		string errorText;
		int errorCode;
		protected string message;    // Freeform text
      
		// Constructor
		public VideoConverterException(int hr, String errMsg, int errCode) : base(errMsg)
		{
			this.hr = hr;
			this.errorCode = errCode;
			message = errMsg;
			// GetErrorText has to run before the report is built, because the report includes
			// errorText.
			this.GetErrorText();
			// The {0:x} format prints a negative int in two's-complement hex, so hr -2147467259
			// appears as 0x80004005.
			this.message =
				String.Format("\r\nMessage: {0}\r\n", message) +
				String.Format("HRESULT: 0x{0:x}\r\n", this.hr) +
				String.Format("DirectShow Error: {0}\r\n", errorText) + 
				String.Format("Error Code: {0}{1}{2}", errorCode, Environment.NewLine, Environment.NewLine);
		}
		// Constructor
		public VideoConverterException(int hr, String errMsg) : base(errMsg)
		{
			this.hr = hr;
			this.errorCode = 0;
			this.message = errMsg;
			this.GetErrorText();
			this.message =
				String.Format("\r\nMessage: {0}\r\n", this.message) +
				String.Format("HRESULT: 0x{0:x}\r\n", this.hr) +
				String.Format("DirectShow Error: {0}\r\n", errorText);
		}
         
		public override string Message 
		{
			get 
			{
				return message;
			}
		}

		public int HResult 
		{
			get 
			{
				return hr;
			}
		}

		public int ErrorCode
		{
			get
			{
				return errorCode;
			}
		}

		public string ErrorText 
		{
			get 
			{
				return errorText;
			}
		}
   }

	/// <summary>
	/// Exception associated with missing components
	/// </summary>
	public unsafe partial class MissingComponentException : VideoConverterException
	{
		string missingComponent;
		public string MissingComponent
		{
			get
			{
				return missingComponent;
			}
		}
	}
}

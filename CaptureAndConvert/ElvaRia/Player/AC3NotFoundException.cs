/*
 * Exception carrying a COM-style HRESULT plus an error code that the two-argument constructor sets
 * to 0.
 */
using System;

namespace ElvaRia.Player
{
	public partial class AC3NotFoundException : Exception
	{
		private int hr;
		private string errMsg;
		private int errCode;

		public AC3NotFoundException(int hr, string errMsg, int errCode):
		base(errMsg)
		{
			this.hr = hr;
			this.errCode = errCode;
			GetErrorText();
		}

		public AC3NotFoundException(int hr, string errMsg):
		base(errMsg)
		{
			this.hr = hr;
			errCode = 0;
			GetErrorText();
		}

		public override string ToString()
		{
			// The hex format shows the HRESULT's bit pattern, so E_FAIL prints as 80004005.
			return String.Format("HRESULT: {0:x} {1}", hr, base.ToString());
		}

		public int HResult
		{
			get { return hr;	}
		}
	
		public int ErrorCode
		{
			get { return errCode;	}
		}
	}
}

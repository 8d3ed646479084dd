/*
 * Exception for player failures pairing a COM HRESULT with an error code that the two-argument
 * constructor sets to 0.
 */
using System;

namespace ElvaRia.Player
{
	/// <summary>
	/// Summary description for SeamlessPlayerException.
	/// </summary>
	public partial class SeamlessPlayerException : Exception
	{
		private int hr;
		private string errMsg;
		private int errCode;

		public SeamlessPlayerException(int hr, string errMsg, int errCode):
		base(errMsg)
		{
			this.hr = hr;
			this.errCode = errCode;
			GetErrorText();
		}

		public SeamlessPlayerException(int hr, string errMsg):
		base(errMsg)
		{
			this.hr = hr;
			errCode = 0;
			GetErrorText();
		}

		public override string ToString()
		{
			// Same layout as the AC3 exception's text but with a period after the hex HRESULT.
			return String.Format("HRESULT: {0:x}. {1}", hr, base.ToString());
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

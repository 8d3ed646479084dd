using System;
using System.Runtime.InteropServices;

namespace MellaLix.DESConverter
{
	public partial class VideoConverterException
	{
		/// <summary>
		/// The text the system gives for the HRESULT; empty for success codes.
		/// </summary>
		private void GetErrorText()
		{
			Exception systemError = (this.hr < 0) ? Marshal.GetExceptionForHR(this.hr) : null;
			this.errorText = (systemError == null) ? string.Empty : systemError.Message;
		}
	}

	public partial class MissingComponentException
	{
		public MissingComponentException(int hr, String errMsg, String missingComponent) : base(hr, errMsg)
		{
			this.missingComponent = missingComponent;
		}
	}
}

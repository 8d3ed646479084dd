using System;

namespace CaptureAndConvert
{
	/// <summary>
	/// MultimediaException subclasses ApplicationException to expose MMRESULT.
	/// </summary>
	public class MultimediaException : ApplicationException
	{
		/// <summary>
		/// Stored unsigned; MMResult reinterprets the same bits as int, so values of 0x80000000 and
		/// above become negative.
		/// </summary>
		private uint mmr;

		public MultimediaException(uint mmr, String message) : base(message)
		{
			this.mmr = mmr;
		}

		public override string ToString()
		{
			// The code is prefixed in hexadecimal to the base exception text.
			return String.Format("MMRESULT: {0:x} ", mmr) + base.ToString();
		}

		public int MMResult
		{
			get
			{
				return (int) mmr;
			}
		}
	} // End of MultimediaException class
} // End of namespace CaptureAndConvert

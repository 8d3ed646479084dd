/*
 * MultimediaException carries a raw MMRESULT code alongside its message. CaptureDeviceList keeps
 * an ArrayList that starts empty.
 */
using System;
namespace RecorderPrototype.DeviceControl
{
	public class MultimediaException : Exception
	{
		uint mmr;

		public MultimediaException(uint mmr, string message) : base(message)
		{
			this.mmr = mmr;
		}

		public override string ToString()
		{
			// The code is printed as lowercase hex with no prefix, so a value of 11 gives
			// "MMRESULT: b ".
			return String.Format("MMRESULT: {0:x} ", mmr) + base.ToString ();
		}

		public int MMResult
		{
			// The unchecked cast wraps values above int.MaxValue, so 0xFFFFFFFF reads as -1.
			get { return unchecked((int)mmr); }
		}
	}

	/// <summary>
	/// Summary description for CaptureDeviceList.
	/// </summary>
	public class CaptureDeviceList
	{
		System.Collections.ArrayList	deviceList;

		public CaptureDeviceList()
		{
			deviceList = new System.Collections.ArrayList();
		}


		public void FindDevices()
		{}

		/// <summary>
		/// Returns the list instance itself rather than a copy, so callers can change its contents.
		/// </summary>
		public System.Collections.ArrayList Devices
		{
			get { return deviceList; }
		}


	}


	/// <summary>
	/// Summary description for WinMmInterface.
	/// </summary>
	public class WinMmInterface
	{

		public WinMmInterface()
		{
		}


	}


}

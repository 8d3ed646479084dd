/*
 * Exposes the DVR settings as properties that go straight to the registry. Each getter starts from
 * a fixed default, reads one named value under HKEY_LOCAL_MACHINE through RegistryHelper and
 * converts it. Each setter writes the value back as a string. The object holds no copy of any
 * value, so every get rereads the registry and every set is written at once.
 */
using System;
using System.Collections;
using Microsoft.Win32;

namespace ElvaRia.Components.Configuration
{
	public class CC_DVR
	{
		/// <summary>
		/// Flags are stored as "0" or "1". The getter parses an integer and treats any nonzero
		/// value as true, so a stored "2" reads as true. Text such as "true" fails the integer
		/// parse and yields the default false.
		/// </summary>
		public bool AnalogueTVScanFlag
		{
			get
			{
				bool _Ret = false;
				// If the helper throws or the stored text cannot be converted, the error is
				// swallowed and the default is returned. A missing value (null) also leaves the
				// default, because _Ret is only assigned after a conversion succeeds.
				try
				{
					// Every DVR value lives under the "ElvaRia DVR" key, which is separate from
					// the player key.
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","AnalogueTVScanFlag");
					if (_Value!=null)
						_Ret = Convert.ToBoolean(Convert.ToInt32(_Value));				
				}
				catch{}
				return _Ret;
			}
			set
			{
				// The setter has no catch, so unlike the getter, any exception raised by the write
				// reaches the caller.
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","AnalogueTVScanFlag",Convert.ToInt32(value).ToString());
			}
		}

		public int CountryCode
		{
			get
			{
				// Used when CountryCode is absent or not an integer. An empty stored string makes
				// Convert.ToInt32 throw, so it also falls back to 61.
				int _Ret = 61;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","CountryCode");
					if (_Value!=null)
						_Ret = Convert.ToInt32(_Value);				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","CountryCode",value.ToString());
			}
		}

		public string DisabledTuners
		{
			get
			{
				// An absent value reads as an empty string, so callers cannot tell a missing
				// DisabledTuners value from one stored empty.
				string _Ret = String.Empty;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","DisabledTuners");
					if (_Value!=null)
						_Ret = Convert.ToString(_Value);				
				}
				catch{}
				return _Ret;
			}
			set
			{
				// value.ToString() on a null string throws before anything is written, so callers
				// must pass an empty string rather than null.
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","DisabledTuners",value.ToString());
			}
		}

		public bool DVREditorPlaybackMode
		{
			get
			{
				bool _Ret = false;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","DVREditorPlaybackMode");
					if (_Value!=null)
						_Ret = Convert.ToBoolean(Convert.ToInt32(_Value));				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","DVREditorPlaybackMode",Convert.ToInt32(value).ToString());
			}
		}

		public bool EnableHD
		{
			get
			{
				bool _Ret = false;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","EnableHD");
					if (_Value!=null)
						_Ret = Convert.ToBoolean(Convert.ToInt32(_Value));				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","EnableHD",Convert.ToInt32(value).ToString());
			}
		}

		public int MaxTunersCount
		{
			get
			{
				int _Ret = 6;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","MaxTunersCount");
					if (_Value!=null)
						_Ret = Convert.ToInt32(_Value);				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","MaxTunersCount",value.ToString());
			}
		}

		public string TargetFormat
		{
			get
			{
				string _Ret = "avi";
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","TargetFormat");
					if (_Value!=null)
						_Ret = Convert.ToString(_Value);				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","TargetFormat",value.ToString());
			}
		}

		public bool UseXvid
		{
			get
			{
				bool _Ret = false;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","UseXvid");
					if (_Value!=null)
						_Ret = Convert.ToBoolean(Convert.ToInt32(_Value));				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia DVR","UseXvid",Convert.ToInt32(value).ToString());
			}
		}

		//*****Exceptions Node*****
		public ArrayList Exceptions = new ArrayList();
		//*****End of Exceptions Node*****

		public CC_DVR()
		{
		}
	}
}

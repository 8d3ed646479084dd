/*
 * Holds the player settings. Each maps to one value under Software\ElvaRia\ElvaRia in
 * HKEY_LOCAL_MACHINE, except ServerIP2, which uses the same subkey and value name under
 * HKEY_CURRENT_USER. Getters return a built-in default when the value is missing or cannot be
 * converted. Setters always write text, with booleans as "0" or "1". Nothing is cached, so the
 * next get sees a set through the registry.
 */
using System;
using System.Collections;
using Microsoft.Win32;

namespace ElvaRia.Components.Configuration
{
	public class CC_Player
	{
		/// <summary>
		/// All four school-bag flags default to true, so where none are written every kind is
		/// allowed. Only a stored value that parses to 0 turns one off; unparsable text also reads
		/// as true.
		/// </summary>
		public bool AllowLocalSchoolBag
		{
			get
			{
				bool _Ret = true;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","AllowLocalSchoolBag");
					if (_Value!=null)
						_Ret = Convert.ToBoolean(Convert.ToInt32(_Value));				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","AllowLocalSchoolBag",Convert.ToInt32(value).ToString());
			}
		}

		public bool AllowMyComputerSchoolBag
		{
			get
			{
				bool _Ret = true;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","AllowMyComputerSchoolBag");
					if (_Value!=null)
						_Ret = Convert.ToBoolean(Convert.ToInt32(_Value));				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","AllowMyComputerSchoolBag",Convert.ToInt32(value).ToString());
			}
		}

		public bool AllowRemovableSchoolBag
		{
			get
			{
				bool _Ret = true;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","AllowRemovableSchoolBag");
					if (_Value!=null)
						_Ret = Convert.ToBoolean(Convert.ToInt32(_Value));				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","AllowRemovableSchoolBag",Convert.ToInt32(value).ToString());
			}
		}

		public bool AllowSchoolBag
		{
			get
			{
				bool _Ret = true;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","AllowSchoolBag");
					if (_Value!=null)
						_Ret = Convert.ToBoolean(Convert.ToInt32(_Value));				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","AllowSchoolBag",Convert.ToInt32(value).ToString());
			}
		}

		public double CacheVideo
		{
			get
			{
				double _Ret = 0.0;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","CacheVideo");
					if (_Value!=null)
						_Ret = Convert.ToDouble(_Value);				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","CacheVideo",value.ToString());
			}
		}

		public string DefaultSchoolBagLocation
		{
			get
			{
				// An absent DefaultSchoolBagLocation reads as an empty string, and the getter does
				// not check that the path exists.
				string _Ret = String.Empty;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","DefaultSchoolBagLocation");
					if (_Value!=null)
						_Ret = Convert.ToString(_Value);				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","DefaultSchoolBagLocation",value.ToString());
			}
		}

		public string ServerIP
		{
			get
			{
				// Unlike ServerIP2, an absent machine-wide ServerIP yields the literal "ElvaRia"
				// rather than an empty string.
				string _Ret = "ElvaRia";
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","ServerIP");
					if (_Value!=null)
						_Ret = Convert.ToString(_Value);				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","ServerIP",value.ToString());
			}
		}

		public string ServerIP2
		{
			get
			{
				string _Ret = String.Empty;
				try
				{
					// Reads the per-user ServerIP from HKEY_CURRENT_USER. It has its own
					// empty-string default and does not fall back to the machine-wide ServerIP
					// property.
					object _Value = RegistryHelper.GetCurrentUserRegistryKeyValue("Software\\ElvaRia\\ElvaRia","ServerIP");
					if (_Value!=null)
						_Ret = Convert.ToString(_Value);				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetCurrentUserRegistryKeyValue("Software\\ElvaRia\\ElvaRia","ServerIP",value.ToString());
			}
		}

		public string StaffResourcePrefix
		{
			get
			{
				string _Ret = String.Empty;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","StaffResourcePrefix");
					if (_Value!=null)
						_Ret = Convert.ToString(_Value);				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","StaffResourcePrefix",value.ToString());
			}
		}

		public string SubtitleBackColor
		{
			get
			{
				// Colours are kept as plain strings, and the getter does not check that the stored
				// text names a colour.
				string _Ret = "Black";
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","SubtitleBackColor");
					if (_Value!=null)
						_Ret = Convert.ToString(_Value);				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","SubtitleBackColor",value.ToString());
			}
		}

		public int SubtitleFontSize
		{
			get
			{
				// This is the default when SubtitleFontSize is missing, empty or non-numeric. A
				// stored zero or negative value is returned as is, since no range is checked.
				int _Ret = 12;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","SubtitleFontSize");
					if (_Value!=null)
						_Ret = Convert.ToInt32(_Value);				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","SubtitleFontSize",value.ToString());
			}
		}

		public string SubtitleForeColor
		{
			get
			{
				string _Ret = "White";
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","SubtitleForeColor");
					if (_Value!=null)
						_Ret = Convert.ToString(_Value);				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","SubtitleForeColor",value.ToString());
			}
		}

		public bool VideoPlaybackCore
		{
			get
			{
				bool _Ret = true;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","VideoPlaybackCore");
					if (_Value!=null)
						_Ret = Convert.ToBoolean(Convert.ToInt32(_Value));				
				}
				catch{}
				return _Ret;
			}
			set
			{
				// Stored as "1" or "0" like the school-bag flags, so it reads back through the
				// same nonzero-is-true parse with true as the default.
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","VideoPlaybackCore",Convert.ToInt32(value).ToString());
			}
		}

		public int VideoSourceMode
		{
			get
			{
				// Any stored integer is returned unchanged; no range of modes is enforced here.
				int _Ret = 0;
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","VideoSourceMode");
					if (_Value!=null)
						_Ret = Convert.ToInt32(_Value);				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia\\ElvaRia","VideoSourceMode",value.ToString());
			}
		}

		//*****Exceptions Node*****
		public ArrayList Exceptions = new ArrayList();
		//*****End of Exceptions Node*****

		public CC_Player()
		{
		}
	}
}

/*
 * Reads and writes the top-level settings under SOFTWARE\ElvaRia in HKEY_LOCAL_MACHINE. It falls
 * back to a default when a value is missing or a read fails.
 */
using System;
using System.Collections;
using Microsoft.Win32;

namespace ElvaRia.Components.Configuration
{
	public class CC_ElvaRia
	{
		public string ActivationKey
		{
			get
			{
				string _Ret = String.Empty;
				try
				{
					// Registry key names are case-insensitive, so this SOFTWARE path and the
					// Software path used by Culture name the same key.
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("SOFTWARE\\ElvaRia","ActivationKey");
					if (_Value!=null)
						_Ret = Convert.ToString(_Value);				
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("SOFTWARE\\ElvaRia","ActivationKey",value.ToString());
			}
		}

		public string Culture
		{
			get
			{
				// Returned when Culture is absent or the read fails.
				string _Ret = "en-AU";
				try
				{
					object _Value = RegistryHelper.GetLocalMachineRegistryKeyValue("Software\\ElvaRia","Culture");
					if (_Value!=null)
						_Ret = Convert.ToString(_Value);
				}
				catch{}
				return _Ret;
			}
			set
			{
				RegistryHelper.SetLocalMachineRegistryKeyValue("Software\\ElvaRia","Culture",value.ToString());
			}
		}

		//*****Exceptions Node*****
		public ArrayList Exceptions = new ArrayList();
		//*****End of Exceptions Node*****

		public CC_ElvaRia()
		{
		}
	}
}

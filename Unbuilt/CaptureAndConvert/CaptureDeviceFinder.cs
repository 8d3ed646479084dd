/*
 * Holds the state of a capture device search: arrays of device names by category, a list of found
 * CaptureDevice objects, flags for tuning files and a culture setting built from a country code.
 * The Devices getter hands out a copy of the found list once isComplete is set, and returns null
 * before that. Private helpers cut hardware IDs out of device display names, check for the
 * analogue tuning file next to the application, map a country code onto ALROTIACultureInfo and
 * reject a Windows 2000 product name read from the registry.
 */
using System;
using System.IO;
using System.Collections;
using CaptureAndConvert.Graphs;
using CaptureAndConvert.Utilities;
using Microsoft.Win32;

namespace CaptureAndConvert
{
	/// <summary>
	/// Search for all the tv tuners using devenum COM interfaces and their related details.
	/// </summary>
	public class CaptureDeviceFinder
	{
		/// <summary>
		/// Gates Devices: while false, the getter returns null instead of a partial list.
		/// </summary>
		private bool isComplete;

		private int numRegistryInstances;
		private bool foundAnalogueTuningFile;
		private bool foundDigitalTuningFile;
        private bool dvbtCaptureDeviceDetected;
        /// <summary>
        /// Null until GetCultureInfo runs, so DvrCultureInfo returns null before that.
        /// </summary>
        private ALROTIACultureInfo dvrCultureInfo;

		/// <summary>
		/// Found CaptureDevice objects; Devices copies them into a typed array, so callers can't
		/// change this list through the result.
		/// </summary>
		private ArrayList devices;

		// all devices that exist in system
		private string [] videoDevices;
        private string[] audioDevices;
		private string [] crossbars;
		private string [] tvTunerDevices;
		private string [] tvAudioDevices;
		private string [] encoderDevices;
        private string[] bdaReceiveDevices;
        private string[] bdaSourceDevices;

        public ALROTIACultureInfo DvrCultureInfo
        {
            get { return dvrCultureInfo; }
        }

		/// <summary>
		/// Gets a value indicating whether the completed listing of tv tuners is available.
		/// </summary>
		public bool IsComplete
		{
			get { return this.isComplete; }
		}

		/// <summary>
		/// Gets the collection of available tv tuner arrays.
		/// Call this function when IsComplete is true so all system devices have been iterated.
		/// </summary>
		public CaptureDevice [] Devices
		{
			get
			{
				if (!isComplete)
					return null;

				// A new array on each call is a snapshot: devices added later don't show up in an
				// array already handed out.
				CaptureDevice [] tmp = new CaptureDevice[devices.Count];
				devices.CopyTo(tmp);

				return tmp;
			}
		}
		
		public CaptureDeviceFinder ()
		{
			// Initialise class members
			this.numRegistryInstances = 0;
			this.foundAnalogueTuningFile = false;
			this.foundDigitalTuningFile = false;
            this.dvbtCaptureDeviceDetected = false;
            this.dvrCultureInfo = null;

			this.devices = new ArrayList();

			this.videoDevices = null;
			this.audioDevices = null;
			this.crossbars = null;
			this.tvTunerDevices = null;
			this.tvAudioDevices = null;
            this.encoderDevices = null;
            this.bdaReceiveDevices = null;
            this.bdaSourceDevices = null;
		}				

		/// <summary>
		/// format: "&amp;#8254;&amp;frequency_map&amp;video_tuner&amp;pack&amp;{65E8773D-8F56-11D0-A3B9-00A0C9223196}&amp;{C1ADFCB1-25A7-459e-9832-B39E0BD32A5E}"
		/// "\\?\PCI#PACK&amp;Adds0&amp;et#7&amp;3b0113e5&amp;0&amp;Ccfg_14101007#{ab3b03f6-d84a-4225-ad07-8e73cf25af3f}"  DVB-T
		/// "\\?\PCI#PACK&amp;Adds0&amp;et#7&amp;3b0113e5&amp;0&amp;Ccfg_14101007#{71985f4a-1ca1-11d3-9cc8-00c04f7971e0}
		/// </summary>
		private string GetPCIHardwareDeviceID(string devDisplayName)
		{
			// Keeps everything before the first '{': for "A#B#{C}" the result is "A#B#", and a
			// name with no '{' comes back whole. A null name throws NullReferenceException.
			char[] symbol = "{".ToCharArray();
			return devDisplayName.Split(symbol)[0];
		}

		/// <summary>
		/// Get the Hardware Device ID from stream from device dsiplay name.
		/// e.g. string pauraDevDisplayName = "@device:pnp:\\\\?\\PCI#VEN_10DE&amp;DEV_D286&amp;SUBSYS_00861462&amp;REV_A1#10&amp;188532ab&amp;0&amp;98#{33d9a761-90c8-11d0-bd43-00a0c911ce86}\\Tuner5.Tuner Device Class DMO.Tuner Device Class DMO";
		/// string strDevHardDeviceId = pauraDevDisplayName.Split(new char[]{'#'})[2].Split(new char[]{'&amp;'})[1]; => 10
		/// </summary>
		private string GetStreamHardwareDeviceID(string devDisplayName)
		{
			// Takes the third '#'-separated piece, then its second '&'-separated part, so
			// "a#b#c&d&e" gives "d". A name with fewer than three '#' pieces, or a third piece
			// with fewer than two '&' parts, throws IndexOutOfRangeException.
			return devDisplayName.Split(new char[]{'#'})[2].Split(new char[]{'&'})[1];
		}			

		private void ValidateAnalogueTuningFiles()
		{         
            // The flag is only set here, never cleared, so a file found once stays counted even if
            // it is later removed.
            if (File.Exists(AppDomain.CurrentDomain.BaseDirectory + Constants.XML_ANLG_INFO_FILE))
			{
				this.foundAnalogueTuningFile = true;
			}
		}

        private void GetCultureInfo(short countryCode)
        {
            dvrCultureInfo = new ALROTIACultureInfo();

            short theCode;
            string theCountryName;

            switch (countryCode)
            {
                case 61:
                    theCode = 61;
                    theCountryName = Constants.AUS_COUNTRY_NAME;
                    break;
                case 44:
                    theCode = 44;
                    theCountryName = Constants.GBR_COUNTRY_NAME;
                    break;
                case 64:
                    theCode = 64;
                    theCountryName = Constants.NZL_COUNTRY_NAME;
                    break;
                // Any code other than 61, 44 or 64 falls back to 61 and the AUS name, and the
                // fallback is logged.
                default:
                    theCode = 61;
                    theCountryName = Constants.AUS_COUNTRY_NAME;

                    Logger.Log(string.Format("User selected a country that is not supported by ElvaRia DVR, set country code default value {0}. DVBT is not supported!!", theCode));
                    break;
            }

            Logger.Log(string.Format("\r\n\r\nCountry Code is set to {0} [{1}]", theCode, theCountryName));

            dvrCultureInfo.CountryCode = Convert.ToInt32(theCode);
            dvrCultureInfo.CountryFriendlyName = theCountryName;

            // Both support flags are set to true for every code, the default case included.
            dvrCultureInfo.IsAnalogueTVSupported = true;
            dvrCultureInfo.IsDvbtTVSupported = true;
        }

        private void CheckOSPlatform()
        {
            RegistryKey machineConfigKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\MICROSOFT\Windows NT\CurrentVersion");
            String productName = machineConfigKey.GetValue("ProductName") as String;

            if (productName == null)
            {
                DirectShowUtils.HandleRecorderException(unchecked((int)0x80004005), "ElvaRia Digital Video Recorder could not detect your Operating System product name.");
            }
            else
            {
                // IndexOf must be above zero, so "Windows" has to follow other text. "Microsoft
                // Windows 2000" matches "Windows" at 10 and also contains "2000", but a name
                // starting with "Windows" does not match.
                if ((productName.IndexOf("Windows") > 0) && productName.IndexOf("2000") > 0)
                {
                    DirectShowUtils.HandleRecorderException(unchecked((int)0x80004005), "ElvaRia Digital Video Recorder that your PC is running a Microsoft Windows 2000 operating system. \r\nThis PC does not meet the system requirements to run the ElvaRia Digital Video Recorder. Please contact your IT Manager to resolve the issue.");
                }
            }
            
            if (machineConfigKey != null)
            {
                machineConfigKey.Close();
            }
        }
	}
}

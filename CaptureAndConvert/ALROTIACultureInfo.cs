/*
 * Holds one country's broadcast settings: its code and name, which broadcast standards it
 * supports, its analogue and DVB-T tuning values, its channel scan timeouts and an optional .NET
 * culture. Only the code, the name, the support flags and the culture can be changed after
 * construction; the tuning values and timeouts keep the defaults the constructors give them.
 * SetCulture is a separate static lookup from a country code to a new CultureInfo. The country
 * tests pass the stored code to the shared DirectShowUtils instance, so they follow any later
 * change to CountryCode.
 */
using System.Collections.Generic;

using System.Globalization;

namespace CaptureAndConvert
{
	public class ALROTIACultureInfo
	{
		/// <summary>
		/// Settable through CountryCode; each IsCountryCode_* method reads its current value.
		/// </summary>
		private int countryCode;
		private string countryFriendlyName;
		
		private bool supportAnalogueTV;
		private bool supportDABT;
		private bool supportDVBS;
		private bool supportDVBT;
		private bool supportDVBT2;

		/// <summary>
		/// Within this class, these tuning and timeout fields are written only by the constructors,
		/// and their properties have no setters.
		/// </summary>
		private int analogueTVStd;
		private int analogueTVTuningSpace;
		
		private int totalDVBTFrequencies;
		private int dvbtFreqOffset;
		private int dvbtBandwidth;
		/// <summary>
		/// The getter returns this same list instance, so callers who add frequencies to it change
		/// this object's state.
		/// </summary>
		private List<int> dvbtFreqList;
		private SubtitleEncodingType dvbtSubtitleFormat;
		
		private int dvbtChannelScanTimeout;
		private int dvbsChannelScanTimeout;
		
		/// <summary>
		/// Starts null in both constructors and is filled only through the DotNetCultureInfo
		/// setter; SetCulture does not store its result here.
		/// </summary>
		private System.Globalization.CultureInfo ci;
		
		public int AnalogueTVFormat
		{ 
			get { return analogueTVStd; }
		}

		public int AnalogueTVTuningSpace
		{
			get { return analogueTVTuningSpace; }
		}
		
		public int TotalDVBTFrequencies
		{
			get { return totalDVBTFrequencies; }	
		}

		public int DVBTFrequencyOffset
		{
			get { return dvbtFreqOffset; }
		}
		
		public int DVBTBandwidth
		{
			get { return dvbtBandwidth; }
		}
		
		public List<int> DVBTFrequencyList
		{
			get { return dvbtFreqList; }
		}
		
		public SubtitleEncodingType SubtitleFormat
		{
			get {return dvbtSubtitleFormat; }
		}
		
		public int DVBTChannelScanTimeout
		{
			get {return dvbtChannelScanTimeout; }
		}
		
		public int DVBSChannelScanTimeout
		{
			get {return dvbsChannelScanTimeout; }
		}
		
		public int CountryCode
		{
			get {return countryCode;}
			set {countryCode = value;}
		}
		
		public string CountryFriendlyName
		{
			get { return countryFriendlyName; }
			set { countryFriendlyName = value; }
		}
		
		public bool SupportAnalogueTV
		{
			get { return supportAnalogueTV; }
			set { supportAnalogueTV = value; }
		}

		public bool SupportDABT
		{
			get { return supportDABT; }
			set { supportDABT = value; }
		}
		
		public bool SupportDVBS
		{
			get { return supportDVBS; }
			set { supportDVBS = value; }
		}

		public bool SupportDVBT
		{
			get { return supportDVBT; }
			set { supportDVBT = value; }
		}

		public bool SupportDVBT2
		{
			get { return supportDVBT2; }
			set { supportDVBT2 = value; }
		}
		
		public CultureInfo DotNetCultureInfo
		{
			get { return ci; }
			set { ci = value; }
		}
		
		/// <summary>
		/// Static, so it reads and writes no instance state. Each call builds a new CultureInfo
		/// with user overrides enabled. Codes with no case fall to the default branch, so an
		/// unknown code such as 1 gives the same culture as 61.
		/// </summary>
		public static CultureInfo SetCulture(int countryCode)
        {
        	CultureInfo ci;
            switch(countryCode)
            {
            case 27:
            	ci = new CultureInfo(Constants.ZAF_CULTURE, true);
                break;
            case 61:
            	ci = new CultureInfo(Constants.AUS_CULTURE, true);
                break;
            case 64:
            	ci = new CultureInfo(Constants.NZL_CULTURE, true);
                break;
            case 44:
            	ci = new CultureInfo(Constants.GBR_CULTURE, true);
            	break;	
            default:
            	ci = new CultureInfo(Constants.AUS_CULTURE, true);
            	break;
            }
            
            return ci;
        }


		/// <summary>
		/// DAB-T and DVB-T2 support always start false here, whatever the other flags are.
		/// </summary>
		public ALROTIACultureInfo(int countryCode, string countryFriendlyName, bool isAnalogueTVSupported, 
			bool isDvbtTVSupported, bool isDVBSSupported)
		{
			this.countryCode = countryCode;
			this.countryFriendlyName = countryFriendlyName;
			
			supportAnalogueTV = isAnalogueTVSupported;
			supportDABT = false;
			supportDVBS = isDVBSSupported;
			supportDVBT = isDvbtTVSupported;
			supportDVBT2 = false;

			analogueTVStd = 0;
			analogueTVTuningSpace = 0;
			
			totalDVBTFrequencies = 0;
			dvbtFreqOffset = 0;
			// Bandwidth starts at -1, not 0, unlike the other numeric fields.
			dvbtBandwidth = -1;
			dvbtFreqList = new List<int>();
			dvbtSubtitleFormat = SubtitleEncodingType.none;
			
			dvbtChannelScanTimeout = 0;
			dvbsChannelScanTimeout = 0;
			
			ci = null;
		}
		
		/// <summary>
		/// Every support flag starts false and the name starts null, so callers must set them
		/// through the properties.
		/// </summary>
		public ALROTIACultureInfo(int countryCode)
		{
			this.countryCode = countryCode;
			this.countryFriendlyName = null;
			
			supportAnalogueTV = false;
			supportDABT = false;
			supportDVBS = false;
			supportDVBT = false;
			supportDVBT2 = false;

			analogueTVStd = 0;
			analogueTVTuningSpace = 0;
			
			totalDVBTFrequencies = 0;
			dvbtFreqOffset = 0;
			dvbtBandwidth = -1;
			dvbtFreqList = new List<int>();
			dvbtSubtitleFormat = SubtitleEncodingType.none;
			
			dvbtChannelScanTimeout = 0;
			dvbsChannelScanTimeout = 0;
			
			ci = null;
		}
		
		#region override
		/// <summary>
		/// The first line is a fixed header. A null name prints as "Country name: " with nothing
		/// after it, because concatenating null yields the prefix alone. The tuning values,
		/// timeouts and culture are not printed.
		/// </summary>
		public override string ToString()
		{
			return string.Format(	"{0}\r\n" +
									"{1}\r\n" +
									"{2}\r\n" +
									"{3}\r\n" +
									"{4}\r\n" +
									"{5}\r\n" +
									"{6}\r\n" +
									"{7}",
									
									"Culture Info: ",
									"Country code: " + countryCode,
									"Country name: " + countryFriendlyName,
									"Support Analogue TV: " + supportAnalogueTV,
									"Support DVB-S: " + supportDVBS,
									"Support DVB-T: " + supportDVBT,
									"Support DVB-T2: " + supportDVBT2,
									"Support DABT: " + supportDABT);
		}
		#endregion
		
		#region method
		/// <summary>
		/// MemberwiseClone makes a shallow copy, so the copy and the original share the same
		/// frequency list and CultureInfo; a frequency added to one shows up in the other.
		/// </summary>
		public ALROTIACultureInfo Copy()
		{
			return this.MemberwiseClone() as ALROTIACultureInfo;
		}
		
		public bool IsCountryCode_AU()
		{
			return CaptureAndConvert.Utilities.DirectShowUtils.Instance().IsCountryCode_AUS(countryCode);
		}
		
		public bool IsCountryCode_UK()
		{
			return CaptureAndConvert.Utilities.DirectShowUtils.Instance().IsCountryCode_GBR(countryCode);
		}
		
		public bool IsCountryCode_NZ()
		{
			return CaptureAndConvert.Utilities.DirectShowUtils.Instance().IsCountryCode_NZL(countryCode);
		}
		
		public bool IsCountryCode_ZA()
		{
			return CaptureAndConvert.Utilities.DirectShowUtils.Instance().IsCountryCode_ZAF(countryCode);
		}
		#endregion
	}
}

/*
 * Per-country TV settings: geo id, country code, display name and flags for analogue and DVB-T
 * support, each a read-write property over a private field. CaptureDevice holds one of these by
 * reference and writes its support flags back into it.
 */
using System.Drawing.Text;

namespace CaptureAndConvert
{
    public class ALROTIACultureInfo
    {
        /// <summary>
        /// Neither constructor sets this, so it stays 0 until it is assigned here.
        /// </summary>
        public int Geoid
        {
            get { return geoid; }
            set { geoid = value; }
        }
        
        public int CountryCode
        {
            get { return countryCode; }
            set { countryCode = value; }
        }

        public string CountryFriendlyName
        {
            get { return countryFriendlyName;  }
            set { countryFriendlyName = value; }
        }
        
        /// <summary>
        /// CaptureDevice constructors that receive an instance set this to false on that shared
        /// object.
        /// </summary>
        public bool IsAnalogueTVSupported
        {
            get { return isAnalogueTVSupported; }
            set { isAnalogueTVSupported = value; }
        }

        public bool IsDvbtTVSupported
        {
            get { return isDvbtTVSupported; }
            set { isDvbtTVSupported = value; }
        }
        
        public ALROTIACultureInfo(int countryCode, string countryFriendlyName, 
            bool isAnalogueTVSupported, bool isDvbtTVSupported)
        {
            this.countryCode = countryCode;
            this.countryFriendlyName = countryFriendlyName;            
            this.isAnalogueTVSupported = isAnalogueTVSupported;
            this.isDvbtTVSupported = isDvbtTVSupported;
        }

        /// <summary>
        /// The country name is null after this constructor, so code that reads CountryFriendlyName
        /// must allow for null.
        /// </summary>
        public ALROTIACultureInfo()
        {
            this.countryCode = 0;
            this.countryFriendlyName = null;
            this.isAnalogueTVSupported = false;
            this.isDvbtTVSupported = false;
        }

        private int geoid;
        private int countryCode;
        private string countryFriendlyName;

        private bool isAnalogueTVSupported;
        private bool isDvbtTVSupported;
    }
}

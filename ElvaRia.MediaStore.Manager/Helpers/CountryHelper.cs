/*
 * Maps three English locale tags to two-letter country codes, and rewrites ".com.au" addresses to
 * the matching New Zealand or United Kingdom domain.
 */
using ElvaRia.MediaStore.Manager.Enums;

namespace ElvaRia.MediaStore.Manager.Helpers {
    public static class CountryHelper {
        public static string LanguageToAlpha2( string language ) {
            // Any other tag, including null, returns an empty string.
            string result = string.Empty;
            if ( language == "en-AU" ) {
                result = Alpha2CountryCode.Australia;
            } else if ( language == "en-NZ" ) {
                result = Alpha2CountryCode.NewZealand;
            } else if ( language == "en-GB" ) {
                result = Alpha2CountryCode.UnitedKingdom;
            }
            return result;
        }

        public static string ConvertCountryDomain( string originalAddress, string alpha2CountryCode ) {
            // Other codes, including Australia, leave the address unchanged. With NewZealand,
            // "shop.com.au/x" becomes "shop.co.nz/x", and every ".com.au" in the address is
            // replaced.
            string result = originalAddress;
            if ( alpha2CountryCode == Alpha2CountryCode.NewZealand ) {
                result = originalAddress.Replace( ".com.au", ".co.nz" );
            } else if ( alpha2CountryCode == Alpha2CountryCode.UnitedKingdom ) {
                result = originalAddress.Replace( ".com.au", ".co.uk" );
            }
            return result;
        }
    }
}

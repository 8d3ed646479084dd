// Filter checks the library program (014 MellaLix) runs at start-up and before playing MP4 content.
using System;
using System.Linq;

namespace CaptureAndConvert.Utilities
{
    public partial class DirectShowUtils
    {
        /// <summary>
        /// Checks that a DirectShow MP3 encoder filter is registered (014 LibraryMain.CheckDvrComponents, older
        /// Windows only). Throws the missing-component exception when none is.
        /// </summary>
        public static void CheckMP3EncoderFilter()
        {
            if (!HasDirectShowFilter("MPEG Layer-3", "MP3", "LAME"))
                HandleMissingComponentException(E_FAIL, "No MP3 encoder filter is registered.", "MP3 encoder filter");
        }

        /// <summary>
        /// True when a DirectShow H.264 decoder is registered (the MP4 player needs one). source names the calling
        /// program, as the other checks take it.
        /// </summary>
        public static bool CheckMP4CodecInstall(ApplicationSource source)
        {
            appSrc = source;
            return HasDirectShowFilter("H.264", "H264", "AVC", "ffdshow", "LAV Video", "Microsoft DTV-DVD Video Decoder");
        }

        private static bool HasDirectShowFilter(params string[] nameParts)
        {
            try
            {
                return DirectShowLib.DsDevice.GetDevicesOfCat(DirectShowLib.FilterCategory.LegacyAmFilterCategory)
                    .Any(d => d.Name != null && nameParts.Any(p => d.Name.IndexOf(p, StringComparison.OrdinalIgnoreCase) >= 0));
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}

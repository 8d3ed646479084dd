/*
 * Configures a Windows Media profile in one of two ways. ConfigWMProfile loads an existing profile
 * file: after Init it checks that the path is set and the file exists, then validates the profile.
 * ConfigWMProfile2 builds the profile in code, creating the audio stream before the video stream.
 * When the debug registry value is "1", it saves the result, falling back to a temp-folder file
 * named for the SD or HD profile in use.
 */
using System;
using System.IO;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// A class to edit the WMV profile used for batch conversions
    /// </summary>
    public class WMProfileCVLibrary : WindowsMediaProfile
    {
        public WMProfileCVLibrary(WMVProfiles wmProfile, VideoStandard videoStandard, VideoProperty srcVideoProperty)
            :
            base(wmProfile, videoStandard, srcVideoProperty)
        {
        }

        public WMProfileCVLibrary(string pWMProfileFullPath, VideoStandard videoStandard, VideoProperty srcVideoProperty)
            :
            base(pWMProfileFullPath, videoStandard, srcVideoProperty)
        {
        }

        public WMProfileCVLibrary()
        {
        }

        /// <summary>
        /// Init runs first, and the null check precedes File.Exists, so a missing path is reported
        /// as a null reference rather than as a file not found.
        /// </summary>
        public override void ConfigWMProfile()
        {
            LnLog("ConfigWMProfile...");

            Init();

            if (this.pWMProfileFullPath == null)
                this.HandleWMException(unchecked((int)0x80004005), 
                    "WM profile file has a null reference!");

            if (!File.Exists(pWMProfileFullPath))
                this.HandleWMException(unchecked((int)0x80004005), 
                    string.Format("Could not locate the WM profile: {0}", this.pWMProfileFullPath));

            Log(string.Format("Loading WM profile: {0}", this.pWMProfileFullPath));
            IsValidWMVProfile();
            Log("Current profile is valid.");

            LogLn("ConfigWMProfile done.");
        }

        /// <summary>
        /// Builds the audio stream before the video stream, then saves the profile only in debug
        /// mode.
        /// </summary>
        public override void ConfigWMProfile2()
        {
            LnLog("ConfigWMProfile2...");

            Init();

            #region Audio - translate the bitrate request
            CreateAudioStream();
            #endregion // Audio

            #region Video - from translated request to config props 
            CreateVideoStream();
            #endregion // Video

            string debugMode = RegistryEditor.Instance().ReadCVLibraryRegistry(Constants.REG_DEBUG);
            // Compares against the exact string "1", so any other value, or a missing registry
            // value, skips saving.
            if (debugMode != null && debugMode.Equals("1"))
            {
                Log("Debug is set to true. Save WM profile...");
                if (pWMProfileFullPath == null)
                {
                    // Only the two listed profiles get a default file name; for any other profile
                    // the path stays null when SaveWMProfile runs.
                    switch (profileInUse)
                    {
                        case WMVProfiles.CVSD_2pass:
                            // The temp folder path and the file name are joined by plain
                            // concatenation.
                            pWMProfileFullPath = DirectShowUtils.Instance().CheckAndCreateCVTempFolder() + "sd.prx";
                            break;
                        case WMVProfiles.CVHD:
                            pWMProfileFullPath = DirectShowUtils.Instance().CheckAndCreateCVTempFolder() + "hd.prx";
                            break;
                    }
                }
                SaveWMProfile();
            }

            LogLn("ConfigWMProfile2 done.");
        }        
    }
}

/*
 * Configures the Windows Media profile for the SD Express case. ConfigWMProfile loads and
 * validates an existing profile file after checking that its path is set and the file exists.
 * ConfigWMProfile2 creates the audio and then the video stream, and in debug mode saves the
 * profile. If no path was given, it saves under a fixed SD Express file name in the temp folder.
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
    public class WMProfileCVLibrarySDExpress : WindowsMediaProfile
    {
        public WMProfileCVLibrarySDExpress(string pWMProfileFullPath, VideoStandard videoStandard, VideoProperty srcVideoProperty)
            : 
            base(pWMProfileFullPath, videoStandard, srcVideoProperty)
        {
        }

        public WMProfileCVLibrarySDExpress()
        {
        }
        
        /// <summary>
        /// Init runs first, the null path check runs before the existence check, and
        /// IsValidWMVProfile is reached only after both checks.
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
        /// Audio is created before video, and the profile is written only when the debug registry
        /// value is exactly "1".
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
            if (debugMode != null && debugMode.Equals("1"))
            {
                Log("Debug is set to true. Save WM profile...");
                // A caller-supplied path is kept; only a null path is replaced with the
                // temp-folder default.
                if (pWMProfileFullPath == null)
                    pWMProfileFullPath = DirectShowUtils.Instance().CheckAndCreateCVTempFolder() + "sd-express.prx";
                SaveWMProfile();
            }

            LogLn("ConfigWMProfile2 done.");
        }
    }
}

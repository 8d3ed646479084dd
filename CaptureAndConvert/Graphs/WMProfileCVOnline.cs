/*
 * Builds the online Windows Media profile through ConfigWMProfile2: after Init, it creates the
 * audio and then the video stream. When the debug registry value is exactly "1", it saves the
 * profile, using a temp-folder default name if no path was given. ConfigWMProfile is not
 * overridden here.
 */
using System;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// A class to edit the WMV profile used for batch conversions
    /// </summary>
    public class WMProfileCVOnline : WindowsMediaProfile
    {
        public WMProfileCVOnline(string pWMProfileFullPath, VideoStandard videoStandard, VideoProperty srcVideoProperty)
            :
            base(pWMProfileFullPath, videoStandard, srcVideoProperty)
        {
        }

        public WMProfileCVOnline()
        {
        }

        /// <summary>
        /// Audio comes before video, and saving happens only in debug mode, with a caller-supplied
        /// path taking priority over the default name.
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
                if(pWMProfileFullPath == null)
                    pWMProfileFullPath = DirectShowUtils.Instance().CheckAndCreateCVTempFolder() + "home.prx";
                SaveWMProfile();
            }

            LogLn("ConfigWMProfile2 done.");
        }
    }
}

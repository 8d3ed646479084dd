/*
 * Builds the screen-cast Windows Media profile in ConfigWMProfile: after Init it creates the audio
 * and then the video stream. When the debug registry value is exactly "1", it saves the profile to
 * the given path or to a temp-folder default. ConfigWMProfile2 is overridden with an empty body,
 * so calling it does nothing.
 */
using System;
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// A class to edit the WMV profile used for batch conversions
    /// </summary>
    public class WMProfileWMScreenCast : WindowsMediaProfile
    {
        public WMProfileWMScreenCast(WMVProfiles wmProfile, VideoStandard videoStandard, VideoProperty srcVideoProperty)
            :
            base(wmProfile, videoStandard, srcVideoProperty)
        {
        }

        public WMProfileWMScreenCast(string pWMProfileFullPath, VideoStandard videoStandard, VideoProperty srcVideoProperty)
            :
            base(pWMProfileFullPath, videoStandard, srcVideoProperty)
        {
        }

        public WMProfileWMScreenCast()
        {
        }

        /// <summary>
        /// Builds the streams in code rather than loading a file, creating audio before video.
        /// </summary>
        public override void ConfigWMProfile()
        {
            LnLog("ConfigWMProfile...");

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
                // Only a null path is replaced; the temp folder path and file name are joined by
                // plain concatenation.
                if (pWMProfileFullPath == null)
                    pWMProfileFullPath = DirectShowUtils.Instance().CheckAndCreateCVTempFolder() + 
                        "ScreenCast.prx";
                SaveWMProfile();
            }

            LogLn("ConfigWMProfile done.");
        }

        public override void ConfigWMProfile2()
        {
        }
    }
}

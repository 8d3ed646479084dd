using System.IO;

using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// WMProfileCVLiveAnalogue is a class that holds a WM file for Analogue CV live record.
    /// </summary>
    public class WMProfileCVLiveAnalogue : WindowsMediaProfile
    {
        protected bool isWMSBufferEnabled;
        /// <summary>
        /// Used in the profile file name, so each tuner gets its own profile file.
        /// </summary>
        protected byte tunerFriendlyID;

        public WMProfileCVLiveAnalogue(WMVProfiles wmProfile,
                               VideoStandard videoStandard, VideoProperty srcVideoProperty,
                               bool isWMSBufferEnabled, byte tunerFriendlyID)
            : base(wmProfile, videoStandard, srcVideoProperty)
        {
            this.isWMSBufferEnabled = isWMSBufferEnabled;
            this.tunerFriendlyID = tunerFriendlyID;
        }
        public WMProfileCVLiveAnalogue()
        {
        }


        /// <summary>
        /// ConfigWMProfile reads a saved WMV profile and customizes the details here.
        /// </summary>
        public override void ConfigWMProfile()
        {
        }


        /// <summary>
        /// The streams are created after Init and audio before video; the profile is saved only
        /// after both exist.
        /// </summary>
        public override void ConfigWMProfile2()
        {
            LnLog("ConfigWMProfile2...");

            Init();
            CreateAudioStream();
            CreateVideoStream();

            Log("Save WM profile...");
            // A path set beforehand is kept; otherwise the default name is built from the tuner
            // ID, e.g. ID 2 gives "CVLive_Analogue2.prx" in the DVR install folder.
            if (pWMProfileFullPath == null)
            {
                pWMProfileFullPath = Path.Combine(Constants.DVRInstallFolder, "CVLive_Analogue" + tunerFriendlyID.ToString() + ".prx");
            }
            SaveWMProfile();

            LogLn("ConfigWMProfile2 done.");
        }
    }//END public class WMProfileCVLiveAnalogue : WindowsMediaProfile
}//CaptureAndConvert.Graphs

/*
 * Defines the player's Windows Media profile, whose two configuration methods are overridden with
 * empty bodies, so calling either changes nothing. Init only wraps the base Init with log lines.
 */
using DirectShowLib;
using CaptureAndConvert.Utilities;

namespace CaptureAndConvert.Graphs
{
    /// <summary>
    /// A class to edit the WMV profile used for enhanced         
    /// video playback in CaptureAndConvert.
    /// </summary>
    public class WMProfileCVPlayer : WindowsMediaProfile
    {
        public WMProfileCVPlayer(string pWMProfileFullPath, VideoStandard videoStandard, VideoProperty srcVideoProperty)
            :
            base(pWMProfileFullPath, videoStandard, srcVideoProperty)
        {
        }

        public WMProfileCVPlayer()
        {
        }

        #region Public Methods
        /// <summary>
        /// Empty, so this profile neither loads nor checks a profile file.
        /// </summary>
        public override void ConfigWMProfile()
        {
        }

        public override void ConfigWMProfile2()
        {
        }
        #endregion // Public Methods

        #region Private Methods

        /// <summary>
        /// Adds log lines around base.Init and otherwise behaves the same.
        /// </summary>
        protected override void Init()
        {
            LnLog("Init...");


            base.Init();

            LogLn("Init done.");
        }

        #endregion // Private Methods
    }
}

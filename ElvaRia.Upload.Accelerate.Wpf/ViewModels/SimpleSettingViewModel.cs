/*
 * Holds two flags for the simple settings panel: whether the panel is visible and whether the
 * video upload option is enabled.
 */
namespace ElvaRia.Upload.Accelerate.Wpf.ViewModels
{
    internal class SimpleSettingViewModel : LibraryViewModel
    {
        #region Fields

        private bool simpleSettingsVisible;
        private bool videoUploadEnabled;

        #endregion

        #region Properties

        public bool IsSimpleSettingsPanelVisible
        {
            get { return this.simpleSettingsVisible; }
            set
            {
                // Raising only on a real change means an equal value echoed back by
                // SimpleSettingViewModelController raises nothing, which ends the round trip.
                if (this.simpleSettingsVisible != value)
                {
                    this.simpleSettingsVisible = value;
                    base.OnPropertyChanged("IsSimpleSettingsPanelVisible");
                }
            }
        }
        public bool IsVideoUploadOptionEnabled
        {
            get { return this.videoUploadEnabled; }
            set
            {
                if (this.videoUploadEnabled != value)
                {
                    this.videoUploadEnabled = value;
                    base.OnPropertyChanged("IsVideoUploadOptionEnabled");
                }
            }
        }

        #endregion

        #region Constructor

        /// <summary>
        /// Both flags start true. The fields are set directly, so construction raises no
        /// notifications.
        /// </summary>
        public SimpleSettingViewModel()
        {
            this.simpleSettingsVisible = true;
            this.videoUploadEnabled = true;
        }

        #endregion
    }
}

/*
 * Holds whether hardware acceleration is in use plus a display text for it, and raises
 * PropertyChanged through LibraryViewModel when either value actually changes.
 */
using System;

namespace ElvaRia.Upload.Accelerate.Wpf.ViewModels
{
    internal class CodecInfoViewModel : LibraryViewModel
    {
        #region Fields

        private Boolean hardwareAccelerationInUse;
        private String hardwareAccelerationInUseText;

        #endregion

        #region Properties

        public Boolean HardwareAccelerationInUse
        {
            get { return this.hardwareAccelerationInUse; }
            set
            {
                if (this.hardwareAccelerationInUse != value)
                {
                    this.hardwareAccelerationInUse = value;
                    base.OnPropertyChanged("HardwareAccelerationInUse");
                }
            }
        }
        public String HardwareAccelerationInUseText
        {
            get { return this.hardwareAccelerationInUseText; }
            set
            {
                // String inequality compares contents, so assigning an equal string raises
                // nothing. Null and the empty string count as different values.
                if (this.hardwareAccelerationInUseText != value)
                {
                    this.hardwareAccelerationInUseText = value;
                    base.OnPropertyChanged("HardwareAccelerationInUseText");
                }
            }
        }

        #endregion
    }
}

/*
 * Holds a record's progress percentage, a progress text derived from it, and a message for
 * display. Setting Percentage to a new value raises its own notification and then rewrites
 * ProgressText, which raises a second notification. ProgressText can also be set directly, but the
 * next Percentage change overwrites it.
 */
using System;

namespace ElvaRia.Upload.Accelerate.Wpf.ViewModels
{
    internal class LibraryRecordProgressViewModel : LibraryViewModel
    {
        #region Fields

        /// <summary>
        /// No range check is made; any Int32 is stored and formatted.
        /// </summary>
        private Int32 percentage;
        private String progressText;
        private String message;

        #endregion

        #region Properties

        public Int32 Percentage
        {
            get { return this.percentage; }
            set
            {
                if (this.percentage != value)
                {
                    this.percentage = value;
                    base.OnPropertyChanged("Percentage");

                    // Example: going from -1 to 42 raises Percentage, then sets ProgressText to
                    // "42 %" and raises ProgressText.
                    this.UpdateProgressText(this.percentage);
                }
            }
        }
        public String ProgressText
        {
            get { return this.progressText; }
            set
            {
                if (this.progressText != value)
                {
                    this.progressText = value;
                    base.OnPropertyChanged("ProgressText");
                }
            }
        }
        public String Message
        {
            get { return this.message; }
            set
            {
                if (this.message != value)
                {
                    this.message = value;
                    base.OnPropertyChanged("Message");
                }
            }
        }

        #endregion

        #region Constructors

        public LibraryRecordProgressViewModel()
        {
            // Starting at -1 means a first assignment of 0 still counts as a change, so
            // ProgressText becomes "0 %" instead of staying null.
            this.percentage = -1;
        }

        #endregion

        #region Private Methods

        private void UpdateProgressText(Int32 progress)
        {
            this.ProgressText = String.Format("{0} %", progress);
        }

        #endregion
    }
}

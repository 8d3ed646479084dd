/*
 * Holds a message and an integer progress value for a convert-and-upload display. Each setter
 * raises PropertyChanged with its property name only when the new value differs, so assigning the
 * current value sends no notification.
 */
using System;

namespace ElvaRia.Upload.Accelerate.Wpf.ViewModels
{
    internal class LibraryFileConvertUploadViewModel : LibraryViewModel
    {
        #region Properties

        private string message;
        public string Message
        {
            get { return this.message; }
            set
            {
                if (this.message != value)
                {
                    this.message = value;
                    OnPropertyChanged("Message");
                }
            }
        }

        private int progress;
        public int Progress
        {
            get { return this.progress; }
            set
            {
                if (this.progress != value)
                {
                    this.progress = value;
                    OnPropertyChanged("Progress");
                }
            }
        }

        #endregion
    }
}

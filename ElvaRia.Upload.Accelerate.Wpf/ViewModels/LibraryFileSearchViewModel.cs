
/*
 * Keeps one bindable message string; its setter calls the inherited OnPropertyChanged with
 * "Message" only when the assigned text differs from the stored one.
 */
namespace ElvaRia.Upload.Accelerate.Wpf.ViewModels
{
    /// <summary>
    /// Status message shown during file search.
    /// </summary>
    internal class LibraryFileSearchViewModel : LibraryViewModel
    {
        #region Properties

        private string message;
        public string Message
        {
            get { return this.message; }
            set
            {
                // Equal text, including null assigned over null, skips both the store and the
                // notification.
                if (this.message != value)
                {
                    this.message = value;
                    OnPropertyChanged("Message");
                }
            }
        }

        #endregion
    }
}

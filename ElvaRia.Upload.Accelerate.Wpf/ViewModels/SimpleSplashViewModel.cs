
/*
 * Keeps the splash screen's message string; assigning a different text stores it and calls the
 * inherited OnPropertyChanged with "Message", while an equal text does nothing.
 */
namespace ElvaRia.Upload.Accelerate.Wpf.ViewModels
{
    /// <summary>
    /// Message shown on the splash screen.
    /// </summary>
    internal class SimpleSplashViewModel : LibraryViewModel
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
                    // The string passed must stay equal to the property name for bindings to
                    // react.
                    OnPropertyChanged("Message");
                }
            }
        }

        #endregion
    }
}


/*
 * Holds the caption text and an enabled flag for a library sync command. Each setter raises
 * PropertyChanged with its property name only when the value actually changes, so repeated
 * assignments of the same value stay silent.
 */
namespace ElvaRia.Upload.Accelerate.Wpf.ViewModels
{
    internal class LibrarySyncCommandViewModel : LibraryViewModel
    {
        #region Properties

        private string text;
        public string Text
        {
            get { return this.text; }
            set
            {
                if (this.text != value)
                {
                    this.text = value;
                    OnPropertyChanged("Text");
                }
            }
        }

        private bool canExecuteCommand;
        public bool CanExecuteCommand
        {
            get { return this.canExecuteCommand; }
            set
            {
                if (this.canExecuteCommand != value)
                {
                    this.canExecuteCommand = value;
                    OnPropertyChanged("CanExecuteCommand");
                }
            }
        }

        #endregion
    }
}

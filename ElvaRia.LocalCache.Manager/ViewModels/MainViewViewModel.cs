/*
 * Top-level view model that holds the error message, the notification message and the main library
 * content view model for the main window. All three start null and raise a change notification,
 * under the property's name, only when a different reference is assigned. Comparison is by
 * reference, so changing the held object raises nothing here, and bindings must rely on that
 * object's own notifications.
 */
using ElvaRia.LocalCache.Manager.Commands;
namespace ElvaRia.LocalCache.Manager.ViewModels
{
    public class MainViewViewModel :ViewModelBase
    {
        private MessageViewModel _errorMessageViewModel;
        public MessageViewModel ErrorMessageViewModel
        {
            get { return _errorMessageViewModel; }
            set
            {
                if (_errorMessageViewModel != value)
                {
                    _errorMessageViewModel = value;
                    OnPropertyChanged("ErrorMessageViewModel");
                }
            }
        }

        private MessageViewModel _notificationViewModel;
        public MessageViewModel NotificationViewModel
        {
            get { return _notificationViewModel; }
            set
            {
                if (_notificationViewModel != value)
                {
                    _notificationViewModel = value;
                    OnPropertyChanged("NotificationViewModel");
                }
            }
        }

        private LibraryContentViewModel _mainLibraryContentViewModel;
        public LibraryContentViewModel MainLibraryContentViewModel
        {
            get { return _mainLibraryContentViewModel; }
            set
            {
                if (_mainLibraryContentViewModel != value)
                {
                    _mainLibraryContentViewModel = value;
                    OnPropertyChanged("MainLibraryContentViewModel");
                }
            }
        }


    }
}

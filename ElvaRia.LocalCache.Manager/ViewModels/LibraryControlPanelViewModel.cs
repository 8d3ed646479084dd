/*
 * Backs the download control panel with a select-all label, the root category node, start and stop
 * button view models, a content summary text, and Visibility values for the start button, the stop
 * button and the summary-with-stop group. There is no constructor, so every Visibility starts at
 * Visibility.Visible, the enum's zero value. The strings and references start null until other
 * code assigns them. Setters notify only on an actual change, and strings compare by content, so
 * assigning equal text raises nothing.
 */
using System.Windows;
using ElvaRia.LocalCache.Manager.Commands;
using ElvaRia.LocalCache.Manager.Models;
using ElvaRia.LocalCache.Manager.Properties;


namespace ElvaRia.LocalCache.Manager.ViewModels
{
    public class LibraryControlPanelViewModel : ViewModelBase
    {
        #region Properties

        private string _selectAllText;
        public string SelectAllText
        {
            get { return _selectAllText; }
            set
            {
                if (_selectAllText != value)
                {
                    _selectAllText = value;
                    // The notified name must stay identical to the property name, since the
                    // compiler does not check the string.
                    OnPropertyChanged("SelectAllText");
                }
            }
        }

        private LibraryCategoryNodeViewModel _rootCategoryNodeViewModel;
        /// <summary>
        /// Holds a reference to the node, so changes inside the node show through without any
        /// notification from this property.
        /// </summary>
        public LibraryCategoryNodeViewModel RootCategoryNodeViewModel
        {
            get { return _rootCategoryNodeViewModel; }
            set
            {
                if (_rootCategoryNodeViewModel != value)
                {
                    _rootCategoryNodeViewModel = value;
                    OnPropertyChanged("RootCategoryNodeViewModel");
                }
            }
        }

        private ButtonViewModel _startCommandViewModel;
        public ButtonViewModel StartCommandViewModel
        {
            get { return _startCommandViewModel; }
            set
            {
                if (_startCommandViewModel != value)
                {
                    _startCommandViewModel = value;
                    OnPropertyChanged("StartCommandViewModel");
                }
            }
        }

        private Visibility _startCommandViewModelVisibility;
        /// <summary>
        /// With no constructor this starts as Visible, so start and stop controls both begin shown
        /// until something sets one of them to Collapsed or Hidden.
        /// </summary>
        public Visibility StartCommandViewModelVisibility
        {
            get { return _startCommandViewModelVisibility; }
            set
            {
                if (_startCommandViewModelVisibility != value)
                {
                    _startCommandViewModelVisibility = value;
                    OnPropertyChanged("StartCommandViewModelVisibility");
                }
            }
        }

        private Visibility _summaryMessageAndStopCommandVisibility;
        /// <summary>
        /// A separate value from StopCommandViewModelVisibility; setting one leaves the other as it
        /// was.
        /// </summary>
        public Visibility SummaryMessageAndStopCommandVisibility
        {
            get { return _summaryMessageAndStopCommandVisibility; }
            set
            {
                if (_summaryMessageAndStopCommandVisibility != value)
                {
                    _summaryMessageAndStopCommandVisibility = value;
                    OnPropertyChanged("SummaryMessageAndStopCommandVisibility");                   
                }
            }
        }

        private ButtonViewModel _stopCommandViewModel;
        public ButtonViewModel StopCommandViewModel
        {
            get { return _stopCommandViewModel; }
            set
            {
                if (_stopCommandViewModel != value)
                {
                    _stopCommandViewModel = value;
                    OnPropertyChanged("StopCommandViewModel");
                }
            }

        }

        private Visibility _stopCommandViewModelVisibility;
        public Visibility StopCommandViewModelVisibility
        {
            get { return _stopCommandViewModelVisibility; }
            set
            {
                if (_stopCommandViewModelVisibility!=value)
                {
                    _stopCommandViewModelVisibility = value;
                    OnPropertyChanged("StopCommandViewModelVisibility");
                }
            }
        }

        private string _contentSummaryMessage;
        /// <summary>
        /// A null value and an empty string count as different here, so switching between them
        /// raises a notification.
        /// </summary>
        public string ContentSummaryMessage
        {
            get { return _contentSummaryMessage; }
            set
            {
                if (_contentSummaryMessage!=value)
                {
                    _contentSummaryMessage = value;
                    OnPropertyChanged("ContentSummaryMessage");                   
                }
            }
        }   
        #endregion
    }
}

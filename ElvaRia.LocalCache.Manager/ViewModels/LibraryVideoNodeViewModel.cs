/*
 * Holds the display state of one video leaf in the library tree: download progress, status and
 * error text, the job state, and which of the progress, retry, download and cancel controls show.
 * Every property declared here except ParentController raises PropertyChanged under its own name,
 * and only when the new value differs from the stored one, so bindings update once per real
 * change. Download and cancel requests are not carried out here; they are forwarded by video Id to
 * the controller held in ParentController. The sorting tag places videos after sub-categories in a
 * category's sorted view.
 */
using System.Windows;
using ElvaRia.LocalCache.Manager.Commands;
using ElvaRia.LocalCache.Manager.Models;
using ElvaRia.LocalCache.Manager.ViewModelControllers;
using ElvaRia.Upload.Forms;
namespace ElvaRia.LocalCache.Manager.ViewModels
{
    /// <summary>
    /// Leaf node for one video. It holds download progress, messages and the visibility of its
    /// retry, download and cancel controls.
    /// </summary>
    public class LibraryVideoNodeViewModel : LibraryTreeNodeViewModel
    {
        /// <summary>
        /// Starts with progress shown and the retry, download and cancel controls collapsed.
        /// </summary>
        public LibraryVideoNodeViewModel()
        {
            // The backing fields are set directly rather than through the properties, so
            // construction raises no PropertyChanged.
            _progressVisibility = Visibility.Visible;
            _retryVisibility = Visibility.Collapsed;
            _downloadIconVisibility = Visibility.Collapsed;
            _cancelIconVisibility = Visibility.Collapsed;
        }

        #region propeties
        private string _message;
        public string Message
        {
            get { return _message; }
            set
            {
                // Strings compare by value here, so assigning an equal string raises no
                // notification, while null and an empty string count as different values.
                if (_message != value)
                {
                    _message = value;
                    OnPropertyChanged("Message");
                }
            }
        }

        private string _errorMessage;
        public string ErrorMessage
        {
            get { return _errorMessage; }
            set
            {
                if (_errorMessage != value)
                {
                    _errorMessage = value;
                    OnPropertyChanged("ErrorMessage");
                }
            }
        }

        private double _progress;
        public double Progress
        {
            get { return _progress; }
            set
            {
                // NaN never equals itself, so assigning NaN raises PropertyChanged every time,
                // even when Progress already holds NaN.
                if (_progress != value)
                {
                    _progress = value;
                    OnPropertyChanged("Progress");
                }
            }
        }

        private Visibility _progressVisibility;
        public Visibility ProgressVisibility
        {
            get { return _progressVisibility; }
            set
            {
                if (_progressVisibility!=value)
                {
                    _progressVisibility = value;
                    OnPropertyChanged("ProgressVisibility");
                }
            }
        }

        private Visibility _retryVisibility;
        public Visibility RetryVisibility
        {
            get { return _retryVisibility; }
            set
            {
                if (_retryVisibility != value)
                {
                    _retryVisibility = value;
                    OnPropertyChanged("RetryVisibility");
                }
            }
        }

        private Visibility _downloadIconVisibility;
        public Visibility DownloadIconVisibility
        {
            get { return _downloadIconVisibility; }
            set
            {
                if (_downloadIconVisibility != value)
                {
                    _downloadIconVisibility = value;
                    OnPropertyChanged("DownloadIconVisibility");
                }
            }
        }

        private Visibility _cancelIconVisibility;
        public Visibility CancelIconVisibility
        {
            get { return _cancelIconVisibility; }
            set
            {
                if (_cancelIconVisibility != value)
                {
                    _cancelIconVisibility = value;
                    OnPropertyChanged("CancelIconVisibility");
                }
            }
        }

        private JobState _currentState;
        public JobState CurrentState
        {
            get { return _currentState; }
            set
            {
                // Assigning the state the node is already in is ignored, so listeners see a
                // notification only on a real state transition.
                if (_currentState != value)
                {
                    _currentState = value;
                    OnPropertyChanged("CurrentState");
                }
            }
        }

        /// <summary>
        /// Raises no PropertyChanged. It must be set before StartDownload or CancelDownload is
        /// called, because both dereference it.
        /// </summary>
        private LibraryVideoNodeViewModelController _parentController;
        public LibraryVideoNodeViewModelController ParentController
        {
            get { return _parentController; }
            set 
            {
                if (_parentController != value)
                {
                    _parentController = value;
                }
            }
        }

        #endregion
        #region view event handlers
        /// <summary>
        /// Example: Title "Intro" and Id 5 give "2_Intro_5". The "2_" prefix sorts videos after the
        /// "1_" category tags.
        /// </summary>
        public override string GetSortingTag()
        {
            // Null base data falls back to id 0 and a null title to an empty one, so a node with
            // neither yields the tag "2__0".
            var id = LibraryTreeNodeBaseData == null ? 0 : this.LibraryTreeNodeBaseData.Id;
            var title = Title == null ? string.Empty : Title.Trim();
            // The id after the title keeps two videos with the same title apart, so their tags
            // stay distinct in the sorted view.
            return string.Format("{0}{1}_{2}", "2_", title, id);
        }

        /// <summary>
        /// LibraryTreeNodeBaseData must be a LibraryVideo, or the cast throws. The retry flag is
        /// passed unchanged to AddToDownloadQueue.
        /// </summary>
        public void StartDownload(bool retry)
        {
            var libraryVideo = (LibraryVideo)this.LibraryTreeNodeBaseData;
            // The Id comes from the underlying LibraryVideo model, not from this view model, and
            // travels with the retry flag to the parent controller, which decides how the download
            // is queued.
            this._parentController.AddToDownloadQueue(libraryVideo.Id, retry);
         }

        /// <summary>
        /// Same precondition as StartDownload. The job is cancelled by video Id.
        /// </summary>
        public void CancelDownload()
        {
            var libraryVideo = (LibraryVideo)this.LibraryTreeNodeBaseData;
            // The job is looked up by the same video Id that StartDownload passes when queueing,
            // so both calls refer to one download.
            this._parentController.CancelDownloadJob(libraryVideo.Id);
        }
        #endregion
    }
    
}

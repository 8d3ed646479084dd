using System.Windows;
using ElvaRia.LocalCache.Manager.Models;

namespace ElvaRia.LocalCache.Manager.ViewModels
{
    /// <summary>
    /// A node of the library tree view (category or video) with its check box state.
    /// </summary>
    public abstract class LibraryTreeNodeViewModel : ViewModelBase
    {
        protected LibraryTreeNodeViewModel()
        {
            _isSelectOptionEnabled = true;
        }

        /// <summary>The tag the tree sorts by.</summary>
        public abstract string GetSortingTag();

        private LibraryBaseData _libraryTreeNodeBaseData;
        public LibraryBaseData LibraryTreeNodeBaseData
        {
            get { return _libraryTreeNodeBaseData; }
            set { if (_libraryTreeNodeBaseData != value) { _libraryTreeNodeBaseData = value; OnPropertyChanged("LibraryTreeNodeBaseData"); } }
        }

        private string _title;
        public string Title
        {
            get { return _title; }
            set { if (_title != value) { _title = value; OnPropertyChanged("Title"); } }
        }

        private string _sortingTag;
        public string SortingTag
        {
            get { return _sortingTag; }
            set { if (_sortingTag != value) { _sortingTag = value; OnPropertyChanged("SortingTag"); } }
        }

        private bool? _isChecked;
        public bool? IsChecked
        {
            get { return _isChecked; }
            set { if (_isChecked != value) { _isChecked = value; OnPropertyChanged("IsChecked"); } }
        }

        private bool _isCheckable;
        public bool IsCheckable
        {
            get { return _isCheckable; }
            set { if (_isCheckable != value) { _isCheckable = value; OnPropertyChanged("IsCheckable"); } }
        }

        private Visibility _checkboxVisibility;
        public Visibility CheckboxVisibility
        {
            get { return _checkboxVisibility; }
            set { if (_checkboxVisibility != value) { _checkboxVisibility = value; OnPropertyChanged("CheckboxVisibility"); } }
        }

        private bool _isEnabled;
        public bool IsEnabled
        {
            get { return _isEnabled; }
            set { if (_isEnabled != value) { _isEnabled = value; OnPropertyChanged("IsEnabled"); } }
        }

        private bool _isExpanded;
        public bool IsExpanded
        {
            get { return _isExpanded; }
            set { if (_isExpanded != value) { _isExpanded = value; OnPropertyChanged("IsExpanded"); } }
        }

        private bool _isVisible;
        public bool IsVisible
        {
            get { return _isVisible; }
            set { if (_isVisible != value) { _isVisible = value; OnPropertyChanged("IsVisible"); } }
        }

        private bool _isVideo;
        public bool IsVideo
        {
            get { return _isVideo; }
            set { if (_isVideo != value) { _isVideo = value; OnPropertyChanged("IsVideo"); } }
        }

        /// <summary>False while the node's video is in the download queue.</summary>
        private bool _isSelectOptionEnabled;
        public bool IsSelectOptionEnabled
        {
            get { return _isSelectOptionEnabled; }
            set { if (_isSelectOptionEnabled != value) { _isSelectOptionEnabled = value; OnPropertyChanged("IsSelectOptionEnabled"); } }
        }
    }
}

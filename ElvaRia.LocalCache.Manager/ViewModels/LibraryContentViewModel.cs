/*
 * Holds the state of the library content area: the control panel and category node view models,
 * plus Visibility values for the category node, the tree view and the empty-library message. The
 * constructor starts with the tree collapsed and the empty message shown, so that message stays up
 * until other code changes these values. Each setter raises a change notification only when the
 * value actually changes.
 */
using System.Windows;

namespace ElvaRia.LocalCache.Manager.ViewModels
{
    public class LibraryContentViewModel : ViewModelBase
    {
        #region Properties

        public LibraryContentViewModel()
        {            
            // The category node starts visible even though the tree view is collapsed; the two are
            // separate values and neither setter touches the other.
            _categoryNodeViewModelVisibility = Visibility.Visible;
            _libraryContentTreeViewVisibility = Visibility.Collapsed;  
            _libraryContentEmptyMessageViewModelVisibility = Visibility.Visible;
        }


        /// <summary>
        /// Starts null, as do the other view model references; they are assigned from outside after
        /// construction.
        /// </summary>
        private LibraryControlPanelViewModel _controlPanelViewModel;
        public LibraryControlPanelViewModel ControlPanelViewModel
        {
            get { return _controlPanelViewModel; }
            set
            {
                if (_controlPanelViewModel!=value)
                {
                    _controlPanelViewModel = value;
                    // The name string is not checked by the compiler and must match the property
                    // name for bindings on this property to update.
                    OnPropertyChanged("ControlPanelViewModel");
                }
            }
        }

        private LibraryCategoryNodeViewModel _categoryNodeViewModel;
        public LibraryCategoryNodeViewModel CategoryNodeViewModel
        {
            get { return _categoryNodeViewModel; }
            set
            {
                if (_categoryNodeViewModel != value)
                {
                    _categoryNodeViewModel = value;
                    OnPropertyChanged("CategoryNodeViewModel");
                }
            }
        }

        private Visibility _categoryNodeViewModelVisibility;
        public Visibility CategoryNodeViewModelVisibility
        {
            get { return _categoryNodeViewModelVisibility; }
            set
            {
                if (_categoryNodeViewModelVisibility!=value)
                {
                    _categoryNodeViewModelVisibility = value;
                    OnPropertyChanged("CategoryNodeViewModelVisibility");
                }
            }
        }
        
        private Visibility _libraryContentTreeViewVisibility;
        public Visibility LibraryContentTreeViewVisibility
        {
            get { return _libraryContentTreeViewVisibility; }
            set
            {
                if (_libraryContentTreeViewVisibility!=value)
                {
                    _libraryContentTreeViewVisibility = value;
                    OnPropertyChanged("LibraryContentTreeViewVisibility");                    
                }
            }

        }

        private MessageViewModel _libraryContentEmptyMessageViewModel;
        /// <summary>
        /// The message object carries its own MessageVisibility, which is independent of
        /// LibraryContentEmptyMessageViewModelVisibility below; setting one does not change the
        /// other.
        /// </summary>
        public MessageViewModel LibraryContentEmptyMessageViewModel
        {
            get { return _libraryContentEmptyMessageViewModel; }
            set
            {
                if (_libraryContentEmptyMessageViewModel!=value)
                {
                    _libraryContentEmptyMessageViewModel = value;
                    OnPropertyChanged("LibraryContentEmptyMessageViewModel");
                }
            }
        }

        private Visibility _libraryContentEmptyMessageViewModelVisibility;
        public Visibility LibraryContentEmptyMessageViewModelVisibility
        {
            get { return _libraryContentEmptyMessageViewModelVisibility; }
            set
            {
                if (_libraryContentEmptyMessageViewModelVisibility!=value)
                {
                    _libraryContentEmptyMessageViewModelVisibility = value;
                    OnPropertyChanged("LibraryContentEmptyMessageViewModelVisibility");
                }
            }
        }




        #endregion
        


    }
}

/*
 * Keeps a category node's children in an observable collection and exposes them to the UI through
 * a sorted, filtered CollectionViewSource. When children are added or removed, PropertyChanged
 * handlers are attached to or detached from their video models and child category nodes. An added
 * visible video also marks this category visible. A child category's IsVisible change refreshes
 * the view, which re-runs the filter. Category children pass the filter on their own IsVisible,
 * while other children are judged by the display controller, and that result is written back into
 * their IsVisible.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using ElvaRia.Library.Api.Client;
using ElvaRia.LocalCache.Manager.ViewModels;
using ElvaRia.LocalCache.Manager.Models;
using ElvaRia.Upload.Components;
using ElvaRia.LocalCache.Manager.Commands;
using ElvaRia.LocalCache.Manager.Controllers;
using ElvaRia.LocalCache.Manager.ViewModelControllers;
using ElvaRia.LocalCache.Manager.Interfaces;
using System.ComponentModel;
using System.Windows.Data;
using ElvaRia.Upload.Forms;

namespace ElvaRia.LocalCache.Manager.ViewModels
{
    public class LibraryCategoryNodeViewModel : LibraryTreeNodeViewModel
    {
        public LibraryCategoryNodeViewModel()
        {
            // Children must be added to this collection, not to the view, for the
            // CollectionChanged handler below to attach handlers to them; the subscription is made
            // once, to this instance.
            _libraryTreeNodeViewModels = new ObservableCollection<LibraryTreeNodeViewModel>();
            _libraryTreeNodeViewModels.CollectionChanged +=LibraryTreeNodeViewModels_CollectionChanged;
            // The view source wraps the same collection, so it sees every add and remove; what it
            // shows is narrowed by the filter and ordered by the sort below.
            _libraryTreeNodeCollectionView = new CollectionViewSource { Source = _libraryTreeNodeViewModels};
            // Orders children by their property named SortingTag, ascending, so ties and ordering
            // follow plain text comparison of those tags.
            _libraryTreeNodeCollectionView.SortDescriptions.Add(new SortDescription("SortingTag", ListSortDirection.Ascending));
            // The filter only hides items in the view; hidden children stay in
            // LibraryTreeNodeViewModels.
            _libraryTreeNodeCollectionView.Filter += LibraryTreeNodeCollectionView_Filter;
        }

        #region properties
        private ObservableCollection<LibraryTreeNodeViewModel> _libraryTreeNodeViewModels;
        /// <summary>
        /// The setter only swaps the reference and notifies; the view source keeps the collection
        /// it was given in the constructor.
        /// </summary>
        public ObservableCollection<LibraryTreeNodeViewModel> LibraryTreeNodeViewModels
        {
            get { return _libraryTreeNodeViewModels; }
            set
            {
                if (_libraryTreeNodeViewModels!=value)
                {
                    _libraryTreeNodeViewModels = value;
                    OnPropertyChanged("LibraryTreeNodeViewModels");
                }
            }
        }

        private CollectionViewSource _libraryTreeNodeCollectionView;
        public CollectionViewSource LibraryTreeNodeCollectionView
        {
            get
            {
                return _libraryTreeNodeCollectionView;
            }
            set
            {
                if (_libraryTreeNodeCollectionView != value)
                {
                    _libraryTreeNodeCollectionView = value;
                    OnPropertyChanged("LibraryTreeNodeCollectionView");
                }
            }
        }
        #endregion
        /// <summary>
        /// Every category tag starts with "1_", then the trimmed title, an underscore and the id,
        /// so categories order by title and then by id as text. Example: Title " Drama " and Id 7
        /// give "1_Drama_7". Because ids compare as text, "1_Drama_10" comes before "1_Drama_7".
        /// With no base data the id part is 0, so a null Title gives "1__0".
        /// </summary>
        public override string GetSortingTag()
        {
            var id = LibraryTreeNodeBaseData == null ? 0 : this.LibraryTreeNodeBaseData.Id;
            var title = Title == null ? string.Empty : Title.Trim();
            return string.Format("{0}{1}_{2}", "1_", title, id);
        }

        #region TreeNodeViewModelCollection Item-Added/-Remove Handlers
        /// <summary>
        /// Picks out the video node view models and returns their base data cast to LibraryVideo;
        /// the cast throws if that data is another type. The query is lazy and runs when it is
        /// enumerated.
        /// </summary>
        private IEnumerable<LibraryVideo> GetLibraryVideos(IList items)
        {
            var videoNodeViewModels = items.Cast<LibraryTreeNodeViewModel>().Where(ltnvm => ltnvm is LibraryVideoNodeViewModel).Cast<LibraryVideoNodeViewModel>();
            return videoNodeViewModels.Select(lvnvm => lvnvm.LibraryTreeNodeBaseData).Cast<LibraryVideo>();
        }

        private IEnumerable<LibraryCategoryNodeViewModel> GetLibraryCategoryNodeViewModels(IList items)
        {
            return items.Cast<LibraryTreeNodeViewModel>().Where(ltnvm => ltnvm is LibraryCategoryNodeViewModel).Cast<LibraryCategoryNodeViewModel>();
        }

        private IEnumerable<LibraryVideoNodeViewModel> GetLibraryVideoNodeViewModels(IList items)
        {
            return items.Cast<LibraryTreeNodeViewModel>().Where(ltnvm => ltnvm is LibraryVideoNodeViewModel).Cast<LibraryVideoNodeViewModel>();
        }

        /// <summary>
        /// Runs for each Add notification with the new items. Only visible video nodes in the batch
        /// affect this node, and only ever to set IsVisible to true, so a batch of hidden videos or
        /// of categories leaves it unchanged.
        /// </summary>
        private void TreeNodeViewModelCollectionHandler_ItemAdded(IList items)
        {
            var videoModels = GetLibraryVideos(items);
            foreach (var video in videoModels)
            {
                video.PropertyChanged += LibraryVideo_PropertyChanged;
            }

            var categoryNodeVMs = GetLibraryCategoryNodeViewModels(items);
            foreach (var categoryNodeViewModel in categoryNodeVMs)
            {
                categoryNodeViewModel.PropertyChanged += this.LibraryCategoryNodeViewModel_PropertyChanged;
            }

            // When new nodes arribve, determine whehter its category node should be shown.
            var videoNodeViewModels = GetLibraryVideoNodeViewModels(items);
            foreach (var videoNodeViewModel in videoNodeViewModels)
            {
                if (videoNodeViewModel.IsVisible)
                {
                    this.IsVisible = true;
                    break;
                }
            }
        }

        /// <summary>
        /// Mirrors the add handler so removed children no longer call back into this node; it never
        /// changes IsVisible.
        /// </summary>
        private void TreeNodeViewModelCollectionHandler_ItemRemoved(IList items)
        {
            var videoModels = GetLibraryVideos(items);
            foreach (var video in videoModels)
            {
                video.PropertyChanged -= LibraryVideo_PropertyChanged;
            }

            var categoryNodeVMs = GetLibraryCategoryNodeViewModels(items);
            foreach (var categoryNodeViewModel in categoryNodeVMs)
            {
                categoryNodeViewModel.PropertyChanged -= this.LibraryCategoryNodeViewModel_PropertyChanged;
            }
        }
        #endregion

        #region event handlers
        /// <summary>
        /// Reached only from child categories subscribed in the add handler; any property name
        /// other than IsVisible is ignored.
        /// </summary>
        void LibraryCategoryNodeViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IsVisible":
                    Action action = () =>
                        {
                            this._libraryTreeNodeCollectionView.View.Refresh();  // LibraryTreeNodeCollectionView is a sorted collection view bound to the UI. After the IsVisibile is set to true, it sometimes is not refreshed. Hence we need to force it to refresh here.
                        };
                    action.DispatchWpf();                   
                    break;

                default:
                    break;
            }
        }


        void LibraryVideo_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "Selected":
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Only Add and Remove are handled; Replace, Move and Reset notifications attach or detach
        /// nothing.
        /// </summary>
        void LibraryTreeNodeViewModels_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            switch (e.Action)
            {
                case NotifyCollectionChangedAction.Add:
                    this.TreeNodeViewModelCollectionHandler_ItemAdded(e.NewItems);
                    break;

                case NotifyCollectionChangedAction.Remove:
                    this.TreeNodeViewModelCollectionHandler_ItemRemoved(e.OldItems);
                    break;

                default:
                    break;
            }

        }

        /// <summary>
        /// Called by the view for each child whenever the view is built or refreshed.
        /// </summary>
        void LibraryTreeNodeCollectionView_Filter(object sender, FilterEventArgs e)
        {
            var result = false;
            var item = e.Item as LibraryTreeNodeViewModel;
            var baseData = item.LibraryTreeNodeBaseData;
            if (baseData is LibraryCategory)
            {
                // If the node is a LibraryCategory node, its visibility is determined by its descendants.
                result = item.IsVisible;
            }
            else
            {
                // Used for filtering LibraryVideo node. For update the LibraryTreeNodeViewModel.IsVisible based on the latest state of the node (e.g. selected state)
                var libraryTreeNodeDisplayController = BasicServiceProvider.Services.GetService<ILibraryTreeNodeDisplayController>();
                // The display controller is resolved from the service provider on every filter
                // call for a non-category child.
                result = libraryTreeNodeDisplayController.IsVisible(baseData);
                // Writing the result back keeps the node's IsVisible in step with what the view
                // shows, and that flag is what a parent's add handler reads.
                item.IsVisible = result;
            }

            // Same effect as assigning result to e.Accepted.
            if (result == true)
            {
                e.Accepted = true;
            }
            else
            {
                e.Accepted = false;
            }
        }        
        #endregion

    }
}
